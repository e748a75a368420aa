' Saves purchase orders and reads them back for display. The header goes in ORDENCOMPRA and the
' lines go in ORDENCOMPRADETALLE. insertar, Modificar and Eliminar each open the shared
' connection, start a named ReadCommitted transaction and run all their SQL through the one shared
' command. Each then writes an audit movement through that same command and commits, or shows the
' error, rolls back and returns 0 or False. The read methods each fill one reused DataTable field
' and close the connection in Finally. insertar assigns both the internal key and the visible
' order number on the server and returns the key, which DsRecorrerDescripcion and
' DsRecorrerDetalle take to find the order and its lines.
Imports System.Data.SqlClient
Public Class OrdenCompra
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' Connection, command, transaction, SQL text, reader and adapter are fields that every method
    ''' reassigns, so calls on one instance must not overlap. Every method ends by passing sqlc to
    ''' ser.Cerrar in its Finally.
    ''' </summary>
    Dim sqlc As New SqlClient.SqlConnection
    Dim cmd As New SqlClient.SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter


    ''' <summary>
    ''' Each result table belongs to the instance and is handed out by reference, so the next call
    ''' to the same read method clears and refills the object a caller already holds.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtDetalle As New DataTable("DETALLE")

    ''' <summary>
    ''' Returns the new CODORDENCOMPRA, or 0 on any failure. detalles must have Cantidad, Costo,
    ''' Poriva, Codproducto and Codmoneda columns. codSucursalPertenece selects the DETPC counter
    ''' row, while codSucursal is the value stored on the order.
    ''' </summary>
    Public Function insertar(ByVal codSucursalPertenece As Long, ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codProveedor As Long, ByVal estado As Integer, ByVal codTransporte As Long, ByVal codComprobante As Integer, ByVal numOrdenCompra As String, ByVal fechaOrden As String, ByVal plazo As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal detalles As DataTable, ByVal ip As String, ByVal importe As String) As Long
        ser.Abrir(sqlc)
        ' BeginTransaction needs sqlc to be open, so ser.Abrir must run first. The name given here
        ' is the one the Rollback below passes.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            Dim numero As String
            sql = ""
            ' One batch computes the key as the table-wide MAX+1, then picks the order number. The
            ' number starts at DETPC.ULTIMO+1 for this company, branch, IP and voucher type, or at
            ' 1 when no such row exists. The loop then steps past numbers already used with the
            ' same CODCOMPROBANTE. Example: ULTIMO is 41 and numbers 42 and 43 exist, so the order
            ' gets 44 and ULTIMO becomes 44.
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, @CODIGO AS NUMERIC(18) " &
                        "SET @CODIGO = (SELECT ISNULL(MAX(CODORDENCOMPRA), 0) + 1 FROM ORDENCOMPRA) SET  @CONDICION = 10 SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & codEmpresa & " AND D.CODSUCURSAL = " & codSucursalPertenece & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & codComprobante & "), 1)" &
                        " WHILE @CONDICION = 10 " &
                        "	BEGIN " &
                        "		SELECT @EXISTE=ISNULL(MAX(CODORDENCOMPRA),0) FROM ORDENCOMPRA " &
                        "       WHERE NUMORDENCOMPRA = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante &
                        " 		IF @EXISTE = 0 " & _
                        "			BEGIN " & _
                        "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                        "				SET @CONDICION=20 " & _
                        "			END " & _
                        "		ELSE " & _
                        "			BEGIN " & _
                        "				SET @NUMORDEN=@NUMORDEN + 1 " & _
                        "			END " & _
                        "		END " & _
                        "INSERT INTO ORDENCOMPRA" & _
                        "(CODORDENCOMPRA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODPROVEEDOR, CODCOMPROBANTE, NUMORDENCOMPRA, FECHAORDEN, PLAZOENTREGA, CODTRANSPORTE, COTIZACION1, COTIZACION2, ESTADO, FECGRA) " & _
                        "VALUES(@CODIGO, " & codMoneda & ", " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & codProveedor & ", " & codComprobante & ", @NUMEROCOMPROBANTE, @FECHAORDEN, @PLAZO, " & codTransporte & ", @COTIZACION1, @COTIZACION2, " & estado & ", getdate()) " & _
                        "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
                        "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' @IP appears in both the DETPC lookup and the closing UPDATE, so the same counter row
            ' is read and then advanced. Nothing is turned into an empty string for each text
            ' parameter.
            cmd.Parameters.AddWithValue("@IP", If(ip, ""))
            cmd.Parameters.AddWithValue("@FECHAORDEN", If(fechaOrden, ""))
            cmd.Parameters.AddWithValue("@PLAZO", If(plazo, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            dr = cmd.ExecuteReader()
            ' The batch ends with a single-row SELECT, so the key and the number are read here. If
            ' no row came back, the function's value stays at its default of 0.
            If dr.HasRows Then
                Call dr.Read()
                insertar = dr("CODIGO")
                numero = dr("NUMERO")
                Call dr.Close()
            End If

            ' Each grid row becomes one detail line whose LINEANUMERO is its zero-based index,
            ' which is the order DsRecorrerDetalle sorts by. An empty table inserts no lines but
            ' still commits the header.
            For i = 0 To detalles.Rows.Count - 1
                Dim cantidad As String = detalles.Rows(i).Item("Cantidad")
                ' Numbers arrive with a comma as the decimal mark and dots as thousands marks, and
                ' are rewritten for SQL. For example, "1.234,50" loses the dot to become
                ' "1234,50", then the comma becomes a dot, giving "1234.50". A dot is always
                ' removed, so "1.5" becomes "15".
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                Dim costo As String = detalles.Rows(i).Item("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                Dim iva As String = detalles.Rows(i).Item("Poriva")
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENCOMPRADETALLE(CODPRODUCTO, CODORDENCOMPRA, CODMONEDAPRODUCTO, CANTIDAD, COSTO, PORCENTAJEIVA, LINEANUMERO) " & _
                       "VALUES (@CODPRODUCTO, " & insertar & ", @CODMONEDA, @CANTIDAD, @COSTO, @IVA, " & i & ")"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@CODMONEDA", detalles.Rows(i).Item("Codmoneda"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                cmd.Parameters.AddWithValue("@IVA", iva)
                cmd.ExecuteNonQuery()
            Next
            ' The audit call receives cmd, which still carries this transaction, so it runs before
            ' Commit. The flags passed are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            ' numero is the server-assigned order number.
            cmd.Parameters.Clear()
            auditoria.InsertarMovimiento("Orden de Compra", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ", numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fechaOrden, Now.ToShortDateString, "", importe, detalles.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return insertar
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarOrden")
            Catch ex2 As SqlClient.SqlException
                If Not myTrans.Connection Is Nothing Then
                    MsgBox("Error" & vbCrLf & ex2.Message)
                    Return 0
                End If
            End Try
            MsgBox("Error" & vbCrLf & ex.Message)
            Return 0
        Finally
            ' Runs after Commit as well as after Rollback, so the connection is closed on both
            ' paths.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes an order with all its lines and returns True, or False after any error. Apart from
    ''' cod_orden, the arguments only feed the audit record, and detalles is used only for its row
    ''' count.
    ''' </summary>
    Public Function Eliminar(ByVal cod_orden As Long, ByVal codempresa As Long, ByVal codusuario As Long, ByVal codsucursal As Long, ByVal codmoneda As Long, ByVal numero As String, ByVal fechaorden As String, ByVal codcomprobante As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal detalles As DataTable, ByVal importe As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Lines are deleted first so no detail row is left referring to a deleted header. A
            ' cod_orden that matches nothing deletes nothing and still returns True.
            sql = "DELETE FROM ORDENCOMPRADETALLE WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM ORDENCOMPRA WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarMovimiento("Orden de Compra", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codsucursal, codempresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & "  ", numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), cotizacion1, cotizacion2, fechaorden, Now.ToShortDateString, "", importe, detalles.Rows.Count, 0, 0, 1, codusuario, codempresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarOrden")
            Catch ex2 As SqlClient.SqlException
                MsgBox(ex2.ToString)
                ' Every path out of this Catch returns False, whether or not the rollback
                ' succeeded.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


    ''' <summary>
    ''' Rewrites the header, replaces every line and returns True, or False after any error.
    ''' Company, branch, voucher type and order number are not updated; those arguments reach only
    ''' the audit call.
    ''' </summary>
    Public Function Modificar(ByVal cod_orden As Long, ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Long, ByVal codigo_proveedor As Long, ByVal codigo_comprobante As Long, ByVal numero_orden As String, ByVal fecha_orden As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal codTransporte As Long, ByVal estado As Integer, ByVal plazo As String, ByVal detalles As DataTable, ByVal importe As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' FECGRA is reset to the server time on each modification.
            sql = "UPDATE ORDENCOMPRA SET CODMONEDA = " & codigo_moneda & ", CODUSUARIO = " & codigo_usuario & ", " & _
            "CODPROVEEDOR = " & codigo_proveedor & ", FECHAORDEN = @FECHAORDEN, COTIZACION1 = @COTIZACION1, " & _
            "COTIZACION2 = @COTIZACION2, ESTADO = " & estado & ", PLAZOENTREGA = @PLAZO, CODTRANSPORTE = " & codTransporte & ", FECGRA = GETDATE() " & _
            "WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAORDEN", If(fecha_orden, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            cmd.Parameters.AddWithValue("@PLAZO", If(plazo, ""))
            cmd.ExecuteNonQuery()
            ' The header parameters are cleared before the DELETE, which has none, and before the
            ' loop, which sets its own.
            cmd.Parameters.Clear()
            sql = ""
            ' All existing lines are deleted and the grid rows are reinserted with LINEANUMERO
            ' starting at 0, so removed or reordered rows show up on the next read. The same
            ' decimal conversion as in insertar applies.
            sql = "DELETE FROM ORDENCOMPRADETALLE WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            For i = 0 To detalles.Rows.Count - 1
                Dim cantidad As String = detalles.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                Dim costo As String = detalles.Rows(i).Item("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                Dim iva As String = detalles.Rows(i).Item("Poriva")
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENCOMPRADETALLE(CODPRODUCTO, CODORDENCOMPRA, CODMONEDAPRODUCTO, CANTIDAD, COSTO, PORCENTAJEIVA,LINEANUMERO) VALUES (@CODPRODUCTO, " & cod_orden & ", @CODMONEDA, @CANTIDAD, @COSTO, @IVA, " & i & ")"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@CODMONEDA", detalles.Rows(i).Item("Codmoneda"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                cmd.Parameters.AddWithValue("@IVA", iva)
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            ' Same audit call as in insertar, with the flag pattern 0,1,0, run inside the
            ' transaction before Commit.
            auditoria.InsertarMovimiento("Orden de Compra", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & "  ", numero_orden, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), cotizacion1, cotizacion2, fecha_orden, Now.ToShortDateString, "", importe, detalles.Rows.Count, 0, 1, 0, codigo_usuario, codigo_empresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarOrden")
            Catch ex2 As SqlClient.SqlException
                MsgBox(ex2.ToString)
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same DataTable object on every call, emptied first. An error is shown, and the
    ''' table comes back empty.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        da = New SqlClient.SqlDataAdapter
        sql = ""
        ' Only the key column is returned, for every order of the company. There is no ORDER BY,
        ' so rows come in whatever order the server yields.
        sql = "SELECT CODORDENCOMPRA FROM ORDENCOMPRA O WHERE O.CODEMPRESA = " & codigo_empresa & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns at most the one order with this key, joined to its supplier, currency, transport,
    ''' branch and voucher type. These are inner joins, so a missing match in any of those tables
    ''' gives an empty table. Dates come back as dd/mm/yyyy text (style 103), and a null FECHAAUTORI
    ''' stays null.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT O.CODORDENCOMPRA, O.CODPROVEEDOR, O.CODMONEDA, O.CODCOMPROBANTE, O.CODSUCURSAL, CONVERT(VARCHAR(10), O.FECHAORDEN, 103) AS FECHAORDEN, " & _
        "O.COTIZACION1, O.COTIZACION2, O.NUMORDENCOMPRA, O.CODTRANSPORTE, RTRIM(O.PLAZOENTREGA) AS PLAZO, RTRIM(T.NUMTRANSPORTE) AS NUMTRANSPORTE, RTRIM(T.DESTRANSPORTE) AS DESTRANSPORTE, " & _
        "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, (RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS DESPROVEEDOR, " & _
        "RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, O.ESTADO, CONVERT(VARCHAR(10), O.FECHAAUTORI, 103) AS FECHAAUTORIZACION " & _
        "FROM ORDENCOMPRA O, PROVEEDOR P, MONEDA M, TIPOTRANSPORTE T, SUCURSAL S, TIPOCOMPROBANTE TC " & _
        "WHERE O.CODPROVEEDOR = P.CODPROVEEDOR AND O.CODMONEDA = M.CODMONEDA AND O.CODTRANSPORTE = T.CODTRANSPORTE " & _
        "AND O.CODSUCURSAL = S.CODSUCURSAL AND O.CODCOMPROBANTE = TC.CODCOMPROBANTE AND O.CODORDENCOMPRA = " & codigo_de_busqueda & ""

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns the lines of one order joined to PRODUCTOS, sorted by LINEANUMERO so they come back
    ''' in the order insertar or Modificar wrote them. A line whose product has no match is left out
    ''' by the join. CODMONEDA here is the product's own currency, not the CODMONEDAPRODUCTO stored
    ''' on the line.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo_orden As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""

        sql = "SELECT OD.CODORDENCOMPRA, OD.CODPRODUCTO, OD.CANTIDAD, OD.COSTO, " & _
        "OD.PORCENTAJEIVA, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.ULTIMOCOSTO " & _
        "FROM ORDENCOMPRADETALLE OD, PRODUCTOS P WHERE OD.CODPRODUCTO = P.CODPRODUCTO AND OD.CODORDENCOMPRA = " & codigo_orden & " ORDER BY LINEANUMERO"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDetalle

    End Function

    ''' <summary>
    ''' Returns one product's description, currency and costs with its VAT rate from IVA. COSTOPP
    ''' falls back to 0 when null, and a product without a matching CODIVA yields no row. On error
    ''' the message is shown and the cleared table is returned.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA WHERE CODPRODUCTO = " & codigoProducto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto
    End Function

End Class
