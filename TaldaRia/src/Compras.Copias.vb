' Deletes a purchase together with every row that hangs off it, changes a purchase's user, branch
' and stamp number, and lists pending uncovered order quantities per product. Each method opens
' the shared connection sqlc through ser.Abrir and closes it through ser.Cerrar in its Finally
' block. All of them reuse the same cmd, sql and data adapter, so their calls must not overlap.
' The two writing methods bind cmd to myTrans before executing anything, so every statement they
' issue commits or rolls back as one unit.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports Funcion
Imports BD

Partial Public Class Compras

    ''' <summary>
    ''' Runs in one "EliminarCompras" transaction. Child tables are cleared first and COMPRAS last,
    ''' then branch stock is reduced and an audit row is written. Returns True only after Commit;
    ''' any exception shows a message box, rolls back and returns False.
    ''' </summary>
    Public Function Eliminarcopia(ByVal cod_compra As Long, ByVal detdetalle As DataTable, ByVal codsucursal As Long, ByVal codempresa As Long, ByVal codigo_comprobante As Long, _
                                    ByVal codigo_usuario As Long, ByVal codigo_moneda As Long, ByVal totalcompra As String, ByVal cotizacion1 As String, _
                                    ByVal cotizacion2 As String, ByVal fecha_compra As String, ByVal numero As String) As Boolean

        Dim i As Integer
        Dim E As Long
        Dim j As Long
        ' Holds the debit codes found for this purchase in slots 0 to 9999, with contadorupdate
        ' counting the filled slots. A 10001st code throws, which lands in Catch and rolls
        ' everything back.
        Dim codsDebito(9999) As Long
        Dim codsRetenciones As New DataTable("RETENCIONES")
        Dim contadorupdate As Long = 0

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCompras")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""

            sql = "SELECT CODDEBITO AS CODDEBITO FROM COMPRASCHEQUESEMITIDOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                codsDebito(contadorupdate) = CLng(dr.Item("CODDEBITO"))
                contadorupdate += 1
            Loop
            dr.Close()

            sql = ""

            sql = "DELETE FROM COMPRASCHEQUESEMITIDOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            If contadorupdate >= 1 Then
                For E = 0 To contadorupdate - 1
                    sql = ""

                    sql = " DECLARE @DIFERENCIA NUMERIC(18,5) " & _
                            " IF ((SELECT IMPORTE FROM DEBITOS WHERE CODDEBITO = " & codsDebito(E) & ") - (SELECT IMPORTE FROM ORDENPAGOCHEQUE WHERE CODDEBITO = " & codsDebito(E) & " AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & "))) " & _
                            " > 0 " & _
                            " BEGIN " & _
                            " SET @DIFERENCIA = (SELECT IMPORTE FROM DEBITOS WHERE CODDEBITO = " & codsDebito(E) & ") - (SELECT IMPORTE FROM ORDENPAGOCHEQUE WHERE CODDEBITO = " & codsDebito(E) & " AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ")) " & _
                            " UPDATE DEBITOS SET IMPORTE = @DIFERENCIA WHERE CODDEBITO = " & codsDebito(E) & " " & _
                            " DELETE FROM ORDENPAGOCHEQUE WHERE CODDEBITO =  " & codsDebito(E) & " AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ") " & _
                            " END " & _
                            " ELSE " & _
                            " BEGIN " & _
                            " DELETE FROM ORDENPAGOCHEQUE WHERE CODDEBITO =  " & codsDebito(E) & " AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ") " & _
                            " DELETE FROM DEBITOS WHERE CODDEBITO = " & codsDebito(E) & " " & _
                            " END "


                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                Next

            End If

            sql = ""

            sql = "DELETE FROM COMPRASNOTACREDITO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'vuelve a setear la variable sql

            sql = ""

            sql = "DELETE FROM COMPRASTARJETAS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            codsRetenciones.Rows.Clear()

            'vuelve a setear la variable sql

            sql = ""

            sql = "SELECT CODRETEN FROM COMPRASRETENCION WHERE CODCOMPRA = " & cod_compra & " "

            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(codsRetenciones)

            'vuelve a setear la variable sql

            sql = ""

            sql = "DELETE FROM COMPRASRETENCION WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""


            sql = "DELETE FROM COMPRASFORMAPAGO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To codsRetenciones.Rows.Count - 1
                sql = ""
                ' Sends two deletes per retention code in a single batch, one for PAGORETENFACTURA
                ' and one for PAGORETENCION.
                sql = "DELETE FROM PAGORETENFACTURA WHERE CODRETEN = " & codsRetenciones.Rows(i).Item("CODRETEN") & " " & vbCrLf & _
                    " DELETE FROM PAGORETENCION WHERE CODRETEN = " & codsRetenciones.Rows(i).Item("CODRETEN") & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            'vuelve a setear la variable sql

            sql = ""

            sql = "DELETE FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'vuelve a setear la variable sql

            sql = ""
            sql = "DELETE FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'vuelve a setear la variable sql

            sql = ""

            sql = "DELETE FROM COMPRASORDENCOMPRA WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            'vuelve a setear la variable sql

            sql = ""

            sql = "DELETE FROM COMPRASGASTOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            'vuelve a setear la variable sql

            sql = ""


            sql = "DELETE FROM COMPRASPORCENPRECIO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'vuelve a setear la variable sql

            sql = ""

            sql = "DELETE FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'vuelve a setear la variable sql

            sql = ""

            ' The COMPRAS header goes last, after every table keyed by CODCOMPRA has been emptied.
            sql = "DELETE FROM COMPRAS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'vuelve a setear la variable sql

            sql = ""
            ' cmd is shared, so stale parameters from earlier calls are removed before the batched
            ' stock update adds its own.
            cmd.Parameters.Clear()
            For j = 0 To detdetalle.Rows.Count - 1
                ' Only rows flagged "1" touch stock. Each one appends an UPDATE whose parameter
                ' names carry the row index, so the batch has no collisions: rows 0 and 2 give
                ' @CANTIDAD0 and @CANTIDAD2.
                If detdetalle.Rows(j).Item("ActualizarStock") = "1" Then
                    cantidad = detdetalle.Rows(j).Item("cantidad")
                    ' Turns text like "1.234,50" into "1234.50". Thousands dots are stripped
                    ' first, then the decimal comma becomes a point, so CAST AS NUMERIC can parse
                    ' it.
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costopp = detdetalle.Rows(j).Item("CostoPPMaestro")
                    costopp = costopp.Replace(".", "")
                    costopp = costopp.Replace(",", ".")


                    sql = sql & _
                    "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - CAST(@CANTIDAD" & j & " AS NUMERIC(18,5)) " & _
                    "WHERE CODPRODUCTO = @CODPRODUCTO" & j & " " & _
                    "AND CODSUCURSAL = " & codsucursal & " "
                    cmd.Parameters.AddWithValue("@CANTIDAD" & j, cantidad)
                    cmd.Parameters.AddWithValue("@CODPRODUCTO" & j, detdetalle.Rows(j).Item("CodProducto"))
                End If
            Next
            ' sql was reset before the loop, so it is still empty when no row asked for a stock
            ' update, and the execute is skipped.
            If sql <> "" Then
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()

            ' cmd is passed in, so the audit insert joins the open transaction and is undone along
            ' with the deletions on failure. The branch, receipt type and currency descriptions
            ' are looked up from their codes.
            auditoria.InsertarMovimiento("Compras", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codsucursal, codempresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codempresa) & " ", numero & " ", _
             funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codempresa), cotizacion1, cotizacion2, fecha_compra, Now.ToShortDateString, "", totalcompra, _
             detdetalle.Rows.Count, 0, 0, 1, codigo_usuario, codempresa, cmd)

            myTrans.Commit()
            Eliminarcopia = True
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' A SqlException from the rollback itself is swallowed, and the method still returns
            ' False.
            Try
                myTrans.Rollback("EliminarCompras")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Eliminarcopia = False
                End If
            End Try
            Eliminarcopia = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Writes only the user, branch, the server time into FECGRA and NROTIMBRADO for cod_compra,
    ''' inside a "ModificarCompras" transaction. None of the other arguments reach the statement.
    ''' Returns True after Commit, and False after a rollback and message box.
    ''' </summary>
    Public Function ModificarCOPIASOLOTIMBRADO(ByVal cod_compra As Long, ByVal codigo_moneda As Long, ByVal codigo_usuario As Long,
                              ByVal codigo_empresa As Long, ByVal codigo_sucursal As Integer, ByVal codigo_proveedor As Long,
                              ByVal codigo_comprobante As Integer, ByVal numero_compra As String, ByVal fecha_compra As Date, ByVal cotizacion1 As String,
                              ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String,
                              ByVal total_iva As String, ByVal total_compra As String, ByVal total_descuento As String,
                              ByVal baseImponible As String, ByVal numresponsable As String, ByVal detalles As DataTable, ByVal detpaganza As DataTable,
                              ByVal tipofactura As Boolean, ByVal codigo_tipogastodet As Long, ByVal codigo_centrocosto As Long,
                              ByVal modalidadPago As Integer, ByVal detOrdenCompra As DataTable, ByVal detGastoCompra As DataTable, ByVal detPorcentajePrecio As DataTable,
                              ByVal canDecimales As Integer, ByVal detTarjeta As DataTable, ByVal NROTIMBRADO As String) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCompras")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            sql = "UPDATE COMPRAS SET CODUSUARIO = " & codigo_usuario & ", CODSUCURSAL = " & codigo_sucursal & ",FECGRA = GETDATE(), NROTIMBRADO = @NROTIMBRADO WHERE CODCOMPRA = " & cod_compra & " "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing stamp number is stored as an empty string, so this update never writes
            ' NULL to NROTIMBRADO.
            cmd.Parameters.AddWithValue("@NROTIMBRADO", If(NROTIMBRADO, ""))
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarCompras")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox("Error" & vbCrLf & ex.Message)
            Return False
        Finally
            ' Clearing parameters in Finally keeps @NROTIMBRADO from leaking into the next
            ' statement sent through the shared cmd.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Sums CANTIDADPEN per product across all of PEDIDONOCUBIERTO and joins PRODUCTOS for the
    ''' name. codigoSucursal is not in the query, so the totals cover every branch. The inner join
    ''' drops products that have no PRODUCTOS row.
    ''' </summary>
    Function DsRecorrerPedidosNoCubiertos(ByVal codigoSucursal As Long) As DataTable

        ser.Abrir(sqlc)
        ' dtDetalle is a shared table that is emptied and refilled here, and the same object is
        ' returned. A later call therefore overwrites what an earlier caller received.
        dtDetalle.Rows.Clear()

        sql = ""


        sql = vbCrLf & "select PNC.CODPRODUCTO as CODPRODUCTO, SUM(CANTIDADPEN) as CANTPENDIENTE, " & vbCrLf & _
          vbTab & "    P.DESPRODUCTO as PRODUCTO " & vbCrLf & _
          "from PEDIDONOCUBIERTO PNC " & vbCrLf & _
          vbTab & " inner join PRODUCTOS P on PNC.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
          "group by PNC.CODPRODUCTO, P.DESPRODUCTO" & vbCrLf

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' On a query error the caller gets the table with no rows instead of an exception.
            dtDetalle.Rows.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function
End Class
