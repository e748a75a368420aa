' Rewrites an existing sale and its warranty records, and lists the sale codes of a company.
' Modificar works inside one SQL transaction: it returns the old line quantities to branch stock,
' deletes and reinserts the lines, updates the header, and, when estado is 0, takes the new
' quantities off stock and rebuilds the installments. GenerarGarantia marks a sale delivered and
' replaces its warranty rows under the same transaction pattern. Both methods open the connection
' through ser.Abrir and close it through ser.Cerrar in Finally. They report failure by returning
' False after rolling back. They work through cnn, sql, dr, da, ds and strFecha, which are not
' declared in these methods, so calls on one instance share that state.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports BD.AccesoBD
Imports System.Exception
Imports System.Globalization


Partial Public Class Ventas


    ''' <summary>
    ''' Returns True only when every statement ran and the transaction committed. Any exception
    ''' rolls everything back and returns False. Decimal strings from the caller come in with dots
    ''' as thousands separators and a comma as the decimal sign. Each one is rewritten before it is
    ''' sent: "1.234,56" loses its dots to become "1234,56", and its comma then turns into a dot,
    ''' giving "1234.56".
    ''' </summary>
    Public Function Modificar(ByVal cod_venta As Long, ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numVenta As String, ByVal fechaVenta As DateTime, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_descuento As String, ByVal porcendescuento As String, ByVal codvendedor As Integer, ByVal estado As Integer, ByVal tipoVenta As String, ByVal detalles As DataTable, ByVal detcobranza As DataTable, ByVal modalidad As String, ByVal codigo_ip As String, ByVal tipoprecio As Integer, ByVal direnvio As String, ByVal codigo_ip2 As String, ByVal codCompro As Integer, ByVal comisionprofesional As String, ByVal codClienteprofesional As String, ByVal codruta As Long, ByVal codcondicion As Long, ByVal codlista As Long, ByVal codchofer As Long, ByVal numSucursal As Integer, ByVal promedioComision As String, ByVal numSucursalPertenece As String, Optional ByVal codpresupuesto As Long = 0) As Boolean

        Dim respuesta As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        Dim comm As SqlClient.SqlCommand = cnn.CreateCommand
        ' The name given here is the one Rollback uses in the Catch block, so the two must match.
        Dim transaccion As SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")
        comm.Connection = cnn
        comm.Transaction = transaccion
        b = Now
        ' The invariant culture and the fixed pattern make FECGRA, which is pasted as a text
        ' literal into several statements, read the same whatever the machine's regional settings
        ' are.
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture)

        Try
            '----------------------------devolver lo del anterior-----------------
            sql = ""
            ' The old lines must be read before they are deleted further down, because they are
            ' the only record of what this sale took from stock.
            sql = "select * from ventasdetalle where codventa = " & cod_venta & ""
            comm.CommandText = sql
            dr = comm.ExecuteReader
            ' This is an in-memory copy of the old lines, so the reader can be closed before the
            ' stock UPDATEs reuse the same command and connection.
            Dim detanterior As New DataTable("detanterior")
            Dim Lin As New DataColumn("Lin", GetType(System.Int64))
            Dim CodProducto As New DataColumn("CodProducto", GetType(System.Int64))
            Dim Cantidad As New DataColumn("Cantidad", GetType(System.String))
            detanterior.Columns.Add(Lin)
            detanterior.Columns.Add(Cantidad)
            detanterior.Columns.Add(CodProducto)
            Dim nroLinea As Integer
            Dim Fila As DataRow
            While dr.Read
                ' Each row is added first with only its running number and then filled through
                ' that index, so row k holds the k-th line returned by the query.
                nroLinea = detanterior.Rows.Count + 1
                Fila = detanterior.NewRow
                Fila("Lin") = nroLinea
                detanterior.Rows.Add(Fila)
                detanterior.Rows(nroLinea - 1)("Codproducto") = dr("Codproducto")
                detanterior.Rows(nroLinea - 1)("Cantidad") = dr("Cantidadventa")
            End While
            dr.Close()
            Dim j As Integer
            For j = 0 To detanterior.Rows.Count - 1
                sql = ""
                ' Puts each old quantity back into the stock of the branch still stored on the
                ' sale header before the lines are deleted. The later subtraction then starts
                ' from the stock as it was before this sale.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                "WHERE CODSUCURSAL = (SELECT CODSUCURSAL FROM VENTAS WHERE CODVENTA = " & cod_venta & ") AND CODPRODUCTO = @CODPRODUCTO"
                comm.CommandText = sql
                ' The quantity comes from the database, not from user input, so only a comma is
                ' turned into a dot here and no dots are stripped.
                comm.Parameters.AddWithValue("@CANTIDAD", Funcion.Cadenas.Reemplazar(detanterior.Rows(j)("Cantidad"), ",", "."))
                comm.Parameters.AddWithValue("@CODPRODUCTO", detanterior.Rows(j)("Codproducto"))
                comm.ExecuteNonQuery()
                ' The command is reused for every statement, so its parameters are cleared each
                ' time. Otherwise the next AddWithValue would meet names that are already present.
                comm.Parameters.Clear()
            Next

            sql = ""
            ' All old lines are removed, and the full set from detalles is inserted again below.
            ' No line is updated in place.
            sql = "DELETE FROM ventasdetalle WHERE codventa = " & cod_venta & ""
            comm.CommandText = sql
            comm.ExecuteNonQuery()

            ' The average commission gets the same conversion as the line values, for example
            ' "12,5" becomes "12.5".
            promedioComision = promedioComision.Replace(".", "")
            promedioComision = promedioComision.Replace(",", ".")
            '-------------------------------------------------------------------------------------------------
            sql = ""
            ' This statement may change CODSUCURSAL. The stock return above has already read the
            ' old branch from VENTAS, so the old quantities go back where they came from, and the
            ' new ones are taken from codSucursal below.
            sql = "UPDATE VENTAS SET CODMONEDA = " & codMoneda & ", CODUSUARIO = " & codUsuario & ", CODSUCURSAL = " & codSucursal & ", " & _
                  "CODCLIENTE = " & codCliente & ", CODCOMPROBANTE = " & codComprobante & ", NUMVENTA = @NUMVENTA, " & _
                  "PORCENTAJEDESCUENTO = @PORCENTAJEDESCUENTO, " & _
                  "FECHAVENTA = @FECHAVENTA, TIPOVENTA = @TIPOVENTA, COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2, " & _
                  "MODALIDADPAGO = @MODALIDADPAGO, ESTADO = " & estado & ", " & _
                  "TOTALEXENTA = @TOTALEXENTA, TOTALGRAVADA = @TOTALGRAVADA, TOTALIVA = @TOTALIVA, CODRUTA = " & codruta & ", " & _
                  "TOTALDESCUENTO = @TOTALDESCUENTO, FECGRA = '" & strFecha & "', PROMEDIOCOMISION = @PROMEDIOCOMISION" & _
                  " WHERE CODVENTA = " & cod_venta & ""
            comm.CommandText = sql
            ' If() turns a Nothing argument into an empty string, so the parameter always carries
            ' a value.
            comm.Parameters.AddWithValue("@NUMVENTA", If(numVenta, ""))
            comm.Parameters.AddWithValue("@FECHAVENTA", fechaVenta)
            comm.Parameters.AddWithValue("@PORCENTAJEDESCUENTO", porcendescuento)
            comm.Parameters.AddWithValue("@TIPOVENTA", If(tipoVenta, ""))
            comm.Parameters.AddWithValue("@COTIZACION1", Funcion.Cadenas.Reemplazar(cotizacion1, ",", "."))
            comm.Parameters.AddWithValue("@COTIZACION2", Funcion.Cadenas.Reemplazar(cotizacion2, ",", "."))
            comm.Parameters.AddWithValue("@MODALIDADPAGO", If(modalidad, ""))
            comm.Parameters.AddWithValue("@TOTALEXENTA", total_exenta)
            comm.Parameters.AddWithValue("@TOTALGRAVADA", total_gravada)
            comm.Parameters.AddWithValue("@TOTALIVA", total_iva)
            comm.Parameters.AddWithValue("@TOTALDESCUENTO", total_descuento)
            comm.Parameters.AddWithValue("@PROMEDIOCOMISION", promedioComision)
            comm.ExecuteNonQuery()
            comm.Parameters.Clear()
            Dim y As Integer
            'insertar el detalle nuevamente
            Dim i As Integer
            Dim cantidad_sinpunto As String
            Dim lista_sinpunto As String
            Dim neto_sinpunto As String
            Dim bruto_sinpunto As String
            Dim costopromedio_sinpunto As String
            Dim ultimocosto_sinpunto As String
            Dim iva_sinpunto As String
            Dim descuento_sinpunto As String
            Dim descuentomaximo_sinpunto As String
            Dim comision_sinpunto As String

            ' Every decimal column of each detail row goes through the dot-strip and comma-to-dot
            ' conversion before the INSERT. The detail table must have every column named here, or
            ' the loop throws and the whole edit rolls back.
            For i = 0 To detalles.Rows.Count - 1
                cantidad_sinpunto = detalles.Rows(i)("cantidad")
                cantidad_sinpunto = cantidad_sinpunto.Replace(".", "")
                cantidad_sinpunto = cantidad_sinpunto.Replace(",", ".")

                bruto_sinpunto = detalles.Rows(i)("precioventabruto")
                bruto_sinpunto = bruto_sinpunto.Replace(".", "")
                bruto_sinpunto = bruto_sinpunto.Replace(",", ".")

                neto_sinpunto = detalles.Rows(i)("precioventaneto")
                neto_sinpunto = neto_sinpunto.Replace(".", "")
                neto_sinpunto = neto_sinpunto.Replace(",", ".")

                lista_sinpunto = detalles.Rows(i)("precioventalista")
                lista_sinpunto = lista_sinpunto.Replace(".", "")
                lista_sinpunto = lista_sinpunto.Replace(",", ".")

                costopromedio_sinpunto = detalles.Rows(i)("costopromedio")
                costopromedio_sinpunto = costopromedio_sinpunto.Replace(".", "")
                costopromedio_sinpunto = costopromedio_sinpunto.Replace(",", ".")

                ultimocosto_sinpunto = detalles.Rows(i)("ultimocosto")
                ultimocosto_sinpunto = ultimocosto_sinpunto.Replace(".", "")
                ultimocosto_sinpunto = ultimocosto_sinpunto.Replace(",", ".")

                iva_sinpunto = detalles.Rows(i)("poriva")
                iva_sinpunto = iva_sinpunto.Replace(".", "")
                iva_sinpunto = iva_sinpunto.Replace(",", ".")

                descuento_sinpunto = detalles.Rows(i)("pordesc")
                descuento_sinpunto = descuento_sinpunto.Replace(".", "")
                descuento_sinpunto = descuento_sinpunto.Replace(",", ".")

                comision_sinpunto = detalles.Rows(i)("porcencomi")
                comision_sinpunto = comision_sinpunto.Replace(".", "")
                comision_sinpunto = comision_sinpunto.Replace(",", ".")

                sql = ""
                ' LINEANUMERO is computed in SQL as i + 1, so the lines are numbered 1 to n in the
                ' order of detalles.
                sql = "INSERT INTO VENTASDETALLE(" & _
                "CODPRODUCTO, CODVENTA, CODMONEDA, " & _
                "CANTIDADVENTA, PRECIOVENTABRUTO, PRECIOVENTANETO, PRECIOVENTALISTA, " & _
                "COSTOPROMEDIO, COSTOULTIMO, IVA, [DESC], PORCENCOMI, LINEANUMERO" & _
                ") VALUES (@CODPRODUCTO, " & cod_venta & ", @CODMONEDA, @CANTIDADVENTA, @PRECIOVENTABRUTO, @PRECIOVENTANETO, @PRECIOVENTALISTA, " & _
                "@COSTOPROMEDIO, @COSTOULTIMO, @IVA, " & _
                "@DESC, @PORCENCOMI, " & "" & i & " +" & " 1" & ") "

                comm.CommandText = sql
                comm.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i)("Codproducto"))
                comm.Parameters.AddWithValue("@CODMONEDA", detalles.Rows(i)("codmoneda"))
                comm.Parameters.AddWithValue("@CANTIDADVENTA", cantidad_sinpunto)
                comm.Parameters.AddWithValue("@PRECIOVENTABRUTO", bruto_sinpunto)
                comm.Parameters.AddWithValue("@PRECIOVENTANETO", neto_sinpunto)
                comm.Parameters.AddWithValue("@PRECIOVENTALISTA", lista_sinpunto)
                comm.Parameters.AddWithValue("@COSTOPROMEDIO", costopromedio_sinpunto)
                comm.Parameters.AddWithValue("@COSTOULTIMO", ultimocosto_sinpunto)
                comm.Parameters.AddWithValue("@IVA", iva_sinpunto)
                comm.Parameters.AddWithValue("@DESC", descuento_sinpunto)
                comm.Parameters.AddWithValue("@PORCENCOMI", comision_sinpunto)
                comm.ExecuteNonQuery()
                comm.Parameters.Clear()

            Next

            ' Stock is moved, and installments are rebuilt further down, only for estado 0. For
            ' other states the old quantities stay returned and the installments stay deleted.
            If estado = "0" Then
                'stock para productos del detalle

                For y = 0 To detalles.Rows.Count - 1

                    sql = ""
                    ' When the product has no row for this branch, the query returns nothing, and
                    ' dr("existe") throws inside the inner Try. The empty Catch swallows that and
                    ' leaves validar at 0, so the INSERT branch is taken.
                    sql = "select isnull(codproducto,0) as existe from productosucursal where codsucursal = " & codSucursal & _
                          " and codproducto = @CODPRODUCTO"
                    comm.CommandText = sql
                    comm.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(y)("Codproducto"))
                    dr = comm.ExecuteReader
                    Dim validar As Integer = 0
                    Try
                        dr.Read()
                        If dr("existe") = 0 Then
                            validar = 0
                        Else
                            validar = 1
                        End If
                    Catch
                    Finally
                        ' The reader is closed in Finally whatever happened, because the
                        ' connection cannot run the next command while it is open.
                        dr.Close()
                    End Try

                    If validar = 0 Then
                        sql = ""
                        ' A product new to the branch starts with negative stock equal to the
                        ' quantity sold. For example, selling 3 stores CANTIDAD -3, STOCKINICIAL 0
                        ' and the sale date as ULTIMOINVENTARIO.
                        sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                              "VALUES (@CODPRODUCTO, " & codSucursal & ", @CANTIDAD *-1, 0, @FECHAVENTA, '" & strFecha & "')"
                    Else

                        sql = ""
                        ' An existing row is reduced by the sold quantity. Stock is not checked,
                        ' so CANTIDAD can go below zero.
                        sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                        "WHERE CODSUCURSAL = " & codSucursal & " AND CODPRODUCTO = @CODPRODUCTO"

                    End If
                    comm.CommandText = sql
                    ' @FECHAVENTA is added for both branches; the UPDATE text simply does not
                    ' reference it.
                    comm.Parameters.AddWithValue("@CANTIDAD", Convert.ToString(detalles.Rows(y)("Cantidad")).Replace(".", "").Replace(",", "."))
                    comm.Parameters.AddWithValue("@FECHAVENTA", fechaVenta)
                    comm.ExecuteNonQuery()
                    comm.Parameters.Clear()
                Next

            End If

            '--------------------------------CUOTAS------------------------

            sql = ""
            ' Installments are deleted regardless of estado and are reinserted only in the block
            ' below.
            sql = "DELETE FROM FACTURACOBRAR WHERE CODVENTA = " & cod_venta & ""
            comm.CommandText = sql
            comm.ExecuteNonQuery()

            If estado = "0" Then

                Dim x As Integer
                Dim importe_cuota As String
                For x = 0 To detcobranza.Rows.Count - 1

                    ' The installment amount gets the same thousands/decimal conversion as the
                    ' line values.
                    importe_cuota = detcobranza.Rows(x)("importe")
                    importe_cuota = importe_cuota.Replace(".", "")
                    importe_cuota = importe_cuota.Replace(",", ".")

                    sql = ""
                    sql = "INSERT INTO FACTURACOBRAR(" & _
                    "CODVENTA, CODNUMEROCUOTA, CODUSUARIO, " & _
                    "CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA" & _
                    ") VALUES (" & "" & cod_venta & "" & ", @CODNUMEROCUOTA, " & "" & codUsuario & "" & ", " & _
                    "" & codEmpresa & "" & ", @FECHAVCTO, @IMPORTECUOTA, @SALDOCUOTA, " & "'" & "" & strFecha & "" & "')"
                    comm.CommandText = sql
                    comm.Parameters.AddWithValue("@CODNUMEROCUOTA", detcobranza.Rows(x)("cuota"))
                    comm.Parameters.AddWithValue("@FECHAVCTO", detcobranza.Rows(x)("vencimiento"))
                    comm.Parameters.AddWithValue("@IMPORTECUOTA", importe_cuota)
                    ' A newly written installment has nothing paid yet, so its balance starts
                    ' equal to its amount.
                    comm.Parameters.AddWithValue("@SALDOCUOTA", importe_cuota)
                    comm.ExecuteNonQuery()
                    comm.Parameters.Clear()
                Next
            End If

            ' The commit runs only after the header, the lines, the stock and the installments
            ' have all been written, so a failure at any step leaves the sale as it was before the
            ' call.
            transaccion.Commit()
            respuesta = True

        Catch ex As System.Exception
            Try
                ' The rollback sits in its own Try so that an error while rolling back does not
                ' escape the method. Either way, respuesta ends False.
                transaccion.Rollback("Comprobanteventas")
            Catch ex2 As System.Exception
                If transaccion.Connection IsNot Nothing Then
                    respuesta = False
                End If
            End Try
            respuesta = False
        Finally
            ' The connection is closed on both the success path and the failure path.
            ser.Cerrar(cnn)
        End Try

        Return respuesta
    End Function


    ''' <summary>
    ''' Returns True after committing. On error it rolls back, shows the exception message in a
    ''' message box, and returns False. Every call first deletes all warranty rows of the sale and
    ''' then inserts one row per row of dtVentaGarantia, so an empty table leaves the sale with no
    ''' warranties but still marked delivered.
    ''' </summary>
    Public Function GenerarGarantia(ByVal cod_venta As Long, ByVal codClienteFinal As String, ByVal codClienteMayorista As String, ByVal codigo_empresa As Long, ByVal codUsuario As Long, ByVal dtVentaGarantia As DataTable) As Boolean

        Dim respuesta As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        Dim comm As SqlClient.SqlCommand = cnn.CreateCommand
        Dim transaccion As SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")
        comm.Connection = cnn
        comm.Transaction = transaccion

        ' A client code of "0" is replaced by the marker "NULL", which the parameters below turn
        ' into DBNull.Value.
        If codClienteFinal = "0" Then
            codClienteFinal = "NULL"
        End If

        If codClienteMayorista = "0" Then
            codClienteMayorista = "NULL"
        End If

        Try

            'INSERCION EN VENTASGARANTIA PARA CADA PRODUCTO/SERIE  
            sql = ""
            ' ENTREGADO = 1 is the flag that DsRecorrerCodigoEntregado filters on.
            sql = "UPDATE VENTAS SET ENTREGADO = 1, FECGRA = GETDATE() WHERE CODVENTA = " & cod_venta & ""
            comm.CommandText = sql
            comm.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM VENTASGARANTIA WHERE CODVENTA = " & cod_venta
            comm.CommandText = sql
            comm.ExecuteNonQuery()

            Dim i As Integer
            Dim fecini As Object
            Dim fecfin As Object

            For i = 0 To dtVentaGarantia.Rows.Count - 1

                fecini = dtVentaGarantia.Rows(i)("FECINIGARANTIA")
                fecfin = dtVentaGarantia.Rows(i)("FECFINGARANTIA")


                ' An empty date cell is stored as a database NULL instead of as an empty string.
                If dtVentaGarantia.Rows(i)("FECINIGARANTIA") = "" Then
                    fecini = DBNull.Value
                End If

                If dtVentaGarantia.Rows(i)("FECFINGARANTIA") = "" Then
                    fecfin = DBNull.Value
                End If

                sql = ""
                ' The new key is the current maximum plus one, for example 41 becomes 42 and an
                ' empty table gives 1. UPDLOCK and HOLDLOCK keep that range locked until the
                ' transaction ends, so two concurrent calls cannot compute the same key.
                sql = "DECLARE @CODVTAGARANTIA NUMERIC(18) " & vbCrLf & _
                      "SET @CODVTAGARANTIA = (SELECT ISNULL(MAX(CODVTAGARANTIA), 0) + 1 FROM VENTASGARANTIA WITH (UPDLOCK, HOLDLOCK))" & vbCrLf & _
                      "INSERT INTO VENTASGARANTIA(CODVTAGARANTIA, CODVENTA, CODPRODUCTO, CODEMPRESA, " & vbCrLf & _
                      "SERIE, GARANTIA, TIPOGARANTIA, FECINIGARANTIA, FECFINGARANTIA, CODUSUARIO, " & vbCrLf & _
                      "FECGRA, CODCLIENTEMAYORISTA, CODCLIENTEFINAL)" & vbCrLf & _
                      "VALUES(@CODVTAGARANTIA, " & cod_venta & ", " & vbCrLf & _
                      "@CODPRODUCTO, " & _
                      "" & codigo_empresa & ", " & vbCrLf & _
                      "@SERIE, " & _
                      "@GARANTIA, " & vbCrLf & _
                      "@TIPOGARANTIA, " & vbCrLf & _
                      "@FECINIGARANTIA, " & vbCrLf & _
                      "@FECFINGARANTIA, " & vbCrLf & _
                      "" & codUsuario & ", GETDATE(), " & _
                      "@CODCLIENTEMAYORISTA, " & _
                      "@CODCLIENTEFINAL)"

                comm.CommandText = sql
                comm.Parameters.AddWithValue("@CODPRODUCTO", dtVentaGarantia.Rows(i)("CODPRODUCTO"))
                comm.Parameters.AddWithValue("@SERIE", Convert.ToString(dtVentaGarantia.Rows(i)("SERIE")))
                comm.Parameters.AddWithValue("@GARANTIA", dtVentaGarantia.Rows(i)("GARANTIA"))
                comm.Parameters.AddWithValue("@TIPOGARANTIA", Convert.ToString(dtVentaGarantia.Rows(i)("TIPOGARANTIA")))
                comm.Parameters.AddWithValue("@FECINIGARANTIA", fecini)
                comm.Parameters.AddWithValue("@FECFINGARANTIA", fecfin)
                ' CObj gives both branches of If() the type Object, so either DBNull.Value or the
                ' client code string can be passed.
                comm.Parameters.AddWithValue("@CODCLIENTEMAYORISTA", If(codClienteMayorista = "NULL", CObj(DBNull.Value), CObj(codClienteMayorista)))
                comm.Parameters.AddWithValue("@CODCLIENTEFINAL", If(codClienteFinal = "NULL", CObj(DBNull.Value), CObj(codClienteFinal)))
                comm.ExecuteNonQuery()
                comm.Parameters.Clear()

            Next

            ' The audit record is written through the same command, so it is part of this
            ' transaction and is rolled back with it on failure.
            auditoria.InsertarTabla("Ventas Garantía", cod_venta, "Generación de Garantía.", 1, 0, 0, codUsuario, codigo_empresa, comm)

            transaccion.Commit()
            respuesta = True

        Catch ex As System.Exception
            Try
                transaccion.Rollback("Comprobanteventas")
            Catch ex2 As System.Exception
                If transaccion.Connection IsNot Nothing Then
                    respuesta = False
                    ' This early Return skips the message box, but Finally still closes the
                    ' connection.
                    Return respuesta
                End If
            End Try
            MsgBox("Error" & vbCrLf & ex.Message)
            respuesta = False
        Finally
            ser.Cerrar(cnn)
        End Try

        Return respuesta
    End Function


    ''' <summary>
    ''' Fills a DataSet with the codventa of every sale of the company whose ESTADO is not 5. The
    ''' connection is closed after Fill, and the same shared ds field is returned.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long, ByVal tipoprecio As Integer, Optional ByVal con_presupuesto As String = "N") As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "select codventa from ventas V where V.codempresa = " & codigo_empresa & " and V.ESTADO <> 5 "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function


    ''' <summary>
    ''' Like DsRecorrerCodigo, but it also excludes ESTADO 1 and keeps only the sales whose
    ''' ENTREGADO equals the given flag. GenerarGarantia sets that flag to 1.
    ''' </summary>
    Public Function DsRecorrerCodigoEntregado(ByVal codigo_empresa As Long, ByVal tipoprecio As Integer, ByVal entregado As Int16, Optional ByVal con_presupuesto As String = "N") As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "select codventa from ventas V where V.codempresa = " & codigo_empresa & " and V.ESTADO NOT IN(1,5) AND V.ENTREGADO = " & entregado
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)

        Return ds
    End Function

End Class
