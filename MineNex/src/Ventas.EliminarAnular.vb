' Deletes or annuls a sale, with each call running its statements inside one SQL transaction.
' eliminar removes the sale's presupuesto, detail and header rows; when anulado is 0 it first adds
' the detail quantities back to PRODUCTOSUCURSAL and drops FACTURACOBRAR rows. Anular keeps the
' sale and its details but unwinds the cash receipt linked through CAJAFACTURASCOBRADAS, returns
' stock, drops FACTURACOBRAR and VENTASPRESUPUESTO rows and sets ESTADO to 1. Both methods reuse
' the class's shared ser, cmd and sql members and log an audit movement through auditoria before
' committing. On any exception they show it in a message box, roll back and return False, and they
' close the connection in Finally.
Option Strict Off
Imports System.Data.SqlClient

Partial Public Class Ventas

#Region "Funcion Eliminar Cobranzas"
    ''' <summary>
    ''' Returns True only after Commit. Amount and quantity strings must use "," as the decimal
    ''' mark, because any "." is treated as a thousands separator and dropped.
    ''' </summary>
    Public Function eliminar(ByVal cod_venta As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal detcobranza As DataTable, ByVal Usucodigo As Long, ByVal codempresa As Long, ByVal numero As String, ByVal codcomprobante As Long, ByVal codmoneda As Long, ByVal codcliente As Long, ByVal importes As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal anulado As Long, ByVal fechaventa As String) As Boolean
        ' Example: "1.234,50" becomes "1234,50" and then "1234.50". The result is passed to the
        ' audit entry as text, not parsed.
        importes = importes.Replace(".", "")
        importes = importes.Replace(",", ".")
        ser = New BD.ABD
        cnn = New SqlConnection
        cmd = New SqlCommand
        cnn = ser.Abrir
        ' The transaction name is the one given to Rollback in the Catch block.
        Dim tr As SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")
        cmd.Connection = cnn
        cmd.Transaction = tr

        Try

            ' Anular already adds the quantities back and deletes FACTURACOBRAR rows, so this step
            ' is skipped for an annulled sale to avoid returning the stock twice.
            If anulado = 0 Then 'si eliminamos una venta no anulada
                Dim cantidad As String
                Dim i As Integer
                For i = 0 To detalles.Rows.Count - 1

                    ' The same conversion as importes, so "2,5" becomes "2.5". Decimal.Parse with
                    ' the invariant culture then gives 2.5. A non-numeric value throws and ends in
                    ' the Catch rollback.
                    cantidad = detalles.Rows(i)("cantidad")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")
                    sql = ""
                    'actualiza los stocks
                    sql = "UPDATE PRODUCTOSUCURSAL " & _
                          "SET CANTIDAD = CANTIDAD + @cantidad " & _
                          "WHERE CODSUCURSAL = " & codigo_sucursal & " AND CODPRODUCTO = @codproducto"
                    cmd.CommandText = sql
                    ' The parameter names are reused on every row, so the previous row's values
                    ' must be cleared before adding new ones.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@cantidad", Decimal.Parse(cantidad, Globalization.CultureInfo.InvariantCulture))
                    cmd.Parameters.AddWithValue("@codproducto", detalles.Rows(i)("Codproducto"))
                    cmd.ExecuteNonQuery()
                Next
                ' The statements that follow embed their values directly, so no parameters should
                ' remain attached to cmd.
                cmd.Parameters.Clear()
                If detcobranza.Rows.Count > 0 Then
                    sql = ""
                    sql = "DELETE FROM FACTURACOBRAR " & _
                          "WHERE CODVENTA = " & cod_venta & ""
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            End If
            'elimina los detalles de las ventas
            sql = ""
            ' Rows that carry this CODVENTA are removed before the ventas row itself, which is
            ' deleted last.
            sql = "DELETE FROM VENTASPRESUPUESTO WHERE CODVENTA = " & cod_venta & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM ventasdetalle WHERE CODVENTA = " & cod_venta & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            'se elimina la venta
            sql = ""
            sql = "DELETE FROM ventas WHERE codventa = " & cod_venta & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()



            ' cmd, still bound to tr, is handed to the audit call. detalles.Rows.Count is passed
            ' as the movement's item count.
            auditoria.InsertarMovimiento("Ventas", _
                                          sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codempresa), _
                                          sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & "  ", _
                                          numero, _
                                          sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), _
                                          cotizacion1, _
                                          cotizacion2, _
                                          fechaventa, _
                                          Now.ToShortDateString, _
                                          "CLIENTE : " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", codcliente, codempresa), _
                                          importes, detalles.Rows.Count, 0, 0, 1, Usucodigo, codempresa, cmd)

            ' Once Commit succeeds, the Return below still runs Finally, which closes cnn.
            tr.Commit()

            Return True

        Catch ex As Exception
            ' The full exception text is shown to the user before the method returns False.
            MsgBox(ex.ToString)

            Try
                'si hubiera error

                tr.Rollback("Comprobanteventas")
                sql = ""
                sql = "DELETE FROM VENTASDETALLE_ELI WHERE CODVENTA = " & cod_venta & " " & vbCrLf
                sql = sql & "DELETE FROM VENTAS_ELI WHERE CODVENTA = " & cod_venta & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


            Catch exec As SqlException
                If Not tr.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally

            ' This runs on success and on failure alike.
            ser.Cerrar(cnn)

        End Try
    End Function
#End Region

    Public Function Anular(ByVal cod_venta As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal detcobranza As DataTable, ByVal codcomprobante As Long, ByVal codempresa As Long, ByVal numero As String, ByVal codmoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fecha As String, ByVal codCliente As Long, ByVal clientes As String, ByVal importes As String, ByVal codusuario As Long) As Boolean

        ' Unlike eliminar, the connection is opened into the class member sqlc, and cmd is rebound
        ' to it here.
        ser.Abrir(sqlc)
        Dim tr As SqlTransaction = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "AnularVentas")
        cmd.Connection = sqlc
        cmd.Transaction = tr
        Try

            Dim codingreso As Long
            ' Every caja delete below is keyed on this codingreso, which is read from the
            ' CAJAFACTURASCOBRADAS row for this sale.
            codingreso = sentFuncion.Validar_Tabla_Sin_Empresa("CODINGRESO", "CAJAFACTURASCOBRADAS", "CODVENTA", cod_venta)
            ' A receipt that also paid other invoices keeps its payments and header; only this
            ' sale's link to it is removed.
            Dim sinOtras As String = " AND NOT EXISTS (SELECT * FROM CAJAFACTURASCOBRADAS WHERE CODINGRESO = @CODINGRESO AND CODVENTA <> @CODVENTA)"
            ' Both parameters stay attached through all the caja deletes and are not cleared until
            ' the stock batch starts.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODINGRESO", codingreso)
            cmd.Parameters.AddWithValue("@CODVENTA", cod_venta)


            sql = ""
            ' Payment detail tables are cleared before the CAJAINGRESOS header. Example: if
            ' receipt 50 paid sales 10 and 11, annulling 10 keeps every payment row and the header
            ' and removes only the (50, 10) link. If it paid only sale 10, everything under 50
            ' goes.
            sql = "DELETE FROM CAJACHEQUESRECIBIDOS WHERE CODINGRESO = " & codingreso & sinOtras
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM CAJANOTACREDITO WHERE CODINGRESO = " & codingreso & sinOtras
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM CAJATARJETAS WHERE CODINGRESO = " & codingreso & sinOtras
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM CAJAFORMACOBRO WHERE CODINGRESO = " & codingreso & sinOtras
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' Only cod_venta's link is removed; other invoices recorded under the same CODINGRESO
            ' stay linked to it.
            sql = "DELETE FROM CAJAFACTURASCOBRADAS WHERE CODINGRESO = " & codingreso & " AND CODVENTA = @CODVENTA"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' The header goes last, under the same guard, after its payment rows have been
            ' removed.
            sql = "DELETE FROM CAJAINGRESOS WHERE CODINGRESO = " & codingreso & sinOtras
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            cmd.Parameters.Clear()
            Dim cantidad As String
            Dim i As Integer
            ' All rows are sent as one batch, each with its own numbered parameter pair. With two
            ' rows, the text holds two UPDATEs using @cantidad0/@codproducto0 and
            ' @cantidad1/@codproducto1.
            For i = 0 To detalles.Rows.Count - 1
                cantidad = detalles.Rows(i)("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = sql & " " & "UPDATE PRODUCTOSUCURSAL " & _
                      "SET CANTIDAD = CANTIDAD + @cantidad" & i & " " & _
                      "WHERE CODSUCURSAL = " & codigo_sucursal & " " & _
                      "AND CODPRODUCTO = @codproducto" & i & " " & vbCrLf
                ' Quantities follow the same comma-decimal rule as in eliminar, so "1.000,5"
                ' yields 1000.5.
                cmd.Parameters.AddWithValue("@cantidad" & i, Decimal.Parse(cantidad, Globalization.CultureInfo.InvariantCulture))
                cmd.Parameters.AddWithValue("@codproducto" & i, detalles.Rows(i)("Codproducto"))
            Next
            ' With no detail rows the text stays empty, so the batch is skipped.
            If sql <> "" Then
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            ' The statements after this point concatenate their values, so the numbered stock
            ' parameters are dropped.
            cmd.Parameters.Clear()
            sql = ""
            ' FACTURACOBRAR rows are only deleted when the caller passes collection detail rows.
            If detcobranza.Rows.Count > 0 Then
                sql = ""
                sql = "DELETE FROM FACTURACOBRAR " & _
                      "WHERE CODVENTA = " & cod_venta & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            sql = ""
            sql = "DELETE FROM VENTASPRESUPUESTO WHERE CODVENTA = " & cod_venta & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' The sale header and its ventasdetalle rows are kept and only flagged with ESTADO =
            ' 1. eliminar later checks its anulado argument to avoid restoring stock again.
            sql = "UPDATE VENTAS SET ESTADO = 1 WHERE CODVENTA = " & cod_venta & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The description gets an annulment suffix, and the caller's clientes text is used as
            ' given, without a lookup.
            auditoria.InsertarMovimiento( _
                                         "Ventas", _
                                         sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codempresa), _
                                         sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & " ANULACIÓN DE FACTURAS. ", _
                                         numero, _
                                         sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), _
                                         cotizacion1, _
                                         cotizacion2, _
                                         fecha, _
                                         Now.ToShortDateString, _
                                         "ANULACIÓN DE FACTURAS DEL CLIENTE : " & clientes, _
                                         importes, detalles.Rows.Count, 0, 0, 1, codusuario, codempresa, cmd)


            ' Commit makes the caja deletes, stock updates and estado change permanent together.
            tr.Commit()

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)

            Try
                ' If Rollback itself raises a SqlException, the method still returns False.
                tr.Rollback("AnularVentas")
            Catch exec As SqlException
                If Not tr.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' sqlc is closed whether the annulment committed or not.
            ser.Cerrar(Me.sqlc)
        End Try

    End Function

End Class
