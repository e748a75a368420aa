' Deletes a purchase and every record hanging off it inside one SQL Server transaction, then takes
' its flagged quantities back out of branch stock and records an audit movement. Eliminar reads
' the cheque debit codes linked to the purchase and settles each debit against its payment-order
' cheque. It then clears the purchase's child tables and header, runs all stock updates as one
' batched command and commits. Any exception rolls everything back. Every statement runs through
' the class-level connection, command and transaction fields, so the reused cmd carries the
' transaction from start to end.
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlClientPermission
Imports System.Data.SqlClient.SqlError
Imports System.Data.SqlClient.SqlException


Partial Public Class Compras
#Region "Atributos"
    Dim funcion As Funcion.Funcion
    Dim auditoria As SentAuditoria.Auditoria
    Dim ser As BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Reused text buffer: it holds each statement in turn, is reset after the deletes, and then
    ''' accumulates the batched stock updates.
    ''' </summary>
    Dim sql As String
    Dim dr As SqlDataReader
    ''' <summary>
    ''' Detail values rewritten as invariant decimal text before parsing.
    ''' </summary>
    Dim cantidad As String
    Dim costopp As String
    Dim costoppmaestro As String, costopp1 As String, mayorista As String, detalle As String
#End Region

    ''' <summary>
    ''' Builds the helper objects, one reusable command and a set of empty named DataTables.
    ''' </summary>
    Public Sub New()
        funcion = New Funcion.Funcion
        auditoria = New SentAuditoria.Auditoria
        ser = New BD.ABD
        cmd = New SqlCommand()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        dtProducto = New DataTable("PRODUCTO")
        dtDetalle = New DataTable("DETALLE")
        dtCuotas = New DataTable("CUOTAS")
        dtOrdenCompra = New DataTable("ORDENCOMPRA")
        dtGastoCompra = New DataTable("GASTOCOMPRA")
        dtPorcentajePrecio = New DataTable("PORCENTAJEPRECIO")
        dtFormaPago = New DataTable("FORMAPAGO")
        dtCheque = New DataTable("CHEQUE")
        dtTarjeta = New DataTable("TARJETA")
        dtNotaCredito = New DataTable("NOTACREDITO")
        dtAcumulado = New DataTable("ACUMULADO")
        dtRetencion = New DataTable("RETENCION")
    End Sub

#Region "Metodos"

#Region "Eliminar"
    ''' <summary>
    ''' Returns True only after a successful commit; after any exception it shows the error in a
    ''' message box, rolls back and returns False. The detdetalle table must supply ActualizarStock,
    ''' cantidad, CostoPPMaestro and CodProducto columns.
    ''' </summary>
    Public Function Eliminar(ByVal cod_compra As Int64, ByVal detdetalle As DataTable, ByVal codsucursal As Int64, ByVal codempresa As Int64, ByVal codigo_comprobante As Int64, ByVal codigo_usuario As Int64, ByVal codigo_moneda As Int64, ByVal totalcompra As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fecha_compra As String, ByVal numero As String) As Boolean
        ' Holds at most 10000 debit codes (indices 0 to 9999); a larger result throws inside the
        ' Try, and the whole deletion is rolled back.
        Dim coddebito(9999) As Int64
        Dim update As New DataTable("RETENCIONES")

        Dim i, j As Int64
        j = 0
        i = 0

        ser.Abrir(sqlc)
        ' The transaction is named so that the Rollback in the Catch can target "EliminarCompras".
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCompras")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""

            ' The codes are buffered before the delete below because that delete removes the rows
            ' they are read from.
            sql = "SELECT CODDEBITO AS CODDEBITO FROM COMPRASCHEQUESEMITIDOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()

            While dr.Read
                coddebito(j) = dr("CODDEBITO")
                j = j + 1
            End While

            dr.Close()

            sql = ""
            sql = "DELETE FROM COMPRASCHEQUESEMITIDOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' j is the number of codes read, and i walks them from 0 to j-1.
            If j >= 1 Then
                While i <> j
                    sql = ""
                    ' For each debit, subtracts the payment-order cheque amount from the debit
                    ' amount. For example, 1000 minus 400 leaves a debit of 600 and deletes only
                    ' the cheque row. A result of zero or less, or NULL when a row is missing,
                    ' takes the ELSE branch and deletes both rows. The ORDENPAGO subquery must
                    ' return at most one NROORDEN.
                    sql = " DECLARE @DIFERENCIA NUMERIC(18,5) " & _
                          " IF ((SELECT IMPORTE FROM DEBITOS WHERE CODDEBITO = " & coddebito(i) & ") - " & _
                          "(SELECT IMPORTE FROM ORDENPAGOCHEQUE WHERE CODDEBITO = " & coddebito(i) & " " & _
                          "AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ")))  > 0 " & _
                          " BEGIN " & _
                          " SET @DIFERENCIA = (SELECT IMPORTE FROM DEBITOS WHERE CODDEBITO = " & coddebito(i) & ") - " & _
                          "(SELECT IMPORTE FROM ORDENPAGOCHEQUE WHERE CODDEBITO = " & coddebito(i) & " " & _
                          "AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ")) " & _
                          " UPDATE DEBITOS SET IMPORTE = @DIFERENCIA WHERE CODDEBITO = " & coddebito(i) & " " & _
                          " DELETE FROM ORDENPAGOCHEQUE WHERE CODDEBITO =  " & coddebito(i) & " AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ") " & _
                          " END " & _
                          " ELSE " & _
                          " BEGIN " & _
                          " DELETE FROM ORDENPAGOCHEQUE WHERE CODDEBITO =  " & coddebito(i) & " AND NROORDEN = (SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ") " & _
                          " DELETE FROM DEBITOS WHERE CODDEBITO = " & coddebito(i) & " " & _
                          " END "

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    i = i + 1
                End While
            End If

            sql = ""
            sql = "DELETE FROM COMPRASNOTACREDITO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASTARJETAS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASFORMAPAGO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' ORDENPAGO is deleted only after the debit loop, because each debit batch finds its
            ' NROORDEN through ORDENPAGO by CODCOMPRA.
            sql = "DELETE FROM ORDENPAGO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASORDENCOMPRA WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASGASTOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASPORCENPRECIO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            sql = ""
            ' The COMPRAS header row goes last, after every table keyed by its CODCOMPRA.
            sql = "DELETE FROM COMPRAS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The buffer is emptied here, so from now on it holds only stock updates.
            sql = ""

            ' A separate command collects the per-row parameters and is bound to the same
            ' connection and transaction.
            Dim cmdStock As New SqlCommand()
            cmdStock.Connection = sqlc
            cmdStock.Transaction = myTrans

            For i = 0 To detdetalle.Rows.Count - 1
                ' Only rows flagged "1" change stock.
                If detdetalle.Rows(i)("ActualizarStock") = "1" Then
                    cantidad = detdetalle.Rows(i)("cantidad")
                    ' The value is converted to invariant text: "1.234,5" loses its dots to become
                    ' "1234,5", then the comma turns into a point to give "1234.5", which parses
                    ' as 1234.5.
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costopp = detdetalle.Rows(i)("CostoPPMaestro")
                    costopp = costopp.Replace(".", "")
                    costopp = costopp.Replace(",", ".")

                    '' ACTUALIZO EL STOCK '' 
                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD" & i & " " & _
                           "WHERE CODPRODUCTO = @CODPRODUCTO" & i & " " & _
                           "AND CODSUCURSAL = " & codsucursal & " "
                    ' Parameter names carry the row index (@CANTIDAD0, @CODPRODUCTO0, ...), so
                    ' every row's update can share one command text; each update subtracts the
                    ' quantity from that product's stock at codsucursal.
                    cmdStock.Parameters.AddWithValue("@CANTIDAD" & i, Decimal.Parse(cantidad, Globalization.CultureInfo.InvariantCulture))
                    cmdStock.Parameters.AddWithValue("@CODPRODUCTO" & i, detdetalle.Rows(i)("CodProducto"))
                End If
            Next

            ' With no flagged rows the buffer is still empty, and no stock command runs.
            If sql <> "" Then

                cmdStock.CommandText = sql
                cmdStock.ExecuteNonQuery()

            End If

            ' The audit call receives cmd, which is bound to the open transaction, and the commit
            ' comes only after it returns.
            auditoria.InsertarMovimiento("Compras", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codsucursal, codempresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codempresa) & " ", numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codempresa), cotizacion1, cotizacion2, fecha_compra, Now.ToShortDateString, "", totalcompra, detdetalle.Rows.Count, 0, 0, 1, codigo_usuario, codempresa, cmd)


            myTrans.Commit()

            Eliminar = True
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' A SqlException thrown by the rollback itself is swallowed; either way the result is
            ' False.
            Try
                myTrans.Rollback("EliminarCompras")
            Catch exx As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Eliminar = False
                End If
            End Try
            Eliminar = False

        Finally
            ' The connection is released through ser.Cerrar on both success and failure.
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

#End Region
End Class
