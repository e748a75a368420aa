' Stores purchase invoices in SQL Server and reads them back for editing. insertar, Modificar and
' eliminar each open a connection through ABD and start a ReadCommitted transaction named
' "ComprobanteCompras". Their statements all run on one SqlCommand bound to that transaction,
' which is then committed, and the connection is closed in Finally; on error they roll back and
' return 0 or False. The writes cover the COMPRAS header, COMPRASDETALLE lines, FACTURAPAGAR
' installments and an ORDENPAGO row, and each line moves the product's cost in PRODUCTOS. The
' readers return either a filled DataSet after closing the connection or an open SqlDataReader
' that closes its connection when closed. The fields sql, cnn, cmd, dr, da, ds and the number
' strings are shared and overwritten by every call, so calls on one instance must not overlap.
Imports System.Data
Imports System.Data.SqlClient
Imports BD
Imports Funcion

Public Class ComprasImportacion

#Region "VARIABLES PUBLICAS"
    Private sql As String
    Private cmd As SqlCommand
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    Dim ser As New ABD
    Dim max As New Funcion.Funcion
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Cadenas
    Dim codA As Long
    ''' <summary>
    ''' Only insertar assigns this field, and it sets it to zero; the Decimal default is also zero.
    ''' Every detail row written by insertar or Modificar therefore gets COSTOPROMEDIO 0.
    ''' </summary>
    Dim costo_promedio As Decimal
    Dim ds As DataSet
    Dim myTrans As SqlTransaction
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As DateTime
    Dim b As DateTime
    ''' <summary>
    ''' These strings hold numbers taken from the detail table, converted from the grid's display
    ''' form to SQL's form. Dots are dropped first and then the comma becomes the decimal point, so
    ''' "1.250,75" becomes "1250,75" and then "1250.75". Swapping the two steps would also delete
    ''' the decimal point.
    ''' </summary>
    Dim cantidad As String
    Dim costo As String
    Dim poriva As String
    Dim ultimocosto As String
    Dim costoBruto As String
#End Region

#Region "FUNCIONES Y PROCEDIMIENTOS PUBLICOS"
    ''' <summary>
    ''' Writes a whole new purchase in one transaction and returns its CODCOMPRA, or 0 after any
    ''' failure. Numeric codes are placed directly in the SQL text. Texts and amounts go in as
    ''' string parameters that SQL Server converts to the column types, so amounts must already use
    ''' "." as the decimal point. detalles needs the columns cantidad, costo, costoBruto,
    ''' UltimoCosto, poriva and Codproducto. detpaganza needs cuota, vencimiento and importe.
    ''' </summary>
    Public Function insertar(ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Integer,
                             ByVal codigo_proveedor As Long, ByVal codigo_comprobante As Long, ByVal numero_compra As String, ByVal fecha_compra As String, ByVal cotizacion1 As String,
                             ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_compra As String,
                             ByVal total_descuento As String, ByVal numresponsable As String, ByVal detalles As Data.DataTable, ByVal detpaganza As DataTable, ByVal codigo_ip As String, ByVal codigo_tipogastodet As Long, ByVal codigo_centrocosto As Long, ByVal modalidadPago As Integer) As Long

        Dim numerador As Long

        Dim cmd As New SqlCommand
        ser = New ABD
        cnn = New SqlConnection
        cnn = ser.Abrir()

        ' The next purchase code comes from max.MaximoMas1 over CODCOMPRA in COMPRAS. It runs on
        ' cnn before the transaction starts, so it is not part of the transaction.
        numerador = max.MaximoMas1("CODCOMPRA", "COMPRAS", cnn)
        costo_promedio = 0

        ' A result of 0 is replaced by 1, so the first purchase gets code 1.
        If numerador = 0 Then
            numerador = 1
        End If

        ' strFecha is the clock in the culture-free form yyyyMMdd HH:mm:ss. It is reused for the
        ' header, every line and every installment, so all rows of one call share the same FECGRA.
        b = Now()
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

        Dim myTrans As SqlTransaction
        ' The transaction name is passed again to Rollback in the Catch blocks, so both places
        ' must use the same string.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ComprobanteCompras")
        cmd.Connection = cnn
        ' Every statement below reuses this one command. While the connection has an open local
        ' transaction, SqlClient rejects any command that is not bound to it.
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "INSERT INTO COMPRAS(CODCOMPRA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODPROVEEDOR, " &
                  "CODCOMPROBANTE, NUMCOMPRA, FECHACOMPRA, NUMRESPONSABLE, RES_CODEMPRESA, COTIZACION1, " &
                  "COTIZACION2, TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALCOMPRA," &
                  "TOTALDESCUENTO, FECGRA, CODTIPOGASTODET, CODCENTRO, MODALIDADPAGO) " &
                  " VALUES (" & numerador & ", " & codigo_moneda & ", " & codigo_usuario & ", " & codigo_empresa & ", " &
                  codigo_sucursal & ", " & codigo_proveedor & ", " & codigo_comprobante & ", " &
                  "@numcompra, @fechacompra, @numresponsable, " &
                  codigo_empresa & ", @cotizacion1, @cotizacion2, @totalexenta, " &
                  "@totalgravada, @totaliva, @totalcompra, @totaldescuento, '" & strFecha & "', " & codigo_tipogastodet & ", " & codigo_centrocosto & ", " & modalidadPago & ") "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If() maps Nothing to an empty string, so these three parameters always carry a
            ' value.
            cmd.Parameters.AddWithValue("@numcompra", If(numero_compra, ""))
            cmd.Parameters.AddWithValue("@fechacompra", If(fecha_compra, ""))
            cmd.Parameters.AddWithValue("@numresponsable", If(numresponsable, ""))
            ' Exchange rates and totals are passed exactly as the caller formatted them, with no
            ' dot or comma conversion, unlike the detail amounts below.
            cmd.Parameters.AddWithValue("@cotizacion1", cotizacion1)
            cmd.Parameters.AddWithValue("@cotizacion2", cotizacion2)
            cmd.Parameters.AddWithValue("@totalexenta", total_exenta)
            cmd.Parameters.AddWithValue("@totalgravada", total_gravada)
            cmd.Parameters.AddWithValue("@totaliva", total_iva)
            cmd.Parameters.AddWithValue("@totalcompra", total_compra)
            cmd.Parameters.AddWithValue("@totaldescuento", total_descuento)
            cmd.ExecuteNonQuery()

            'GRABA EL DETALLE DE LA COMPRA

            For i = 0 To detalles.Rows.Count - 1
                ' Assigning the cell to a String converts it implicitly, so each cell must be
                ' convertible to text. Each of the five values below goes through the same
                ' two-step conversion.
                cantidad = detalles.Rows(i)("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = detalles.Rows(i)("costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costoBruto = detalles.Rows(i)("costoBruto")
                costoBruto = costoBruto.Replace(".", "")
                costoBruto = costoBruto.Replace(",", ".")

                ultimocosto = detalles.Rows(i)("UltimoCosto")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")

                poriva = detalles.Rows(i)("poriva")
                poriva = poriva.Replace(".", "")
                poriva = poriva.Replace(",", ".")

                sql = ""
                ' COSTOPROMEDIO and the purchase code are placed directly in the SQL text.
                ' Product, quantities, costs and IVA are passed as parameters.
                sql = "INSERT INTO COMPRASDETALLE(CODPRODUCTO, CODCOMPRA, COSTOBRUTO, COSTOPROMEDIO, CANTIDADCOMPRA, IVA, COSTOUNITARIO, FECGRA) " &
                " VALUES (@codproducto, " & numerador & ", @costobruto, " &
                costo_promedio & ", @cantidad, @poriva, @costo, '" & strFecha & "')"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@codproducto", detalles.Rows(i)("Codproducto"))
                cmd.Parameters.AddWithValue("@costobruto", costoBruto)
                cmd.Parameters.AddWithValue("@cantidad", cantidad)
                cmd.Parameters.AddWithValue("@poriva", poriva)
                cmd.Parameters.AddWithValue("@costo", costo)
                cmd.ExecuteNonQuery()

                'cambiar ultimo costo al costo del producto comprado
                sql = ""
                ' In one SQL UPDATE every right-hand side reads the row's values from before the
                ' update, so COSTOANTERIOR receives the old ULTIMOCOSTO. Example: if the stored
                ' cost is 100 and the new one is 120, the row ends with COSTOANTERIOR 100 and
                ' ULTIMOCOSTO 120. If the same product appears on two lines, the second update
                ' shifts again, so COSTOANTERIOR ends up holding the first line's cost.
                sql = "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @ultimocosto " & " WHERE CODPRODUCTO = @codproducto"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ultimocosto", ultimocosto)
                cmd.Parameters.AddWithValue("@codproducto", detalles.Rows(i)("Codproducto"))
                cmd.ExecuteNonQuery()
            Next

            ' Writes one installment per detpaganza row. With no rows, no installments are written
            ' and the purchase is still saved.
            For i = 0 To detpaganza.Rows.Count - 1
                Dim importe As String
                importe = detpaganza.Rows(i)("importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")

                sql = ""
                ' @importe fills both IMPORTECUOTA and SALDOCUOTA, so each installment starts with
                ' its balance equal to its amount.
                sql = "INSERT INTO FACTURAPAGAR(CODCOMPRA, NUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) " & "VALUES (" & numerador & ", @cuota" &
                ", " & codigo_usuario & ", " & codigo_empresa & ", @vencimiento, @importe, @importe, '" & strFecha & "')"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@cuota", detpaganza.Rows(i)("cuota"))
                ' Concatenating with "" makes the due date a string before it becomes the
                ' parameter value.
                cmd.Parameters.AddWithValue("@vencimiento", "" & detpaganza.Rows(i)("vencimiento"))
                cmd.Parameters.AddWithValue("@importe", importe)
                cmd.ExecuteNonQuery()

            Next

            Dim ordenPago As Long
            Dim aplicacionInicial As Long
            Dim descripcion As String

            aplicacionInicial = 0


            ' Payment order numbers are counted per company. The next one is MAX(NROORDEN)+1 and
            ' is read inside the same transaction.
            sql = "SELECT MAX(NROORDEN) AS MAXORDEN FROM ORDENPAGO WHERE CODEMPRESA = " & codigo_empresa & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()

            Try
                dr.Read()
                ' With no orders for the company, MAX returns NULL and adding 1 to DBNull throws.
                ' The empty Catch swallows that error, ordenPago stays 0 and Finally turns it into
                ' 1. If the highest order is 41, the new one is 42.
                ordenPago = dr("MAXORDEN") + 1
            Catch
            Finally
                ' The reader must be closed here because the connection cannot run the next
                ' ExecuteNonQuery while a reader is still open on it.
                dr.Close()
                If ordenPago = 0 Then
                    ordenPago = 1
                End If
            End Try


            sql = ""
            ' The order is linked to the purchase through CODCOMPRA, which is the key eliminar
            ' uses to delete it. ESTADO gets aplicacionInicial (0). FECGRA uses the server's
            ' getdate() rather than strFecha.
            sql = "INSERT INTO ORDENPAGO (NROORDEN, CODMONEDA, CODPROVEEDOR, CODSUCURSAL, FECORDEN, CONCEPTO, " &
                  " IMPORTE, CODUSUARIO, CODEMPRESA, FECGRA, COTIZACION1, COTIZACION2, ESTADO, CODCOMPRA) " &
                  " VALUES (" & ordenPago & ", " &
                  codigo_moneda & ", " &
                  codigo_proveedor & ", " &
                  codigo_sucursal & ", @fechacompra, " &
                  "@concepto, " &
                  "@totalcompra, " &
                  codigo_usuario & "," &
                  codigo_empresa & ", getdate (), " &
                  "@cotizacion1, " &
                  "@cotizacion2, " &
                  aplicacionInicial & ", " &
                  numerador & ")"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@fechacompra", If(fecha_compra, ""))
            ' descripcion is not assigned in this method, so If() stores CONCEPTO as an empty
            ' string.
            cmd.Parameters.AddWithValue("@concepto", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@totalcompra", total_compra)
            cmd.Parameters.AddWithValue("@cotizacion1", cotizacion1)
            cmd.Parameters.AddWithValue("@cotizacion2", cotizacion2)
            cmd.ExecuteNonQuery()
            ' Header, lines, cost updates, installments and the payment order become visible
            ' together only at this commit.
            myTrans.Commit()

            insertar = numerador
        Catch e As Exception
            ' The full exception text is shown before the rollback is attempted.
            MsgBox(e.ToString())
            Try
                myTrans.Rollback("ComprobanteCompras")
            Catch ex As SqlException
                MsgBox(ex.ToString())
                ' If the rollback itself fails while the transaction still holds its connection,
                ' the method exits with 0. Exit Function still runs the outer Finally, so the
                ' connection is closed on that path too.
                If myTrans.Connection IsNot Nothing Then
                    insertar = 0
                    Exit Function
                End If
            End Try
            insertar = 0
        Finally

            ' This Finally runs after both success and failure, so the connection opened at the
            ' start is closed on every exit from the Try.
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Deletes a purchase and the rows tied to it in one transaction, and returns True on commit or
    ''' False after a rollback. Rows that refer to CODCOMPRA are removed before the COMPRAS header.
    ''' Product costs changed by earlier saves are not restored. The method uses the field ser
    ''' created when the object was built.
    ''' </summary>
    Public Function eliminar(ByVal cod_compra As Long, ByVal codigo_sucursal As Long, ByVal detalles As Data.DataTable, ByVal detpaganza As DataTable) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ComprobanteCompras")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try

            ' Installments are deleted only when the caller's detpaganza has rows. With an empty
            ' table, the FACTURAPAGAR rows for this purchase are left in place.
            If detpaganza.Rows.Count > 0 Then
                sql = ""
                sql = "DELETE FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod_compra & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            sql = ""
            ' The ORDENPAGO row created by insertar is removed through its CODCOMPRA link.
            sql = "DELETE FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM compras WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            eliminar = True
        Catch e As Exception
            Try
                myTrans.Rollback("ComprobanteCompras")
            Catch ex As SqlException
                If myTrans.Connection IsNot Nothing Then
                    eliminar = False
                    Exit Function
                End If
            End Try
            eliminar = False
        Finally

            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites an existing purchase in one transaction and returns True on commit. It reads the
    ''' old lines, deletes every line, updates the header, inserts the new lines, shifts product
    ''' costs and replaces all installments. The ORDENPAGO row and NUMRESPONSABLE are left as
    ''' stored. The input formats are the same as for insertar, except that fecha_compra is a
    ''' DateTime.
    ''' </summary>
    Public Function Modificar(ByVal cod_compra As Long, ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Integer,
                          ByVal codigo_proveedor As Long, ByVal codigo_comprobante As Integer, ByVal numero_compra As String, ByVal fecha_compra As DateTime, ByVal cotizacion1 As String,
                          ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_compra As String, ByVal total_descuento As String, ByVal numresponsable As String, ByVal detalles As Data.DataTable, ByVal detpaganza As DataTable, ByVal tipofactura As Boolean, ByVal codigo_tipogastodet As Long, ByVal codigo_centrocosto As Long, ByVal modalidadPago As Integer) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ComprobanteCompras")
        cmd.Connection = cnn
        cmd.Transaction = myTrans


        b = Now()
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

        Try
            sql = ""
            ' The stored lines are copied into detanterior before they are deleted below.
            sql = "SELECT * FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            Dim k As Integer
            Dim detanterior As New DataTable("detanterior")
            Dim codlinea_anterior, cant_anterior As DataColumn
            Dim fila As DataRow
            codlinea_anterior = New DataColumn("Lin", GetType(Long))
            cant_anterior = New DataColumn("CodProducto", GetType(Long))
            Dim descarga As DataColumn
            descarga = New DataColumn("Cantidad", GetType(String))
            detanterior.Columns.Add(codlinea_anterior)
            detanterior.Columns.Add(descarga)
            detanterior.Columns.Add(cant_anterior)

            Try
                While dr.Read
                    ' Lin is a 1-based position. Each new row is added first and then filled
                    ' through Rows(k - 1). DataTable column lookup ignores case, so "Codproducto"
                    ' finds the CodProducto column.
                    k = detanterior.Rows.Count + 1
                    fila = detanterior.NewRow
                    fila("Lin") = k
                    detanterior.Rows.Add(fila)
                    detanterior.Rows(k - 1)("Codproducto") = dr("Codproducto")
                    detanterior.Rows(k - 1)("Cantidad") = dr("Cantidadcompra")
                End While
            Catch ex As Exception
                ' A read error is shown and swallowed, so the method still goes on to delete and
                ' rewrite the lines.
                MsgBox(ex.ToString)
            Finally
                dr.Close()
            End Try
            'BORRAMOS TODO EL DETALLE PARA EN SEGUIDA INSERTAR EL DETALLE
            'QUE CORRESPONDE A LA COMPRA.
            sql = ""
            ' Every stored line is deleted and the caller's table is inserted again. Lines missing
            ' from detalles are therefore gone after the commit.
            sql = "DELETE FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' The header keeps its CODCOMPRA and CODEMPRESA, and FECGRA is restamped with this
            ' call's strFecha.
            sql = "UPDATE COMPRAS SET CODMONEDA = " & codigo_moneda & ", " &
                    "CODUSUARIO = " & codigo_usuario &
                    ", CODSUCURSAL = " & codigo_sucursal & ", " &
                    "CODPROVEEDOR = " & codigo_proveedor & ", " &
                    "CODCOMPROBANTE = " & codigo_comprobante & ", NUMCOMPRA = @numcompra, " &
                    "FECHACOMPRA = @fechacompra, " &
                    "COTIZACION1 = @cotizacion1, COTIZACION2 = @cotizacion2, " &
                    "TOTALEXENTA = @totalexenta, TOTALGRAVADA = @totalgravada, " & "TOTALIVA = @totaliva, " &
                  "TOTALCOMPRA = @totalcompra, TOTALDESCUENTO = @totaldescuento, " & "FECGRA = '" & strFecha &
                  "', CODTIPOGASTODET = " & codigo_tipogastodet & ", CODCENTRO = " & codigo_centrocosto &
                  ", MODALIDADPAGO = " & modalidadPago & " WHERE CODCOMPRA = " & cod_compra & " "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@numcompra", If(numero_compra, ""))
            ' The purchase date is sent as a typed DateTime here, whereas insertar sends the
            ' caller's string.
            cmd.Parameters.AddWithValue("@fechacompra", fecha_compra)
            cmd.Parameters.AddWithValue("@cotizacion1", cotizacion1)
            cmd.Parameters.AddWithValue("@cotizacion2", cotizacion2)
            cmd.Parameters.AddWithValue("@totalexenta", total_exenta)
            cmd.Parameters.AddWithValue("@totalgravada", total_gravada)
            cmd.Parameters.AddWithValue("@totaliva", total_iva)
            cmd.Parameters.AddWithValue("@totalcompra", total_compra)
            cmd.Parameters.AddWithValue("@totaldescuento", total_descuento)
            cmd.ExecuteNonQuery()

            ' Uses the same dot and comma conversion as insertar. Only cod_compra changes the
            ' inserted key.
            For i = 0 To detalles.Rows.Count - 1
                cantidad = detalles.Rows(i)("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = detalles.Rows(i)("costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                costoBruto = detalles.Rows(i)("costoBruto")
                costoBruto = costoBruto.Replace(".", "")
                costoBruto = costoBruto.Replace(",", ".")
                poriva = detalles.Rows(i)("poriva")
                poriva = poriva.Replace(".", "")
                poriva = poriva.Replace(",", ".")


                sql = ""
                sql = "INSERT INTO COMPRASDETALLE(CODPRODUCTO, CODCOMPRA, COSTOBRUTO, COSTOPROMEDIO, CANTIDADCOMPRA, IVA, COSTOUNITARIO, FECGRA) " &
                     " VALUES (@codproducto, " & cod_compra & ", @costobruto, " &
                     costo_promedio & ", @cantidad, @poriva, @costo, '" & strFecha & "')"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@codproducto", detalles.Rows(i)("Codproducto"))
                cmd.Parameters.AddWithValue("@costobruto", costoBruto)
                cmd.Parameters.AddWithValue("@cantidad", cantidad)
                cmd.Parameters.AddWithValue("@poriva", poriva)
                cmd.Parameters.AddWithValue("@costo", costo)
                cmd.ExecuteNonQuery()

            Next
            ' Costs are shifted in a second pass after all lines are inserted. Saving the same
            ' purchase twice shifts COSTOANTERIOR again, even when the cost is unchanged.
            For i = 0 To detalles.Rows.Count - 1
                ultimocosto = CStr(detalles.Rows(i)("UltimoCosto")).Replace(".", "").Replace(",", ".")
                sql = ""
                sql = "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @ultimocosto WHERE CODPRODUCTO = @codproducto"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ultimocosto", ultimocosto)
                cmd.Parameters.AddWithValue("@codproducto", detalles.Rows(i)("Codproducto"))
                cmd.ExecuteNonQuery()
            Next

            sql = ""
            ' Unlike eliminar, installments are always deleted here, so an empty detpaganza leaves
            ' the purchase with no installments.
            sql = "DELETE FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Dim importe As String

            For i = 0 To detpaganza.Rows.Count - 1
                importe = detpaganza.Rows(i)("importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO FACTURAPAGAR(CODCOMPRA, NUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) " & "VALUES (" & cod_compra & ", @cuota" &
                    ", " & codigo_usuario & ", " & codigo_empresa & ", @vencimiento, @importe, @importe, '" & strFecha & "')"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@cuota", detpaganza.Rows(i)("cuota"))
                cmd.Parameters.AddWithValue("@vencimiento", "" & detpaganza.Rows(i)("vencimiento"))
                cmd.Parameters.AddWithValue("@importe", importe)
                cmd.ExecuteNonQuery()
            Next

            ' The deletes and inserts above become visible together only at this commit.
            myTrans.Commit()
            Modificar = True

        Catch ex As Exception
            Try
                myTrans.Rollback("ComprobanteCompras")
            Catch ex2 As SqlException
                ' When the rollback fails and the transaction still holds its connection, the
                ' method returns False without showing the error message.
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            ' Only the message text is shown, and only after the rollback has been attempted.
            MsgBox("Error" & vbCrLf & ex.Message)
            Modificar = False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataSet whose single table lists the CODCOMPRA of the company's purchases where
    ''' ESTADO is NULL, in no fixed order. insertar does not set ESTADO, so new purchases are
    ''' included. The connection is closed before the result is returned.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODCOMPRA FROM COMPRAS WHERE CODEMPRESA = " & codigo_empresa & " AND ESTADO IS NULL"
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        da.Fill(ds)
        ser.Cerrar(cnn)
        DsRecorrerCodigo = ds
    End Function

    ''' <summary>
    ''' Returns one purchase header with the codes and descriptions of related rows, for display.
    ''' The connection is closed before the result is returned.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long,
                                          ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        ' The joins are inner joins written as WHERE conditions, so the purchase is returned only
        ' if its provider, currency, voucher type, responsible, branch, cost center and expense
        ' type rows all exist. If any of them is missing, the table is empty. FECHACOMPRA comes
        ' back as dd/mm/yyyy text (style 103). A NULL MODALIDADPAGO comes back as 0.
        sql = " SELECT C.CODCOMPRA, C.CODPROVEEDOR, C.CODMONEDA, C.CODCOMPROBANTE, C.CODSUCURSAL, CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHACOMPRA, " &
        " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, C.TOTALDESCUENTO, C.TOTALCOMPRA, C.COTIZACION1, " &
        " C.COTIZACION2, C.NUMCOMPRA, C.FECGRA,C.CODCENTRO ,C.CODTIPOGASTODET,RTRIM (CC.NUMCENTRO)AS NUMCENTRO, " &
        " RTRIM(CC.DESCENTRO) AS DESCENTRO,RTRIM (TG.NUMTIPOGASTODET) AS TIPOGASTODET,RTRIM (TG.DESTIPOGASTODET) AS DESTIPOGASTO, " &
        " RTRIM(R.NUMRESPONSABLE) AS NUMRESPONSABLE, RTRIM(R.DESRESPONSABLE) AS DESRESPONSABLE, " &
        " RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR, " &
        "  RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " &
        " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
        " RTRIM(TC.DESCOMPROBANTE)AS DESCOMPROBANTE, ISNULL(C.MODALIDADPAGO, 0) AS MODALIDADPAGO " &
        " FROM COMPRAS C, PROVEEDOR P, MONEDA M, SUCURSAL S, TIPOCOMPROBANTE TC, RESPONSABLE R ,CENTROCOSTO CC,TIPOGASTODET TG " &
        " WHERE C.CODCOMPRA = " & codigo_de_busqueda & " And C.CODEMPRESA = " & codigo_empresa &
        " And C.CODPROVEEDOR = P.CODPROVEEDOR  " &
        " AND C.CODMONEDA = M.CODMONEDA AND C.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
        " AND C.NUMRESPONSABLE = R.NUMRESPONSABLE AND C.RES_CODEMPRESA = R.CODEMPRESA AND " &
        " C.CODSUCURSAL = S.CODSUCURSAL And C.CODCENTRO = CC.CODCENTRO And C.CODTIPOGASTODET = TG.CODTIPOGASTODET "

        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        da.Fill(ds)
        ser.Cerrar(cnn)
        DsRecorrerDescripcion = ds
    End Function

    ''' <summary>
    ''' Returns an open reader over the purchase lines. The connection is not closed here, so the
    ''' caller owns the reader and must close it, which closes the connection. A line whose
    ''' product or IVA row is missing is left out by the joins. After an error the message is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Function drDetalle(ByVal codigo_compra As Long) As SqlDataReader
        ser = New ABD
        cnn = ser.Abrir()
        sql = ""
        ' COHEFICIENTE is looked up through the product's current CODIVA, not through the IVA
        ' value stored on the line.
        sql = "SELECT C.CODCOMPRA, C.CODPRODUCTO, C.CANTIDADCOMPRA, ISNULL(C.COSTOPROMEDIO,0) AS COSTOPROMEDIO, C.IVA, C.FECGRA, C.COSTOUNITARIO," &
              " C.COSTOBRUTO, I.COHEFICIENTE, " &
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA" &
              " FROM COMPRASDETALLE C, PRODUCTOS P, IVA I" &
              " WHERE C.CODCOMPRA = " & codigo_compra & " AND C.CODPRODUCTO = P.CODPRODUCTO AND I.CODIVA = P.CODIVA"

        Try
            cmd = New SqlCommand(sql, cnn)
            ' CloseConnection ties the connection's lifetime to the returned reader.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            drDetalle = dr
            Exit Function
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Function
        Finally
        End Try


    End Function

    ''' <summary>
    ''' Returns an open reader over the purchase's installments. Closing the reader closes the
    ''' connection. The aliases cuota, importe and vencimiento match the detpaganza column names
    ''' that insertar and Modificar read. Errors are not caught here, so they reach the caller.
    ''' </summary>
    Public Function drfacpag(ByVal codigo_compra As Long) As SqlDataReader
        ser = New ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "select f.codcompra, f.numerocuota as cuota, f.importecuota as importe, f.fechavcto as vencimiento " &
                    "from facturapagar f where f.codcompra = " & codigo_compra & " "

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally

        End Try


    End Function

    Public Function Productos_Datos(ByVal codigo_de_producto As Long, ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        ' Declares the T-SQL variable @empre once and reuses it in every subquery. Each lookup
        ' reads the related catalog row for the same company. A missing row gives an empty string
        ' for text columns and 0 for percentages, so the product row is still returned. Each
        ' scalar subquery must match at most one row, or SQL Server raises an error.
        sql = "DECLARE @empre numeric(9) " &
          "set @empre = " & codigo_empresa &
          " SELECT P.CODPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, P.CODIVA, " &
          "P.CODMEDIDA, P.CODMONEDA, P.CODESTADOPRODUCTO, isnull(P.CUENTAMERCADERIA,0)AS CODCUENTAMERCADERIA , isnull(P.CUENTAVENTA,0) AS CODCUENTAVENTA, isnull(P.CUENTACOSTO,0) as CODCUENTACOSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " &
          "P.COSTOANTERIOR, isnull(P.STOCKMINIMO,0) as STOCKMINIMO, isnull(P.STOCKMAXIMO,0) AS STOCKMAXIMO , " &
          "P.FECHAINGRESO, ISNULL(RTRIM(P.CODIGOORIGINAL),'') AS CODIGOORIGINAL, isnull(P.PORCENCOMI,0) AS PORCENCOMI,P.ULTIMOCOSTO, " &
          "isnull(rtrim(cast((SELECT RTRIM(F.NUMFAMILIA) AS NUMFAMILIA FROM FAMILIA F WHERE P.CODFAMILIA = F.CODFAMILIA AND F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMFAMILIA, " &
          "isnull(rtrim(cast((SELECT RTRIM(F.DESFAMILIA) AS DESFAMILIA FROM FAMILIA F WHERE P.CODFAMILIA = F.CODFAMILIA AND F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESFAMILIA, " &
          "isnull(rtrim(cast((SELECT RTRIM(L.NUMLINEA) AS NUMLINEA FROM LINEA L WHERE P.CODLINEA = L.CODLINEA AND L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMLINEA, " &
          "isnull(rtrim(cast((SELECT RTRIM(L.DESLINEA) AS DESLINEA FROM LINEA L WHERE P.CODLINEA = L.CODLINEA AND L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESLINEA, " &
          "isnull(rtrim(cast((SELECT RTRIM(R.NUMRUBRO) AS NUMRUBRO FROM RUBRO R WHERE P.CODRUBRO = R.CODRUBRO AND R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMRUBRO, " &
          "isnull(rtrim(cast((SELECT RTRIM(R.DESRUBRO) AS DESRUBRO FROM RUBRO R WHERE P.CODRUBRO = R.CODRUBRO AND R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESRUBRO, " &
          "isnull(rtrim(cast((SELECT RTRIM(I.NUMIVA) AS NUMIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMIVA, " &
          "isnull(rtrim(cast((SELECT RTRIM(I.DESIVA) AS DESIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESIVA, " &
          "isnull((SELECT ISNULL(I.PORCENTAJEIVA,0) AS PORCENTAJEIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE),0) AS PORCENTAJEIVA, " &
          "isnull((SELECT ISNULL(I.COHEFICIENTE,0) AS COHEFICIENTEIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE),0) AS COHEFICIENTEIVA, " &
          "isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE P.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA, " &
          "isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE P.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA, " &
          "isnull(rtrim(cast((SELECT RTRIM(U.NUMMEDIDA) AS NUMMEDIDA FROM UNIDADMEDIDA U WHERE P.CODMEDIDA = U.CODMEDIDA AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMEDIDA, " &
          "isnull(rtrim(cast((SELECT RTRIM(U.DESMEDIDA) AS DESMEDIDA FROM UNIDADMEDIDA U WHERE P.CODMEDIDA = U.CODMEDIDA AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMEDIDA, " &
          "isnull(rtrim(cast((SELECT RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADPRODUCTO FROM ESTADOPRODUCTO E WHERE P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMESTADOPRODUCTO, " &
          "isnull(rtrim(cast((SELECT RTRIM(E.DESESTADOPRODUCTO) AS DESESTADPRODUCTO FROM ESTADOPRODUCTO E WHERE P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESESTADOPRODUCTO, " &
          "isnull(rtrim(cast((SELECT RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO FROM DESCUENTOPRODUCTO D WHERE P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMDESCUENTO, " &
          "isnull((SELECT ISNULL(D.PORCENTAJEDESCUENTO,0) AS PORCENTAJEDESCUENTO FROM DESCUENTOPRODUCTO D WHERE P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE),0) AS PORCENTAJEDESCUENTO, " &
          "isnull(rtrim(cast((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA1 FROM PLANCUENTAS PLA WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) as varchar(40))),'') AS NUMCTAMER, " &
          "isnull(rtrim(cast((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA1 FROM PLANCUENTAS PLA WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) as varchar(40))),'') AS DESCTAMER, " &
          "isnull(rtrim(cast((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA2 FROM PLANCUENTAS PLA WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) as varchar(40))),'') AS NUMCTAVTA, " &
          "isnull(rtrim(cast((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA2 FROM PLANCUENTAS PLA WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) as varchar(40))),'') AS DESCTAVTA, " &
          "isnull(rtrim(cast((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA3 FROM PLANCUENTAS PLA WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) as varchar(40))),'') AS NUMCTACOSTO, " &
          "isnull(rtrim(cast((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA3 FROM PLANCUENTAS PLA WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) as varchar(40))),'') AS DESCTACOSTO " &
          "FROM PRODUCTOS AS P WHERE P.CODPRODUCTO = " & codigo_de_producto & " AND P.CODEMPRESA = " & codigo_empresa & ""

        ' The result has one row when the product exists for that company and none otherwise. The
        ' connection is closed before the DataSet is returned.
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        da.Fill(ds)
        ser.Cerrar(cnn)
        Productos_Datos = ds
    End Function

#End Region

End Class
