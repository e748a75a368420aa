' Records stock transfers of products from one branch to another and keeps the per-branch
' quantities in PRODUCTOSUCURSAL in step with the transfer header (TRANFERENCIA) and its lines
' (TRANSFERENCIASDETALLE). Insertar, Modificar and Eliminar each follow the same steps. They open
' sqlc through ser, start a named transaction, run their SQL on the shared cmd and write an audit
' entry on that same command. They commit only after the audit entry, and they roll back and
' return 0 or False on any exception. The query methods refill DataTable fields that are kept for
' the life of the instance and return them. Because the connection, command, reader and scratch
' strings are instance fields, one instance must run only one method at a time.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Funcion
Imports SentAuditoria
Imports BD

Public Class Transferencias

#Region "Variables"
    ''' <summary>
    ''' Helper used only by the write methods: it supplies descriptions for the audit entry and, in
    ''' Modificar, the existence check for stock rows.
    ''' </summary>
    Private funcion As New Funcion.Funcion
    ''' <summary>
    ''' Receives one audit entry at the end of each write; it is handed cmd, which at that point
    ''' still carries the open transaction.
    ''' </summary>
    Private auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Opens and closes sqlc; every public method calls Abrir first and calls Cerrar in its Finally
    ''' block.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim sqlc As New SqlConnection
    ''' <summary>
    ''' Reused by every method. The write methods clear its parameters once their batches are built,
    ''' so names bound for one statement do not leak into the next.
    ''' </summary>
    Dim cmd As New SqlCommand
    ''' <summary>
    ''' Holds the transaction of the write in progress; Rollback is called with the same name that
    ''' was given to BeginTransaction.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    ''' <summary>
    ''' Scratch text for the current detail line, overwritten on each pass of the loops in Insertar
    ''' and Modificar.
    ''' </summary>
    Dim costo_promedio As String
    Dim cantidad As String
    Dim costo As String
    Dim poriva As String
    Dim ultimocosto As String

#End Region

#Region "Data Table"
    ''' <summary>
    ''' Reused result tables. Rows.Clear keeps the columns created by the first Fill, so later fills
    ''' of the same query reuse that schema.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtDetalle As New DataTable("DETALLE")
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Saves a new transfer and moves its quantities out of the origin branch and into the
    ''' destination branch. Returns the new CODTRANSFERENCIA, or 0 if any step fails. Each row of
    ''' detalles must have the columns Codproducto, Cantidad, CostoUltimo and CostoPromedio, with
    ''' numbers written with comma decimals.
    ''' </summary>
    Public Function Insertar(ByVal SucursalOrigen As Long, _
                             ByVal SucursalDestino As Long, _
                             ByVal TipoComprobante As Long, _
                             ByVal NumeroComprobante As String, _
                             ByVal Fecha As String, _
                             ByVal CodMoneda As Long, _
                             ByVal Cotizacion1 As String, _
                             ByVal Cotizacion2 As String, _
                             ByVal CodEmpresa As Long, _
                             ByVal CodUsuario As Long, _
                             ByVal detalles As DataTable, _
                             ByVal ip As String, _
                             ByVal importe As String, _
                             ByVal Observacion As String) As Long

        Dim num_trans As String
        Dim codigo_maximo As Long


        ' The connection is opened before the Try, so a failure to connect reaches the caller
        ' instead of returning 0.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarTransferencias")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' One batch assigns the code, picks a free number, inserts the header and updates
            ' DETPC. The code is MAX+1, so an empty table gives 1. The number starts at
            ' DETPC.ULTIMO+1 for this company, origin branch, IP and voucher type, or at 1 when
            ' there is no DETPC row. For example, if ULTIMO is 7 and 8 is already used by this
            ' voucher type and branch, the loop tries 9; if 9 is free, @NUMEROCOMPROBANTE becomes
            ' 9. @CONDICION stays 10 while a clash is found and becomes 20 to leave the loop.
            sql = "DECLARE @EXISTE INTEGER, " & _
                "@CONDICION INTEGER, " & _
                "@NUMEROCOMPROBANTE INTEGER, " & _
                "@NUMORDEN INTEGER, " & _
                "@CODIGO AS NUMERIC(18) " & _
                "SET @CODIGO = (SELECT ISNULL(MAX(CODTRANSFERENCIA), 0) + 1 FROM TRANFERENCIA) " & _
                "SET @CONDICION = 10 " & _
                "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & CodEmpresa & " AND D.CODSUCURSAL = " & SucursalOrigen & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & TipoComprobante & "), 1) " & _
                "WHILE @CONDICION = 10 " & _
                "	BEGIN " & _
                "		SELECT @EXISTE=ISNULL(MAX(CODTRANSFERENCIA),0) FROM TRANFERENCIA  " & _
                "      WHERE NUMTRANSFERENCIA = @NUMORDEN AND CODCOMPROBANTE = " & TipoComprobante & " AND CODSUCURSAL = " & SucursalOrigen & " " & _
                "		IF @EXISTE = 0 " & _
                "			BEGIN " & _
                "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                "				SET @CONDICION=20 " & _
                "			END " & _
                "		ELSE " & _
                "			BEGIN " & _
                "				SET @NUMORDEN=@NUMORDEN + 1 " & _
                "			END " & _
                "		END " & _
                "INSERT INTO TRANFERENCIA(CODTRANSFERENCIA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, NUMTRANSFERENCIA, FECHATRANSFERENCIA, SUCURSALDESTINO,COTIZACION1,COTIZACION2, FECGRA,CODCOMPROBANTE,CODMONEDA, OBSERVACION) VALUES (@CODIGO," & CodUsuario & ", " & CodEmpresa & ", " & SucursalOrigen & ", @NUMEROCOMPROBANTE, @FECHATRANS, " & SucursalDestino & ", @COTIZACION1, @COTIZACION2,GETDATE(), " & TipoComprobante & ", " & CodMoneda & ", @OBSERVACION) " & _
                "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE WHERE IP = @IP AND CODEMPRESA = " & CodEmpresa & " AND CODSUCURSAL = " & SucursalOrigen & " AND CODCOMPROBANTE = " & TipoComprobante & " " & _
                "SELECT @CODIGO AS CODTRANSFERENCIAS, @NUMEROCOMPROBANTE AS NUMERO "

            ' If(x, "") turns Nothing into an empty string so AddWithValue always has a value to
            ' send. These header parameters stay on cmd through the line loop, where @FECHATRANS
            ' is used again.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(ip, ""))
            cmd.Parameters.AddWithValue("@FECHATRANS", If(Fecha, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(Observacion, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(Cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(Cotizacion2, ""))

            cmd.CommandText = sql
            ' The batch ends with a single SELECT. The loop keeps the last row read, which gives
            ' the new code and the assigned number.
            dr = cmd.ExecuteReader

            While dr.Read
                codigo_maximo = dr("CODTRANSFERENCIAS")
                num_trans = dr("NUMERO")
            End While
            ' The reader must be closed before the next command runs on the same connection.
            dr.Close()

            ' Runs one batch per line. Each batch inserts the detail row with LINEANUMERO = i
            ' (starting at 0), subtracts the quantity at the origin branch and adds it at the
            ' destination branch. A missing stock row is created with the quantity as negative at
            ' the origin, positive at the destination, STOCKINICIAL 0 and ULTIMOINVENTARIO set to
            ' the transfer date.
            For i As Int32 = 0 To detalles.Rows.Count - 1

                ' Rewrites the number from comma decimals to dot decimals: "1.250,5" becomes
                ' "1250,5" and then "1250.5". The thousands dots must be removed before the comma
                ' is turned into a dot, or every separator would be lost.
                cantidad = detalles.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = detalles.Rows(i).Item("CostoUltimo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costo_promedio = detalles.Rows(i).Item("CostoPromedio")
                costo_promedio = costo_promedio.Replace(".", "")
                costo_promedio = costo_promedio.Replace(",", ".")

                ' A second copy of the same quantity, bound as @CANTIDADSTOCK for the stock
                ' statements; @CANTIDADDET goes into the detail row.
                Dim cantidades As String = detalles.Rows(i).Item("Cantidad")
                cantidades = cantidades.Replace(".", "")
                cantidades = cantidades.Replace(",", ".")

                sql = "DECLARE @CODPRODUCTO NUMERIC(18) " & _
                "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                "DECLARE @FECHA VARCHAR(10) " & _
                "DECLARE @CANTIDAD NUMERIC(18,5) " & _
                "INSERT INTO TRANSFERENCIASDETALLE(CODTRANSFERENCIA,CODPRODUCTO,CANTIDADTRANFERENCIA,COSTOPROMEDIO,COSTOULTIMO, LINEANUMERO) " & _
                "VALUES (" & codigo_maximo & ", @CODPRODUCTODET, @CANTIDADDET, @COSTOPROMEDIODET, @COSTODET, " & i & ") " & _
                "SET @CODPRODUCTO = @CODPRODUCTODET " & _
                "SET @CODSUCURSAL = " & SucursalOrigen & " " & _
                "SET @FECHA = @FECHATRANS " & _
                "SET @CANTIDAD  = @CANTIDADSTOCK " & _
                "IF EXISTS(SELECT CODPRODUCTO " & _
                "         FROM PRODUCTOSUCURSAL " & _
                "         WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & _
                "BEGIN " & _
                "	        UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                "	        WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                "END " & _
                "ELSE " & _
                "BEGIN " & _
                "	        INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, " & _
                "           ULTIMOINVENTARIO,UBICACION,FECGRA,COSTOPPALCIERRE,CANTIDADLIMITE) " & _
                "	        VALUES(@CODPRODUCTO,@CODSUCURSAL,- @CANTIDAD,0,@FECHA,NULL,GETDATE(),0,NULL)  " & _
                "END " & _
                "SET @CODPRODUCTO = @CODPRODUCTODET " & _
                "SET @CODSUCURSAL = " & SucursalDestino & " " & _
                "SET @FECHA = @FECHATRANS " & _
                "SET @CANTIDAD  = @CANTIDADSTOCK " & _
                "IF EXISTS(SELECT CODPRODUCTO " & _
                "FROM PRODUCTOSUCURSAL " & _
                "WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & _
                "BEGIN " & _
                "	        UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                "	        WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                "END " & _
                "ELSE " & _
                "BEGIN " & _
                "	        INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, " & _
                "           ULTIMOINVENTARIO,UBICACION,FECGRA,COSTOPPALCIERRE,CANTIDADLIMITE) " & _
                "	        VALUES(@CODPRODUCTO,@CODSUCURSAL,@CANTIDAD,0,@FECHA,NULL,GETDATE(),0,NULL)  " & _
                "END "

                ' FijarParametro replaces any parameter of the same name left from the previous
                ' line, so the same names can be bound on every pass.
                FijarParametro("@CODPRODUCTODET", detalles.Rows(i).Item("Codproducto"))
                FijarParametro("@CANTIDADDET", cantidad)
                FijarParametro("@COSTOPROMEDIODET", costo_promedio)
                FijarParametro("@COSTODET", costo)
                FijarParametro("@CANTIDADSTOCK", cantidades)

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' Drops all parameters before the audit call so the audit command starts with none of
            ' them.
            cmd.Parameters.Clear()

            ' Passes num_trans, the number assigned by the batch, not a number from the caller.
            ' The three flags after the line count are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in
            ' Eliminar, which tells the three operations apart in the audit entry.
            auditoria.InsertarMovimiento("Transferencia", _
                                          funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", SucursalOrigen, CodEmpresa), _
                                          funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", TipoComprobante, CodEmpresa) & "  ", _
                                          num_trans, _
                                          funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CodMoneda, CodEmpresa), _
                                          Cotizacion1, _
                                          Cotizacion2, _
                                          Fecha, _
                                          Now.ToShortDateString, _
                                          "SUCURSAL DESTINO " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", SucursalDestino, CodEmpresa), importe, detalles.Rows.Count, 1, 0, 0, CodUsuario, CodEmpresa, cmd)

            ' The commit comes after the audit entry, so a failure while auditing also undoes the
            ' header, lines and stock changes.
            myTrans.Commit()
            Return codigo_maximo
        Catch ex As Exception
            ' Codes from the batch start at 1, so the 0 returned below can stand for failure.
            ' Whether or not the rollback itself throws, the result is 0.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarTransferencias")
            Catch exm As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Runs on every path, including the Return statements inside Try and Catch.
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Undoes a transfer. For each line it adds the quantity back at the origin branch and removes
    ''' it from the destination branch, then deletes the lines and the header. The quantities come
    ''' from the caller's detalles, not from the stored lines. The result is True on commit and
    ''' False on any failure, with no message shown.
    ''' </summary>
    Public Function Eliminar(ByVal codtransferencias As Long, _
                             ByVal detalles As DataTable, _
                             ByVal sucursalorigen As Long, _
                             ByVal sucursaldestino As Long, _
                             ByVal codusuario As Long, _
                             ByVal codempresa As Long, _
                             ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, _
                             ByVal tipocomprobante As Long, _
                             ByVal codmoneda As Long, _
                             ByVal fecha As String, _
                             ByVal numero As String, _
                             ByVal importe As String) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTransferencias")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            Dim cantidad As String
            ' Lookups by "cantidad" and "CodProducto" rely on the DataTable falling back to a
            ' case-insensitive column match when there is no exact one.
            For i As Int32 = 0 To detalles.Rows.Count - 1
                cantidad = detalles.Rows(i).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                ' Only UPDATE statements are used, so a branch with no stock row for the product
                ' is left unchanged.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                    "WHERE CODSUCURSAL = " & sucursalorigen & " AND CODPRODUCTO = @CODPRODUCTO"
                ' Both statements of the pass share these two parameters, so they are bound once,
                ' before the first statement runs.
                FijarParametro("@CANTIDAD", cantidad)
                FijarParametro("@CODPRODUCTO", detalles.Rows(i).Item("CodProducto"))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                    "WHERE CODSUCURSAL = " & sucursaldestino & " AND CODPRODUCTO = @CODPRODUCTO"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            sql = ""
            ' The lines are deleted before the header that they refer to by CODTRANSFERENCIA.
            sql = "DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & codtransferencias & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM TRANFERENCIA WHERE CODTRANSFERENCIA = " & codtransferencias & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Same audit call as in Insertar, with numero and importe taken from the caller.
            auditoria.InsertarMovimiento("Transferencia", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", sucursalorigen, codempresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", tipocomprobante, codempresa) & "  ", _
                                         numero, _
                                         funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), _
                                         cotizacion1, _
                                         cotizacion2, _
                                         fecha, _
                                         Now.ToShortDateString, _
                                         "SUCURSAL DESTINO " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", sucursaldestino, codempresa), importe, detalles.Rows.Count, 0, 0, 1, codusuario, codempresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception
            ' Whether the rollback succeeds or throws a SqlException, the method returns False.
            Try
                myTrans.Rollback("EliminarTransferencias")
            Catch exm As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Replaces a transfer in one batch. The batch first reverses the stock effect of the stored
    ''' lines, using the branches stored in the header, and deletes those lines. It then rewrites
    ''' the header, inserts the new lines and applies their stock movement. A failure anywhere rolls
    ''' everything back, shows the message and returns False.
    ''' </summary>
    Public Function Modificar(ByVal cod_transferencia As Long, _
                              ByVal codigo_moneda As Long, _
                              ByVal codigo_usuario As Long, _
                              ByVal codigo_empresa As Long, _
                              ByVal sucursalorigen As Int32, _
                              ByVal sucursaldestino As Int32, _
                              ByVal codigo_comprobante As Int32, _
                              ByVal numero_transferencia As String, _
                              ByVal fecha_transferencia As String, _
                              ByVal cotizacion1 As String, _
                              ByVal cotizacion2 As String, _
                              ByVal totalcosto As String, _
                              ByVal detalles As DataTable, _
                              ByVal Observacion As String) As Boolean

        Dim cantidada As String
        Dim detanterior As New DataTable("detanterior")

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarTransferencias")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The adapter runs on cmd, which already carries the transaction, so the old lines are
            ' read inside it. The branch pair comes from the stored header, so if the branches
            ' change, the old quantities are reversed at the old branches.
            sql = "SELECT AD.CODTRANSFERENCIA AS CODTRANSFERENCIA, AD.CODPRODUCTO AS CODPRODUCTO, AD.CANTIDADTRANFERENCIA AS CANTIDAD, A.CODSUCURSAL AS SUCURSALORIGEN, A.SUCURSALDESTINO AS SUCURSALDESTINO FROM TRANSFERENCIASDETALLE AD, TRANFERENCIA A WHERE AD.CODTRANSFERENCIA = " & cod_transferencia & " AND AD.CODTRANSFERENCIA = A.CODTRANSFERENCIA"
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(detanterior)

            ' Clears before the loop, which binds a numbered parameter for each line.
            cmd.Parameters.Clear()
            sql = ""
            For i As Int32 = 0 To detanterior.Rows.Count - 1
                ' The stored quantity is turned into text and gets the same separator rewrite:
                ' "12,5" becomes "12.5". The result is written straight into the statement text
                ' instead of being bound.
                cantidada = detanterior.Rows(i).Item("CANTIDAD")
                cantidada = cantidada.Replace(".", "")
                cantidada = cantidada.Replace(",", ".")

                sql = sql + " " & _
                "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidada & " " & _
                "WHERE CODSUCURSAL = " & detanterior.Rows(i).Item("SUCURSALORIGEN") & " AND CODPRODUCTO = " & detanterior.Rows(i).Item("CODPRODUCTO") & " " & vbCrLf

                sql = sql + " " & _
                "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidada & " " & _
                "WHERE CODSUCURSAL = " & detanterior.Rows(i).Item("SUCURSALDESTINO") & " AND CODPRODUCTO = " & detanterior.Rows(i).Item("CODPRODUCTO") & " " & vbCrLf
            Next

            ' The old lines are deleted and the header is rewritten, with FECGRA reset to the
            ' server time. These statements are appended after the reversals, so they run after
            ' them in the batch.
            sql = sql + " DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & cod_transferencia & " " & vbCrLf
            sql = sql & " UPDATE TRANFERENCIA SET " & _
                        "CODMONEDA = " & codigo_moneda & ", " & _
                        "CODUSUARIO = " & codigo_usuario & ", " & _
                        "CODSUCURSAL = " & sucursalorigen & ", " & _
                        "SUCURSALDESTINO = " & sucursaldestino & ", " & _
                        "CODCOMPROBANTE = " & codigo_comprobante & ", " & _
                        "NUMTRANSFERENCIA = @NUMTRANS, " & _
                        "FECHATRANSFERENCIA = @FECHATRANS, " & _
                        "COTIZACION1 = @COTIZACION1, " & _
                        "COTIZACION2 = @COTIZACION2, " & _
                        "OBSERVACION = @OBSERVACION, " & _
                        "FECGRA = GETDATE() WHERE CODTRANSFERENCIA = " & cod_transferencia & " " & vbCrLf

            ' Every new line shares one batch, so its parameters carry the line index:
            ' @CODPRODUCTO0, @CODPRODUCTO1 and so on. LINEANUMERO is also set to that index.
            For i As Int32 = 0 To detalles.Rows.Count - 1

                cantidad = detalles.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = detalles.Rows(i).Item("CostoUltimo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costo_promedio = detalles.Rows(i).Item("CostoPromedio")
                costo_promedio = costo_promedio.Replace(".", "")
                costo_promedio = costo_promedio.Replace(",", ".")

                sql = sql & _
                " INSERT INTO TRANSFERENCIASDETALLE(CODTRANSFERENCIA,CODPRODUCTO,CANTIDADTRANFERENCIA,COSTOPROMEDIO,COSTOULTIMO,LINEANUMERO) " & _
                "VALUES (" & cod_transferencia & ",@CODPRODUCTO" & i & ", @CANTIDAD" & i & ", @COSTOPROMEDIO" & i & ", @COSTO" & i & "," & i & ")" & " " & vbCrLf
                cmd.Parameters.AddWithValue("@CODPRODUCTO" & i, detalles.Rows(i).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD" & i, cantidad)
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO" & i, costo_promedio)
                cmd.Parameters.AddWithValue("@COSTO" & i, costo)

                Dim ban As Int32 = 0
                ' ban = 0 means no stock row was found. The batch then checks again before
                ' inserting, since an earlier line may already have created the row.
                ban = funcion.Validar_Tabla("CODPRODUCTO", "PRODUCTOSUCURSAL", "CODSUCURSAL", sucursalorigen & "'" & " AND CODPRODUCTO = " & CLng(detalles.Rows(i).Item("CodProducto")) & " ---", codigo_empresa)
                ' The quantity is rewritten again, separately from the one bound for the detail
                ' row, to feed the stock parameters.
                cantidada = detalles.Rows(i).Item("Cantidad")
                cantidada = cantidada.Replace(".", "")
                cantidada = cantidada.Replace(",", ".")
                cmd.Parameters.AddWithValue("@CANTIDADSTOCK" & i, cantidada)
                ' Same text with a leading minus, for example "12.5" becomes "-12.5". It is used
                ' as the starting quantity when an origin stock row has to be created.
                cmd.Parameters.AddWithValue("@CANTIDADNEG" & i, "-" & cantidada)

                If ban = 0 Then
                    sql = sql & _
                        " IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & sucursalorigen & " AND CODPRODUCTO = @CODPRODUCTO" & i & ") " & _
                        "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADSTOCK" & i & " " & _
                        "WHERE CODSUCURSAL = " & sucursalorigen & " AND CODPRODUCTO = @CODPRODUCTO" & i & " ELSE" & _
                        " INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                        "VALUES (@CODPRODUCTO" & i & ", " & sucursalorigen & ",@CANTIDADNEG" & i & ", 0,  @FECHATRANS,GETDATE())" & " " & vbCrLf
                Else : sql = sql & _
                        " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADSTOCK" & i & " " & _
                        "WHERE CODSUCURSAL = " & sucursalorigen & " AND CODPRODUCTO = @CODPRODUCTO" & i & " " & vbCrLf
                End If

                ' Repeats the check for the destination branch. A destination row created here
                ' starts at the positive quantity.
                ban = 0
                ban = funcion.Validar_Tabla("CODPRODUCTO", "PRODUCTOSUCURSAL", "CODSUCURSAL", sucursaldestino & "'" & " AND CODPRODUCTO = " & CLng(detalles.Rows(i).Item("CodProducto")) & " ---", codigo_empresa)

                If ban = 0 Then
                    sql = sql & _
                        " IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & sucursaldestino & " AND CODPRODUCTO = @CODPRODUCTO" & i & ") " & _
                        "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDADSTOCK" & i & " " & _
                        "WHERE CODSUCURSAL = " & sucursaldestino & " AND CODPRODUCTO = @CODPRODUCTO" & i & " ELSE" & _
                        " INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                        "VALUES (@CODPRODUCTO" & i & ", " & sucursaldestino & ",@CANTIDADSTOCK" & i & " , 0, @FECHATRANS, GETDATE())" & " " & vbCrLf
                Else
                    sql = sql & _
                        " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDADSTOCK" & i & " " & _
                        "WHERE CODSUCURSAL = " & sucursaldestino & " AND CODPRODUCTO = @CODPRODUCTO" & i & " " & vbCrLf
                End If
            Next

            ' Bound once after the loop; every statement in the batch shares these names.
            ' @FECHATRANS also sets ULTIMOINVENTARIO on stock rows that the batch creates.
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            cmd.Parameters.AddWithValue("@NUMTRANS", If(numero_transferencia, ""))
            cmd.Parameters.AddWithValue("@FECHATRANS", If(fecha_transferencia, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(Observacion, ""))

            ' The whole batch runs as a single command. An error it raises reaches the Catch,
            ' whose rollback undoes everything done in the transaction, including the reversal of
            ' the old stock.
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            ' The amount audited is totalcosto, and the number is the one supplied by the caller.
            auditoria.InsertarMovimiento("Transferencia", _
                                        funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", sucursalorigen, codigo_empresa), _
                                        funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & "  ", _
                                        numero_transferencia, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), cotizacion1, cotizacion2, fecha_transferencia, Now.ToShortDateString, _
                                        "SUCURSAL DESTINO " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", sucursaldestino, codigo_empresa), totalcosto, detalles.Rows.Count, 0, 1, 0, codigo_usuario, codigo_empresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Rolls back first, then shows the message, so the connection is not kept waiting
            ' while the dialog is open.
            Try
                myTrans.Rollback("ModificarTransferencias")

            Catch exm As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox("Error" & vbCrLf & ex.Message)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Returns the codes of all transfers of a company, in no set order. An error is swallowed, and
    ''' the table keeps whatever Fill loaded before the error, starting from empty.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT CODTRANSFERENCIA FROM TRANFERENCIA WHERE CODEMPRESA = " & codigo_empresa & "  "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns the header of one transfer with the names of its currency, both branches, voucher
    ''' type and user. The joins are inner joins, so if any related row is missing the table comes
    ''' back empty. The date is formatted with style 103 as dd/mm/yyyy, and a null ASR becomes 0.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT " & _
              "T.CODTRANSFERENCIA, " & _
              "T.CODMONEDA, " & _
              "T.CODCOMPROBANTE, " & _
              "T.CODSUCURSAL, " & _
              "T.SUCURSALDESTINO, " & _
              "CONVERT(VARCHAR(10), T.FECHATRANSFERENCIA, 103) AS FECHATRANSFERENCIA, " & _
              "T.COTIZACION1, " & _
              "T.COTIZACION2, " & _
              "T.NUMTRANSFERENCIA, " & _
              "RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
              "RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
              "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              "RTRIM(SU.NUMSUCURSAL) AS NUMSUCURSALDES, " & _
              "RTRIM(SU.DESSUCURSAL) AS DESSUCURSALDES, " & _
              "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
              "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              "ISNULL(T.ASR,0) AS ASR, " & _
              "RTRIM(U.DESUSUARIO) AS USUARIO, " & _
              "ISNULL(RTRIM(T.OBSERVACION),'') AS OBSERVACION " & _
              "FROM TRANFERENCIA T " & _
              "INNER JOIN MONEDA M ON T.CODMONEDA = M.CODMONEDA " & _
              "INNER JOIN SUCURSAL S ON T.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN SUCURSAL SU ON T.SUCURSALDESTINO = SU.CODSUCURSAL " & _
              "INNER JOIN TIPOCOMPROBANTE TC ON T.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              "INNER JOIN USUARIO U ON T.CODUSUARIO = U.CODUSUARIO " & _
              "WHERE T.CODTRANSFERENCIA = " & codigo & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion

    End Function

    ''' <summary>
    ''' Returns the lines of one transfer with product data, in entry order by LINEANUMERO. TOTAL is
    ''' COSTOULTIMO times the quantity, so 3 units at 10.5 give 31.5. A line whose product is
    ''' missing from PRODUCTOS is dropped by the inner join.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""
        sql = "SELECT TD.CODTRANSFERENCIA AS CODTRANSFERENCIA, TD.CODPRODUCTO AS CODPRODUCTO, TD.CANTIDADTRANFERENCIA AS CANTIDAD, " & _
        "ISNULL(TD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, TD.COSTOULTIMO AS COSTOULTIMO," & _
        "RTRIM(P.CODIGOBARRA) AS CODIGO, TD.COSTOULTIMO * TD.CANTIDADTRANFERENCIA AS TOTAL, " & _
        "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESCRIPCION, P.CODMONEDA AS CODMONEDA, P.CODIVA AS CODIVA " & _
        "FROM TRANSFERENCIASDETALLE TD " & _
        "INNER JOIN PRODUCTOS P ON TD.CODPRODUCTO = P.CODPRODUCTO " & _
        "WHERE TD.CODTRANSFERENCIA = " & codigo & " ORDER BY TD.LINEANUMERO "

        Try
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle

    End Function

    ''' <summary>
    ''' Returns the description, currency and costs of one product. A null COSTOPP becomes 0, and an
    ''' unknown code gives an empty table.
    ''' </summary>
    Function ProductoDatos(ByVal codigoProducto As Long) As DataTable


        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()

        sql = ""

        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, " & _
              "CODMONEDA, " & _
              "COSTOANTERIOR, " & _
              "ULTIMOCOSTO, " & _
              "ISNULL(COSTOPP, 0) AS COSTOPP " & _
              "FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto

    End Function

    ''' <summary>
    ''' Returns the stock of a product at a branch. The result is 0 when there is no row and also on
    ''' any error; a null CANTIDAD fails the conversion to Decimal inside the Try and so also gives
    ''' 0. The Finally still closes the reader and the connection after the Return inside the Try.
    ''' </summary>
    Function ProductoSucursal(ByVal codigoProducto As Long, ByVal codigoSucursal As Long) As Decimal

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODPRODUCTO = " & codigoProducto & " AND PS.CODSUCURSAL = " & codigoSucursal & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                Return dr("CANTIDAD")
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        Finally
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Replaces or adds a parameter on the shared cmd, so a loop can bind the same name on every
    ''' pass without adding a duplicate.
    ''' </summary>
    Private Sub FijarParametro(ByVal nombre As String, ByVal valor As Object)
        If cmd.Parameters.Contains(nombre) Then
            cmd.Parameters.RemoveAt(nombre)
        End If
        cmd.Parameters.AddWithValue(nombre, valor)
    End Sub


#End Region

End Class
