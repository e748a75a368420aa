' Records finished derived products into stock and undoes such records. Insertar writes a numbered
' header, its detail lines, new product costs, branch stock and an audit movement, all in one
' transaction; Eliminar takes the stock back and deletes the entry. The read methods fill
' DataTables held in fields, and VerificaCantidad and DevuelveCantidad compare a production
' order's quantity with what has already been received against it. Every method uses the same
' connection, command, reader and adapter fields, so calls on one instance must not overlap. Each
' method opens the connection through ser.Abrir and closes it through ser.Cerrar in its Finally
' block.
Imports BD.ABD
Imports System.Data.SqlClient.SqlCommand
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlDataAdapter
Imports System.Globalization
Imports SentAuditoria.Auditoria
Imports Funcion.Funcion

Public Class IngresoDerivadosProductosTerminados
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' One connection is shared by every method; each call opens it and closes it again before
    ''' returning.
    ''' </summary>
    Private sqlc As New SqlConnection
    ''' <summary>
    ''' One command is shared by every method; its parameters are cleared before each new statement
    ''' so that values from an earlier query do not carry over.
    ''' </summary>
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Scratch strings reused across loop iterations; each holds a quantity or cost after
    ''' conversion to invariant decimal text.
    ''' </summary>
    Private cantidad As String
    Private costopromedio As String
    Private costo As String
    ''' <summary>
    ''' These tables are returned to callers as the same instances, and each read clears them first,
    ''' so a table returned earlier changes when the matching method runs again.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtIngresoProducto As New DataTable("INGRESOPRODUCTO")
    ''' <summary>
    ''' Loop counter kept as a field and shared by both loops in Insertar.
    ''' </summary>
    Private i, ii As Integer

    ''' <summary>
    ''' Returns the new entry's CODINGRESOPROTER, or 0 when anything fails and the transaction is
    ''' rolled back. dtDetalle needs the columns Cantidad, Costo, LIN, CODPRODUCTO and CODORDEN.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codSucursalPertenece As Long, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable, ByVal codigo_ip As String) As Long
        Dim resultado As Long
        Dim numero As String

        ser.Abrir(sqlc)

        ' The transaction is given a name so the rollback below can refer to it by that same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarIngresoProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' One batch computes the new key as MAX+1, takes the next number from the DETPC
            ' counter for this company, owning branch, IP and voucher type (or 1 when there is no
            ' counter), and steps past numbers already used. For example, with ULTIMO 41 it tries
            ' 42, and if 42 exists for this voucher type it settles on 43. It then inserts the
            ' header, stores the chosen number back in DETPC and returns the code and number as
            ' one row.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
            "       @CONDICION INTEGER, " & vbCrLf & _
            "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
            "       @NUMERO INTEGER, " & vbCrLf & _
            "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
            "       SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESOPROTER), 0) + 1 FROM PRODUCCIONDERIVADOINGRESOPRODUCTO) " & vbCrLf & _
            "       SET @CONDICION = 10 " & vbCrLf & _
            "       SET @NUMERO = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D " & vbCrLf & _
            "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
            "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
            "       AND D.IP = @PIP " & vbCrLf & _
            "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
            "       WHILE @CONDICION = 10 " & vbCrLf & _
            vbTab & "    BEGIN " & vbCrLf & _
            vbTab & vbTab & "    SELECT @EXISTE=ISNULL(MAX(CODINGRESOPROTER),0) " & vbCrLf & _
            "           FROM PRODUCCIONDERIVADOINGRESOPRODUCTO " & vbCrLf & _
            "           WHERE NUMCOMPROBANTE =@NUMERO AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
            vbTab & vbTab & "    IF @EXISTE = 0 " & vbCrLf & _
            vbTab & vbTab & vbTab & "BEGIN " & vbCrLf & _
            vbTab & vbTab & vbTab & vbTab & "SET @NUMEROCOMPROBANTE = @NUMERO " & vbCrLf & _
            vbTab & vbTab & vbTab & vbTab & "SET @CONDICION=20 " & vbCrLf & _
            vbTab & vbTab & vbTab & "END " & vbCrLf & _
            vbTab & vbTab & "ELSE " & vbCrLf & _
            vbTab & vbTab & vbTab & "BEGIN " & vbCrLf & _
            vbTab & vbTab & vbTab & vbTab & "SET @NUMERO=@NUMERO + 1 " & vbCrLf & _
            vbTab & vbTab & vbTab & "END " & vbCrLf & _
            vbTab & vbTab & "END " & vbCrLf & _
            "       INSERT INTO PRODUCCIONDERIVADOINGRESOPRODUCTO(CODINGRESOPROTER, CODCOMPROBANTE, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & vbCrLf & _
            "       CODPROVEEDOR, NUMCOMPROBANTE, CODMONEDA, COTIZACION1, COTIZACION2, FECHACOMPROBANTE, FECGRA) " & vbCrLf & _
            "       VALUES (@CODIGO, " & codComprobante & ", " & codUsuario & ", " & vbCrLf & _
            "       " & codEmpresa & ", " & codSucursal & ", " & codProveedor & ", " & vbCrLf & _
            "       @NUMEROCOMPROBANTE, " & codMoneda & ", @PCOTIZACION1, @PCOTIZACION2, @PFECHA, GETDATE()) " & vbCrLf & _
            "       UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
            "       WHERE IP = @PIP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
            "       AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & _
            "        SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PIP", If(codigo_ip, ""))
            ' Exchange rates are parsed as invariant text, so they must use a dot as the decimal
            ' separator. Detail quantities, by contrast, arrive in comma format and are converted
            ' first.
            cmd.Parameters.AddWithValue("@PCOTIZACION1", Decimal.Parse(cotizacion1, CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@PCOTIZACION2", Decimal.Parse(cotizacion2, CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@PFECHA", If(fecha, ""))
            ' The reader must be closed before the detail commands run on the same connection. The
            ' batch always ends by selecting one row.
            dr = cmd.ExecuteReader

            If dr.HasRows = True Then
                dr.Read()
                resultado = dr.Item("CODIGO")
                numero = dr.Item("NUMERO")
                dr.Close()
            End If

            For i = 0 To dtDetalle.Rows.Count - 1

                ' The input is taken as comma-decimal text. "1.234,50" loses its thousands dots to
                ' give "1234,50", then the comma becomes a dot to give "1234.50". Any dot is
                ' therefore treated as a thousands separator.
                cantidad = dtDetalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtDetalle.Rows(i).Item("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' LIN, CODPRODUCTO and CODORDEN are placed into the SQL as text, so they must hold
                ' numbers. Each line also sets the product's cost: the old ULTIMOCOSTO moves to
                ' COSTOANTERIOR, and both ULTIMOCOSTO and COSTOPP take the new cost.
                sql = " INSERT INTO PRODUCCIONDERIVADOINGRESOPRODUCTODET(CODLINEA, CODINGRESOPROTER, CODPRODUCTO, " & vbCrLf & _
                "       CANTIDAD, COSTO, CODORDENPRODUCCION) " & vbCrLf & _
                "       VALUES(" & dtDetalle.Rows(i).Item("LIN") & ", " & resultado & ", " & dtDetalle.Rows(i).Item("CODPRODUCTO") & ", " & vbCrLf & _
                "       @PCANTIDAD, @PCOSTO, " & dtDetalle.Rows(i).Item("CODORDEN") & ") " & vbCrLf & _
                "       " & vbCrLf & _
                "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & vbCrLf & _
                "       ULTIMOCOSTO = @PCOSTO, " & vbCrLf & _
                "       COSTOPP = @PCOSTO " & vbCrLf & _
                "       WHERE CODPRODUCTO = " & dtDetalle.Rows(i).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PCANTIDAD", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))
                cmd.Parameters.AddWithValue("@PCOSTO", Decimal.Parse(costo, CultureInfo.InvariantCulture))
                cmd.ExecuteNonQuery()

            Next

            ' Builds the first day of the entry's month as day/month/year text. CDate reads fecha
            ' using the current culture, so a fecha in month 3 gives "01/3/" followed by the year.
            ' The result is used as ULTIMOINVENTARIO when a stock row is created.
            Dim fecha1 As String = "01/" & CDate(fecha).Month & "/" & CDate(fecha).Year

            ' A second pass adds the quantities to branch codSucursal, which is not necessarily
            ' the owning branch used for numbering. A missing PRODUCTOSUCURSAL row is created with
            ' that quantity and STOCKINICIAL 0; an existing row is increased. A product repeated
            ' in dtDetalle is added once per row.
            For i = 0 To dtDetalle.Rows.Count - 1

                cantidad = dtDetalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & vbCrLf & _
                "       DECLARE @CODSUCURSAL NUMERIC(18) " & vbCrLf & _
                "       SET @CODPRODUCTO = " & dtDetalle.Rows(i).Item("CODPRODUCTO") & " " & vbCrLf & _
                "       SET @CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
                "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & vbCrLf & _
                "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & vbCrLf & _
                "       BEGIN " & vbCrLf & _
                "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO,  FECGRA )" & vbCrLf & _
                "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @PCANTIDAD, 0, '" & fecha1 & "' , GETDATE()) " & vbCrLf & _
                "       END " & vbCrLf & _
                "       ELSE " & vbCrLf & _
                "       BEGIN " & vbCrLf & _
                "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @PCANTIDAD " & vbCrLf & _
                "           WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                "       END "
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PCANTIDAD", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))
                cmd.ExecuteNonQuery()

            Next

            cmd.Parameters.Clear()

            ' The audit call receives the same command and so runs inside this transaction, which
            ' means the audit record commits or rolls back together with the entry. The flags 1,
            ' 0, 0 here differ from the 0, 0, 1 that Eliminar passes.
            auditoria.InsertarMovimiento("Ingreso de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codSucursal), codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codComprobante), codEmpresa), _
            numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codMoneda), codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", CStr(0), CStr(dtDetalle.Rows.Count), _
            1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return resultado

        Catch ex As Exception

            ' If the rollback itself throws while the transaction still has a connection, the
            ' method returns 0 at once and shows no message. In every other case it falls through
            ' to show the original error.
            Try

                myTrans.Rollback("InsertarIngresoProducto")

            Catch ex2 As Exception

                If myTrans.Connection IsNot Nothing Then

                    Return 0

                End If

            End Try

            MsgBox(ex.ToString)

            Return 0

        Finally

            ' Runs on success and on both failure paths, so the connection is closed even after
            ' the early returns.
            ser.Cerrar(sqlc)

        End Try

    End Function

    ''' <summary>
    ''' Returns True after committing. On any error it rolls back and returns False without showing
    ''' a message. The stock taken back comes from dtDetalle, not from the stored detail rows, so
    ''' the caller must pass the lines that were actually recorded.
    ''' </summary>
    Public Function Eliminar(ByVal codIngreso As Long, ByVal numero As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarIngresoProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            Dim j As Integer

            For j = 0 To dtDetalle.Rows.Count - 1

                ' The column lookup uses "cantidad" in lower case; DataTable column names are
                ' matched without regard to case when only one column matches, so a Cantidad
                ' column works here. The same comma-to-dot conversion used in Insertar follows.
                cantidad = dtDetalle.Rows(j).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                ' Subtracts from the branch's stock. If no PRODUCTOSUCURSAL row exists, zero rows
                ' are affected and no error is raised.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @PCANTIDAD " & _
                "WHERE CODSUCURSAL = " & codSucursal & " " & _
                "AND CODPRODUCTO = " & dtDetalle.Rows(j).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PCANTIDAD", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))
                cmd.ExecuteNonQuery()

            Next

            ' The deletes that follow use no parameters, so the quantity parameter is cleared
            ' first.
            cmd.Parameters.Clear()

            sql = ""
            ' The detail rows are deleted before their header, within the same transaction.
            sql = "DELETE FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONDERIVADOINGRESOPRODUCTO WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Logs the same descriptive fields as Insertar but with the flags 0, 0, 1, again
            ' through the transactional command.
            auditoria.InsertarMovimiento("Ingreso de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codSucursal), codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codComprobante), codEmpresa), _
            numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codMoneda), codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", CStr(0), CStr(dtDetalle.Rows.Count), _
            0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception

            Try

                myTrans.Rollback("EliminarIngresoProducto")

            Catch ex2 As Exception

                ' As in Insertar, a failed rollback on a connection that is still present returns
                ' False immediately.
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
    ''' Lists every entry code for the company. On error it shows the message and returns the table,
    ''' which is empty because it was cleared first.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable

        ser.Abrir(sqlc)

        dtCodigo.Rows.Clear()

        sql = ""
        sql = "SELECT CODINGRESOPROTER FROM PRODUCCIONDERIVADOINGRESOPRODUCTO WHERE CODEMPRESA = " & codEmpresa

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New System.Data.SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception

            MsgBox(ex.ToString)

        Finally

            ser.Cerrar(sqlc)

        End Try

        Return dtCodigo

    End Function

    ''' <summary>
    ''' Returns at most one header row with names from the voucher type, branch, supplier and
    ''' currency. Because every join is an inner join, an entry missing any of these related rows
    ''' returns no row at all. Style 103 formats the date as dd/mm/yyyy.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codIngresoProducto As Long) As DataTable

        ser.Abrir(sqlc)

        dtDescripcion.Rows.Clear()

        sql = ""
        sql = "SELECT T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        "S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        "P.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE)) AS PROVEEDOR, " & _
        "PT.NUMCOMPROBANTE AS NUMERO, CONVERT(VARCHAR(10), PT.FECHACOMPROBANTE, 103) AS FECHACOMPROBANTE, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, PT.COTIZACION1, PT.COTIZACION2 " & _
        "FROM PRODUCCIONDERIVADOINGRESOPRODUCTO PT INNER JOIN TIPOCOMPROBANTE T ON PT.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
        "INNER JOIN SUCURSAL S ON PT.CODSUCURSAL = S.CODSUCURSAL " & _
        "INNER JOIN PROVEEDOR P ON PT.CODPROVEEDOR = P.CODPROVEEDOR " & _
        "INNER JOIN MONEDA M ON PT.CODMONEDA = M.CODMONEDA " & _
        "WHERE PT.CODINGRESOPROTER = " & codIngresoProducto

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New System.Data.SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception

            MsgBox(ex.ToString)

        Finally

            ser.Cerrar(sqlc)

        End Try

        Return dtDescripcion

    End Function

    ''' <summary>
    ''' Returns the detail lines with product and production order data. The voucher columns come
    ''' from the production order's voucher type, not from the entry's own voucher type. A line
    ''' whose product or order row is missing is left out by the inner joins.
    ''' </summary>
    Public Function DrRecorrerDetalle(ByVal codIngresoProducto As Long) As DataTable

        ser.Abrir(sqlc)

        dtIngresoProducto.Rows.Clear()

        sql = ""
        sql = "SELECT PI.CODINGRESOPROTER, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
        "PI.CANTIDAD, PI.COSTO, T.CODCOMPROBANTE AS CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        "OPC.CODORDENPRODUCCION AS CODORDENPRODUCCION, RTRIM(OPC.NUMEROOP) AS NUMERO " & _
        "FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET PI INNER JOIN PRODUCTOS P ON PI.CODPRODUCTO = P.CODPRODUCTO " & _
        "INNER JOIN ORDENPRODUCCIONDERIVADO OPC ON PI.CODORDENPRODUCCION = OPC.CODORDENPRODUCCION " & _
        "INNER JOIN TIPOCOMPROBANTE T ON OPC.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
        "WHERE PI.CODINGRESOPROTER = " & codIngresoProducto & ""

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New System.Data.SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtIngresoProducto)

        Catch ex As Exception

            MsgBox(ex.ToString)

        Finally

            ser.Cerrar(sqlc)

        End Try

        Return dtIngresoProducto

    End Function

    ''' <summary>
    ''' Returns "0" with estado 0 when the quantity is accepted, and a message with estado 1
    ''' otherwise. For example, with 100 ordered and 60 already received, entering 50 gives 110 &gt;
    ''' 100 and is rejected, while 40 gives exactly 100 and is accepted. An order quantity of 0 or
    ''' no order line is always rejected. If an error occurs, estado keeps the caller's value.
    ''' </summary>
    Public Function VerificaCantidad(ByVal codOrdenProduccion As Long, ByVal codProducto As Long, ByVal cantidad As String, ByRef estado As Integer) As String

        Dim mensaje As String

        ' The same comma-decimal conversion as Insertar is applied, so "1.500,25" is sent as
        ' 1500.25.
        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")

        ser.Abrir(sqlc)

        sql = ""
        ' CANTIDADRECIBIDA adds up every stored detail line for this order and product, across all
        ' entries. The amount being checked is not yet stored, so it is added separately.
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), " & _
        vbTab & "    @CODPRODUCTO AS NUMERIC(18), " & _
        vbTab & "    @CANTIDADORDEN AS NUMERIC(18,5), " & _
        vbTab & "    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
        vbTab & "    @CANTIDADINGRESADA AS NUMERIC(18,5), " & _
        "       @ESTADO AS TINYINT, " & _
        vbTab & "    @MENSAJE AS VARCHAR(100) " & _
        "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & _
        "        SET @CODPRODUCTO = " & codProducto & _
        "        SET @CANTIDADINGRESADA = @PCANTIDAD" & _
        "        SET @MENSAJE = '0'" & _
        "        SET @ESTADO = 0" & _
        "  " & vbTab & vbTab & "SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDERIVADODETALLE" & _
        " " & vbTab & vbTab & "WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION" & _
        " " & vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0)" & _
        "  " & vbTab & vbTab & "SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET" & _
        " " & vbTab & vbTab & "WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION" & _
        " " & vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0)" & _
        "         IF @CANTIDADORDEN = 0" & _
        "        BEGIN" & _
        "            SET @MENSAJE = 'No existen Ordenes de Producción para el código ingresado...'" & _
        "            SET @ESTADO = 1" & _
        "        END" & _
        "        ELSE IF @CANTIDADRECIBIDA = 0" & _
        "        BEGIN" & _
        "            IF (@CANTIDADINGRESADA > @CANTIDADORDEN)" & _
        "            BEGIN" & _
        "                SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la cantidad producida...'" & _
        "                SET @ESTADO = 1" & _
        "            END" & _
        "       END" & _
        "        ELSE IF ((@CANTIDADRECIBIDA + @CANTIDADINGRESADA) > @CANTIDADORDEN)" & _
        "        BEGIN" & _
        "            SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la producida mas la que ya fue recibida...'" & _
        "            SET @ESTADO = 1" & _
        "        END" & _
        "        SELECT @MENSAJE AS MENSAJE, @ESTADO AS ESTADO "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PCANTIDAD", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))
            dr = cmd.ExecuteReader

            ' The batch returns exactly one row, so this loop reads a single MENSAJE and ESTADO.
            While dr.Read

                mensaje = dr.Item("MENSAJE")
                estado = dr.Item("ESTADO")

            End While

            Return mensaje

        Catch ex As Exception

            MsgBox(ex.ToString)

        Finally

            ' The reader field may still hold a reader from an earlier call, so it is closed only
            ' when it is set. Parameters are cleared so the next method starts with an empty
            ' parameter list.
            cmd.Parameters.Clear()
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)

        End Try

        Return mensaje

    End Function

    ''' <summary>
    ''' Returns the quantity still to be received: the order quantity minus the sum already
    ''' received. For example, 100 ordered and 60 received gives 40. No order line gives 0, and a
    ''' received total above the order gives a negative number.
    ''' </summary>
    Function DevuelveCantidad(ByVal codOrdenProduccion As Long, ByVal codProducto As Long) As Decimal

        Dim cantidad As Decimal

        ser.Abrir(sqlc)

        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), " & _
        vbTab & "    @CODPRODUCTO AS NUMERIC(18), " & _
        vbTab & "    @CANTIDADORDEN AS NUMERIC(18,5), " & _
        vbTab & "    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
        vbTab & "    @CANTIDAD AS NUMERIC(18,5)" & _
        "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & _
        "        SET @CODPRODUCTO = " & codProducto & _
        "  " & vbTab & vbTab & "SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDERIVADODETALLE" & _
        " " & vbTab & vbTab & "WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION" & _
        " " & vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0)" & _
        "  " & vbTab & vbTab & "SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET" & _
        " " & vbTab & vbTab & "WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION" & _
        " " & vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0)" & _
        "         IF @CANTIDADORDEN = 0" & _
        "        BEGIN" & _
        "            SET @CANTIDAD = 0" & _
        "        END" & _
        "        ELSE IF @CANTIDADRECIBIDA = 0" & _
        "        BEGIN" & _
        "            SET @CANTIDAD = @CANTIDADORDEN" & _
        "        END" & _
        "        ELSE" & _
        "        BEGIN" & _
        "            SET @CANTIDAD = (@CANTIDADORDEN - @CANTIDADRECIBIDA)" & _
        "        END" & _
        "        SELECT @CANTIDAD AS CANTIDAD "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' No parameters are added here; the order and product codes are placed into the SQL
            ' text.
            dr = cmd.ExecuteReader

            If dr.HasRows = True Then

                While dr.Read

                    cantidad = dr.Item("CANTIDAD")

                End While

            Else

                cantidad = 0

            End If

            Return cantidad

        Catch ex As Exception

            MsgBox(ex.ToString)

        Finally

            ' The reader is closed in every path before the connection is released.
            dr.Close()
            ser.Cerrar(sqlc)

        End Try

        ' Reached only after an error has been shown, so callers receive 0 in the same way as when
        ' there is no order.
        Return 0

    End Function

End Class
