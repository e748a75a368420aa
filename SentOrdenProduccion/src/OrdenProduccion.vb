' Records, reads and deletes production orders in SQL Server: a header, its product lines and its
' raw-material lines. For raw materials flagged ACTUALIZARSTOCK, stock in PRODUCTOSUCURSAL is
' deducted on insert and added back on delete. Insertar and Eliminar each open the connection
' through ser and run every statement and the audit call through the shared cmd inside one named
' transaction. Each closes the connection in Finally. The DsRecorrer methods reload a saved order,
' while DsMateriaPrima and DsMateriaPrimaSucursal supply formula components and branch stock for
' building one. All methods share the connection, command, transaction, reader and counter fields,
' so calls on one instance must not overlap.
Imports System.Data.SqlClient

Public Class OrdenProduccion

    Dim funcion As New Funcion.Funcion

    Dim auditoria As New SentAuditoria.Auditoria

    Dim ser As New BD.ABD
    Dim sqlc As New SqlConnection
    ''' <summary>
    ''' One command reused by every method; each method replaces CommandText and clears the
    ''' parameters before binding, so names from the previous statement do not collide.
    ''' </summary>
    Dim cmd As SqlCommand = New SqlCommand
    ''' <summary>
    ''' Set anew by Insertar and Eliminar; the audit call receives cmd while it is still bound to
    ''' this transaction.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Scratch strings reused for each row's quantity and cost while they are converted to
    ''' invariant number text.
    ''' </summary>
    Dim cantidad, costopromedio, costo As String

    ' ESTADO
    Dim dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' Each loader clears and refills its table and returns the same instance, so a table a caller
    ''' holds changes on the next call; dtMateriaPrima is refilled by both DsRecorrerMateriaPrima
    ''' and DsMateriaPrima.
    ''' </summary>
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtMateriaPrima As New DataTable("MATERIAPRIMA")
    Dim dtMateriaPrimaSucursal As New DataTable("MATERIAPRIMASUCURSAL")

    ' VARIABLES
    Dim i As Integer
    Dim ii As Integer

    ''' <summary>
    ''' Returns the new CODORDENPRODUCCION, or 0 when a step fails and the transaction is rolled
    ''' back. Table quantities and costs arrive as text with dot thousands and comma decimals.
    ''' cotizacion1 and cotizacion2 are parsed unchanged, so they need a dot decimal separator.
    ''' Inside this method dtMateriaPrima names the parameter, not the field.
    ''' </summary>
    Public Function Insertar(ByVal codSucursal As Long, ByVal codSucursalPertenece As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Long

        Dim numero As String = Nothing

        ser.Abrir(sqlc)

        ' The name lets the catch block roll back by the same name; every later statement must
        ' carry the transaction through cmd.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The new key is MAX+1 read under UPDLOCK, HOLDLOCK, which holds the range until
            ' commit, so a concurrent insert waits rather than reading the same maximum. The
            ' number starts at DETPC.ULTIMO+1 for this company, owning branch, IP and voucher
            ' type, or at 1 with no such row. The loop then skips numbers already used for the
            ' voucher type: with ULTIMO 7 and orders 8 and 9 present it settles on 10. ULTIMO is
            ' then updated and both values are selected.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
            "       @CONDICION INTEGER, " & vbCrLf & _
            "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
            "       @NUMORDEN INTEGER, " & vbCrLf & _
            "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
            "       SET @CODIGO = (SELECT ISNULL(MAX(CODORDENPRODUCCION), 0) + 1 FROM ORDENPRODUCCION WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
            "       SET @CONDICION = 10 " & vbCrLf & _
            "       SET @NUMORDEN = ISNULL((SELECT D.ULTIMO+1 AS ULTIMO FROM DETPC D " & vbCrLf & _
            "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
            "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
            "       AND D.IP = @IP " & vbCrLf & _
            "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
            "       WHILE @CONDICION = 10 " & vbCrLf & _
            "	    BEGIN " & vbCrLf & _
            "		    SELECT @EXISTE=ISNULL(MAX(CODORDENPRODUCCION),0) FROM ORDENPRODUCCION " & vbCrLf & _
            "           WHERE NUMEROOP = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
            "		    IF @EXISTE = 0 " & vbCrLf & _
            "			BEGIN " & vbCrLf & _
            "			    SET @NUMEROCOMPROBANTE = @NUMORDEN " & vbCrLf & _
            "				SET @CONDICION=20 " & vbCrLf & _
            "			END " & vbCrLf & _
            "		    ELSE " & vbCrLf & _
            "			BEGIN " & vbCrLf & _
            "				SET @NUMORDEN=@NUMORDEN + 1 " & vbCrLf & _
            "			END " & vbCrLf & _
            "		END " & vbCrLf & _
            "   INSERT INTO ORDENPRODUCCION(CODORDENPRODUCCION, CODSUCURSAL, CODCOMPROBANTE, " & vbCrLf & _
            "   NUMEROOP, FECHAOP, CODPROVEEDOR, OBSERVACION, CODMONEDA, COTIZACION1, COTIZACION2, " & vbCrLf & _
            "   FECGRA, CODUSUARIO, CODEMPRESA)" & vbCrLf & _
            "   VALUES(@CODIGO, " & codSucursal & ", " & codComprobante & ", " & vbCrLf & _
            "   @NUMEROCOMPROBANTE, @FECHA, " & codProveedor & ", @OBSERVACION, " & codMoneda & ", " & vbCrLf & _
            "   @COTIZACION1, @COTIZACION2, GETDATE(), " & codUsuario & ", " & codEmpresa & ") " & vbCrLf & _
            "   UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
            "   WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
            "   AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & _
            "    SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = (sql)
            cmd.Parameters.Clear()
            ' If() turns a Nothing argument into an empty string so the parameter is never left
            ' without a value.
            cmd.Parameters.Add("@IP", SqlDbType.VarChar).Value = If(codigo_ip, "")
            cmd.Parameters.Add("@FECHA", SqlDbType.VarChar).Value = If(fecha, "")
            cmd.Parameters.Add("@OBSERVACION", SqlDbType.VarChar).Value = If(observacion, "")
            cmd.Parameters.Add("@COTIZACION1", SqlDbType.Decimal).Value = NumeroSql(cotizacion1)
            cmd.Parameters.Add("@COTIZACION2", SqlDbType.Decimal).Value = NumeroSql(cotizacion2)
            ' Only the final SELECT produces a result set, giving the new key and the order number
            ' used later for the audit.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                Insertar = CLng(dr("CODIGO"))
                numero = dr("NUMERO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            ' ORDEN PRODUCCION DETALLE
            For i = 0 To dtProductos.Rows.Count - 1

                ' Converts display text for NumeroSql: "1.234,56" loses its dot to become
                ' "1234,56", then "1234.56", parsed as 1234.56.
                cantidad = dtProductos.Rows(i)("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtProductos.Rows(i)("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENPRODUCCIONDETALLE(CODORDENPRODUCCION, CODPRODUCTO, CODLINEA, CANTIDAD, COSTO, CODFORMULA) VALUES(" & Insertar & ", @CODPRODUCTO, " & _
                     "@CODLINEA, @CANTIDAD, @COSTO, @CODFORMULA)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CODLINEA", dtProductos.Rows(i)("LIN"))
                cmd.Parameters.Add("@CANTIDAD", SqlDbType.Decimal).Value = NumeroSql(cantidad)
                cmd.Parameters.Add("@COSTO", SqlDbType.Decimal).Value = NumeroSql(costo)
                cmd.Parameters.AddWithValue("@CODFORMULA", dtProductos.Rows(i)("CODFORMULA"))
                cmd.ExecuteNonQuery()

                ' The raw materials are the whole order's, so each row is inserted, and its stock
                ' deducted, once, with the first product row. Two products and three raw materials
                ' give three inserts.
                For ii = 0 To If(i = 0, dtMateriaPrima.Rows.Count - 1, -1)

                    '  ORDEN PRODUCCION MATERIA PRIMA
                    cantidad = dtMateriaPrima.Rows(ii)("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costo = dtMateriaPrima.Rows(ii)("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")

                    sql = ""
                    ' Every raw-material row is tied to the first row's product, since this loop
                    ' only runs while i is 0; the branch comes from the raw material's own
                    ' CODSUCURSAL.
                    sql = "INSERT INTO ORDENPRODUCCIONMATERIAPRIMA(CODORDENPRODUCCION, CODPRODUCTO, CODPRODUCTOMATERIAPRIMA, CODSUCURSAL, CODLINEA, CANTIDAD, COSTO) VALUES(" & Insertar & ", @CODPRODUCTO, " & _
                        "@CODPRODUCTOMATERIAPRIMA, @CODSUCURSAL, " & _
                        "@CODLINEA, @CANTIDAD, @COSTO) "

                    ' ACTUALIZAR STOCK
                    If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(ii)("CODPRODUCTO"), codEmpresa) = 1 Then

                        ' The deduction is appended to the same text, so insert and stock change
                        ' run as one batch with the same parameters: quantity 3 at branch 2 lowers
                        ' that branch's CANTIDAD by 3. With no PRODUCTOSUCURSAL row for the
                        ' branch, the UPDATE changes nothing.
                        sql = sql & "UPDATE PRODUCTOSUCURSAL " & _
                        "SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                        "WHERE CODPRODUCTO = @CODPRODUCTOMATERIAPRIMA " & _
                        "AND CODSUCURSAL = @CODSUCURSAL "

                    End If

                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i)("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTOMATERIAPRIMA", dtMateriaPrima.Rows(ii)("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(ii)("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@CODLINEA", dtMateriaPrima.Rows(ii)("LIN"))
                    cmd.Parameters.Add("@CANTIDAD", SqlDbType.Decimal).Value = NumeroSql(cantidad)
                    cmd.Parameters.Add("@COSTO", SqlDbType.Decimal).Value = NumeroSql(costo)
                    cmd.ExecuteNonQuery()

                Next ii
            Next i
            cmd.Parameters.Clear()

            'AUDITORIA
            auditoria.InsertarMovimiento("Orden de Producción", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

        Catch ex As Exception
            Try
                ' Rolls back by the name given at BeginTransaction; if the rollback itself throws
                ' while the transaction still has a connection, 0 is returned without showing the
                ' original error.
                myTrans.Rollback("InsertarOrden")

            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If

            End Try

            MsgBox(ex.ToString)
            Return 0

        Finally
            ser.Cerrar(sqlc)

        End Try

    End Function

    ''' <summary>
    ''' Deletes an order and returns True only after commit. The stock given back is the quantity in
    ''' the dtMateriaPrima the caller passes, not what is stored with the order. The other header
    ''' values feed only the audit call.
    ''' </summary>
    Public Function Eliminar(ByVal codOrden As Long, ByVal numero As String, ByVal codSucursal As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' MATERIA PRIMA
            For i As Integer = 0 To dtMateriaPrima.Rows.Count - 1

                cantidad = dtMateriaPrima.Rows(i)("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(i)("CODPRODUCTO"), codEmpresa) = 1 Then

                    sql = ""
                    ' Adds the quantity back at the raw material's own branch, reversing the
                    ' deduction Insertar appends.
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                    "WHERE CODSUCURSAL = @CODSUCURSAL " & _
                    "AND CODPRODUCTO = @CODPRODUCTO "
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CANTIDAD", SqlDbType.Decimal).Value = NumeroSql(cantidad)
                    cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(i)("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtMateriaPrima.Rows(i)("CODPRODUCTO"))
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()

                End If
            Next

            ' ORDEN PRODUCCION MATERIA PRIMA
            sql = ""
            ' Children are removed before the header, so no line is left pointing at a deleted
            ' order.
            sql = "DELETE FROM ORDENPRODUCCIONMATERIAPRIMA WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' ORDEN PRODUCCION DETALLE
            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONDETALLE WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' ORDEN PRODUCCION
            sql = ""
            sql = "DELETE FROM ORDENPRODUCCION WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            'AUDITORIA
            auditoria.InsertarMovimiento("Orden de Producción", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)

            ' The audit call above received cmd inside this transaction; Commit makes the stock
            ' changes and deletes permanent together.
            myTrans.Commit()
            Eliminar = True

        Catch ex As Exception

            Try
                ' Only a SqlException from the rollback is caught; any other exception type
                ' propagates after Finally closes the connection.
                myTrans.Rollback("EliminarOrden")

            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False

                End If
            End Try

            ' Unlike Insertar, the error is not shown; the caller sees only False.
            Return False
        Finally
            ser.Cerrar(sqlc)

        End Try

    End Function

    ''' <summary>
    ''' Returns every order key of the company in whatever order the server yields, since no ORDER
    ''' BY is given.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable

        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()
        sql = ""

        sql = "SELECT CODORDENPRODUCCION FROM ORDENPRODUCCION WHERE CODEMPRESA = " & codigo_empresa & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo

    End Function

    ''' <summary>
    ''' Loads one order's header with branch, voucher type, provider and currency. Because every
    ''' join is inner, an order missing any of these lookups yields no row. Style 103 formats FECHA
    ''' as dd/mm/yyyy.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codOrden As Long) As DataTable

        ser.Abrir(sqlc)

        dtDescripcion.Rows.Clear()
        sql = ""

        sql = "SELECT S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        "T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
        "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, OP.NUMEROOP AS NUMERO, " & _
        "CONVERT(VARCHAR(10), OP.FECHAOP, 103) AS FECHA, P.CODPROVEEDOR, " & _
        "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE) AS PROVEEDOR, " & _
        "RTRIM(OP.OBSERVACION) AS OBSERVACION, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
        "OP.COTIZACION1, OP.COTIZACION2 " & _
        "FROM ORDENPRODUCCION OP " & _
        "INNER JOIN SUCURSAL S ON OP.CODSUCURSAL = S.CODSUCURSAL " & _
        "INNER JOIN TIPOCOMPROBANTE T ON OP.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
        "INNER JOIN PROVEEDOR P ON OP.CODPROVEEDOR = P.CODPROVEEDOR " & _
        "INNER JOIN MONEDA M ON OP.CODMONEDA = M.CODMONEDA " & _
        "WHERE OP.CODORDENPRODUCCION = " & codOrden & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion

    End Function

    ''' <summary>
    ''' Loads an order's product lines in CODLINEA order with barcode and description.
    ''' </summary>
    Public Function DsRecorrerProductos(ByVal codOrden As Long) As DataTable

        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""

        sql = "SELECT OD.CODFORMULA, OD.CODPRODUCTO, OD.CANTIDAD, OD.COSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO " & _
        "FROM ORDENPRODUCCIONDETALLE OD " & _
        "INNER JOIN PRODUCTOS P ON OD.CODPRODUCTO = P.CODPRODUCTO " & _
        "WHERE OD.CODORDENPRODUCCION = " & codOrden & " " & _
        "ORDER BY OD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProducto

    End Function

    ''' <summary>
    ''' The aliases CODPRODUCTO and COSTOPROMEDIO match DsMateriaPrima's column names, so both
    ''' results share those columns.
    ''' </summary>
    Public Function DsRecorrerMateriaPrima(ByVal codOrden As Long) As DataTable

        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""

        sql = " SELECT MT.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " MT.CODPRODUCTOMATERIAPRIMA AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
        " U.CODMEDIDA AS CODMEDIDA, RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, RTRIM(U.DESMEDIDA) AS DESMEDIDA, " & _
        " RTRIM(P.DESPRODUCTO) AS PRODUCTO, MT.CANTIDAD, MT.COSTO AS COSTOPROMEDIO " & _
        " FROM ORDENPRODUCCIONMATERIAPRIMA MT" & _
        " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = MT.CODSUCURSAL " & _
        " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = MT.CODPRODUCTOMATERIAPRIMA " & _
        " INNER JOIN UNIDADMEDIDA U ON U.CODMEDIDA = P.CODMEDIDA " & _
        " WHERE CODORDENPRODUCCION = " & codOrden & " " & _
        " ORDER BY MT.CODLINEA "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima

    End Function

    ''' <summary>
    ''' Lists components of the product's active formulas (ESTADO = 1) for the company. For a
    ''' component not tracking stock, STOCK is the requirement: 0.5 per unit and cantidad "10" give
    ''' 5. One tracking stock reports the branch quantity, or 0 without a row. cantidad reaches
    ''' NumeroSql unchanged, so it needs a dot decimal separator.
    ''' </summary>
    Public Function DsMateriaPrima(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal codEmpresa As Long, ByVal cantidad As String) As DataTable

        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""

        sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, P.CODMEDIDA, " & _
        "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
        "P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, P.CODMONEDA, M.CODMEDIDA, " & _
        "RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
        "(CASE P.ACTUALIZARSTOCK " & _
        "WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) " & _
        "WHEN 1 THEN ISNULL((SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODSUCURSAL = " & codigo_Sucursal & " AND PS.CODPRODUCTO = PFD.CODPRODUCTO), 0) " & _
        "END) AS STOCK " & _
        "FROM PRODUCCIONFORMULA PF " & _
        "INNER JOIN PRODUCCIONFORMULADETALLE PFD ON PF.CODFORMULA = PFD.CODFORMULA " & _
        "INNER JOIN PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO " & _
        "INNER JOIN UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
        "WHERE PF.ESTADO = 1 " & _
        "AND PF.CODPRODUCTO = " & codigo_producto & " " & _
        "AND PF.CODEMPRESA = " & codEmpresa & " " & _
        "ORDER BY PFD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CANTIDAD", SqlDbType.Decimal).Value = NumeroSql(cantidad)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
            cmd.Parameters.Clear()

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima

    End Function

    ''' <summary>
    ''' Lists the branches belonging to codigo_Sucursal that hold a positive quantity of the
    ''' product, smallest first.
    ''' </summary>
    Public Function DsMateriaPrimaSucursal(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long) As DataTable

        ser.Abrir(sqlc)
        dtMateriaPrimaSucursal.Rows.Clear()
        sql = ""

        sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
        "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, PS.CANTIDAD " & _
        "FROM PRODUCTOSUCURSAL PS " & _
        "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
        "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " " & _
        "AND PS.CODPRODUCTO = " & codigo_producto & " " & _
        "AND PS.CANTIDAD > 0 " & _
        "ORDER BY PS.CANTIDAD ASC"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrimaSucursal)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrimaSucursal

    End Function

    ''' <summary>
    ''' NumberStyles.Float accepts a sign, a dot decimal point, an exponent and surrounding spaces,
    ''' but no thousands separator. So "1234.56" parses, while "1,234.56" or an empty string throws
    ''' FormatException, which in Insertar and Eliminar leads to rollback.
    ''' </summary>
    Private Function NumeroSql(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
