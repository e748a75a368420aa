' Records, reads, edits and deletes cooked-goods production orders in SQL Server. Each order has a
' header row in ORDENPRODCOCINADO, product lines in ORDENPRODCOCINADODET and raw-material lines in
' ORDENPRODCOCINADOMP, and PRODUCTOSUCURSAL stock is adjusted for materials whose stock is
' tracked. Insertar, Eliminar and Modificar each hand the shared connection to ser.Abrir and run
' every statement through one shared SqlCommand inside one named transaction. Each writes an audit
' movement, then commits, and rolls back on an exception. The reading methods fill class-level
' DataTables that are cleared and refilled on every call. Connection, command, transaction, SQL
' text and loop counters are all fields, so calls on one instance must not overlap.
Imports System.Data.SqlClient

Public Class OrdenProduccionCocinados

    ''' <summary>
    ''' Its Validar_Tabla result decides whether a material's branch stock is changed, and its
    ''' Descripcion_Tabla calls supply the branch, voucher type and currency text for each audit
    ''' entry.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD

    ''' <summary>
    ''' Single connection used by every method; each method passes it to ser.Abrir at the start and
    ''' to ser.Cerrar in its Finally block.
    ''' </summary>
    Dim sqlc As New SqlConnection
    Dim cmd As New SqlCommand

    ''' <summary>
    ''' Transaction of the current write operation; Insertar, Eliminar and Modificar each replace
    ''' it, and cmd keeps referring to it after the method ends.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    ''' <summary>
    ''' Scratch strings for numbers converted from display format: "1.234,50" becomes "1234.50" by
    ''' dropping the thousand dots and turning the comma into a decimal point.
    ''' </summary>
    Dim cantidad, costopromedio, costo As String

    ''' <summary>
    ''' Result tables returned by the reading methods. Each call clears the rows and refills the
    ''' same instance, so a table handed out earlier changes on the next call. Rows.Clear keeps the
    ''' columns, so dtMateriaPrima, which is filled by both DsRecorrerMateriaPrima and
    ''' DsMateriaPrima with different column lists, can carry the union of both column sets.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtMateriaPrima As New DataTable("MATERIAPRIMA")
    Dim dtMateriaPrimaSucursal As New DataTable("MATERIAPRIMASUCURSAL")

    ''' <summary>
    ''' Loop counters shared by Insertar and Modificar; Insertar's inner loop reads i to decide
    ''' whether the raw-material rows are written on this pass.
    ''' </summary>
    Dim i, ii As Integer

    ' FUNCION PARA INSERTAR LA ORDEN DE PRODUCCION 
    Function Insertar(ByVal codSucursal As Long, ByVal codSucursalPertenece As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal dtformula As DataTable) As Long

        ' Inserts one order and returns its new CODORDENPROD, or 0 after a failure. sqlc has to be
        ' open by the next line, because BeginTransaction throws on a closed connection.
        ser.Abrir(sqlc)

        ' The transaction is named so that the Rollback call in the Catch block can refer to it by
        ' that same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' One batch computes the next CODORDENPROD as MAX+1 (1 on an empty table), picks the
            ' order number, inserts the header, stores the number back in DETPC and returns both
            ' values. The number starts at DETPC.ULTIMO+1 for this company, parent branch, IP and
            ' voucher type, or at 1 when no DETPC row exists. It then steps up until no order of
            ' this voucher type uses it. Example: ULTIMO is 41 and orders 42 and 43 exist, so the
            ' header gets 44 and ULTIMO becomes 44.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
                  "       @CONDICION INTEGER, " & vbCrLf & _
                  "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
                  "       @NUMORDEN INTEGER, " & vbCrLf & _
                  "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODORDENPROD), 0) + 1 FROM ORDENPRODCOCINADO) " & vbCrLf & _
                  "       SET @CONDICION = 10 " & vbCrLf & _
                  "       SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1, 1) AS ULTIMO FROM DETPC D " & vbCrLf & _
                  "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
                  "       AND D.IP = @IP " & vbCrLf & _
                  "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
                  "       WHILE @CONDICION = 10 " & vbCrLf & _
                  "	    BEGIN " & vbCrLf & _
                  "		    SELECT @EXISTE=ISNULL(MAX(CODORDENPROD),0) FROM ORDENPRODCOCINADO " & vbCrLf & _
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
                  "   INSERT INTO ORDENPRODCOCINADO(CODORDENPROD, CODSUCURSAL, CODCOMPROBANTE, " & vbCrLf & _
                  "   NUMEROOP, FECHAOP, CODPROVEEDOR, OBSERVACION, CODMONEDA, COTIZACION1, COTIZACION2, " & vbCrLf & _
                  "   FECGRA, CODUSUARIO, CODEMPRESA)" & vbCrLf & _
                  "   VALUES(@CODIGO, " & codSucursal & ", " & codComprobante & ", " & vbCrLf & _
                  "   @NUMEROCOMPROBANTE, @FECHA, " & codProveedor & ", @OBSERVACION, " & codMoneda & ", " & vbCrLf & _
                  "   @COTIZACION1, @COTIZACION2, GETDATE(), " & codUsuario & ", " & codEmpresa & ") " & vbCrLf & _
                  "   UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
                  "   WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "   AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & " " & _
                  "   SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Only these five values go in as parameters; If(...,"") turns a Nothing IP, date or
            ' note into an empty string, while the quotes are passed as given.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            Dim codord As Long
            Dim numcpbt As String
            ' The reader has to be closed before the next command runs on this connection, which
            ' is why Close follows the Read below.
            dr = cmd.ExecuteReader
            cmd.Parameters.Clear()

            ' The batch ends with a SELECT, so its single row carries the header code used by
            ' every detail insert and the number shown in the audit entry.
            If dr.HasRows Then
                dr.Read()
                codord = dr("CODIGO")
                numcpbt = dr("NUMERO")
                dr.Close()
            End If

            For i = 0 To dtProductos.Rows.Count - 1
                ' CANTIDAD and COSTO arrive as comma-decimal display text, and these replacements
                ' give SQL a dot-decimal value: "2.500,75" becomes "2500.75". Input must keep that
                ' format, because a dot-decimal "2.5" would become "25".
                cantidad = dtProductos.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtProductos.Rows(i).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' One detail line per product, tied to the new header by codord; CODLINEA takes
                ' the row's LIN value.
                sql = "INSERT INTO ORDENPRODCOCINADODET(CODORDENPROD, CODPRODUCTO, CODLINEA, CANTIDAD, COSTO, CODRECETA) VALUES(@CODORDEN, @CODPRODUCTO, @LIN, @CANTIDAD, @COSTO, @CODRECETA)"

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODORDEN", codord)
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@LIN", dtProductos.Rows(i).Item("LIN"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                cmd.Parameters.AddWithValue("@CODRECETA", dtProductos.Rows(i).Item("CODRECETA"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                'INSERTAR EN TABLA DE MATERIAPRIMA

                For ii = 0 To If(i = 0, dtMateriaPrima.Rows.Count - 1, -1)
                    ' The raw materials are the whole order's, so each row is written, and its
                    ' stock deducted, once, with the first product row. With 2 products and 3
                    ' materials that makes 3 material rows and 3 stock updates.
                    cantidad = dtMateriaPrima.Rows(ii).Item("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costo = dtMateriaPrima.Rows(ii).Item("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")

                    sql = ""
                    'CAMBIOS AQUI PARA CONSEGUIR EL CODPROD Y LINEA ORIGINAL
                    sql = "INSERT INTO ORDENPRODCOCINADOMP(CODORDENPROD, CODPRODUCTO, CODPRODUCTOMP, CODSUCURSAL, CODLINEA, CANTIDAD, COSTO) VALUES(@CODORDEN, @CODPRODUCTO, @CODPRODUCTOMP, @CODSUCURSAL, @LIN, @CANTIDAD, @COSTO)"

                    ' The stock deduction is appended to the same command only when
                    ' funcion.Validar_Tabla returns 1 for this material. It reuses @CANTIDAD,
                    ' @CODPRODUCTOMP and @CODSUCURSAL, so branch stock drops by exactly the
                    ' recorded quantity: 3 in stock and 1.25 used leaves 1.75.
                    If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"), codEmpresa) = 1 Then
                        sql = sql & " UPDATE PRODUCTOSUCURSAL " & _
                        "SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                        "WHERE CODPRODUCTO = @CODPRODUCTOMP " & _
                        "AND CODSUCURSAL = @CODSUCURSAL "
                    End If

                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CODORDEN", codord)
                    ' Because this loop only runs while i is 0, every material row is stored under
                    ' the first product's CODPRODUCTO.
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i).Item("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTOMP", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(ii).Item("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@LIN", dtMateriaPrima.Rows(ii).Item("LIN"))
                    cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                    cmd.Parameters.AddWithValue("@COSTO", costo)
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()

                Next
            Next

            ' The audit entry is written before Commit and receives cmd, which still carries this
            ' transaction; an exception from it lands in the Catch block and rolls the order back.
            ' Insertar passes 1, 0, 0 in the three flag positions where Modificar passes 0, 1, 0
            ' and Eliminar passes 0, 0, 1.
            auditoria.InsertarMovimiento("Orden de Producción de Cocinados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numcpbt & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return codord

        Catch ex As Exception

            ' If Rollback itself throws while the transaction still reports a connection, 0 is
            ' returned at once without the message box. In every other failure the original
            ' exception is shown and 0 returned.
            Try
                myTrans.Rollback("InsertarOrden")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try

            MsgBox(ex.ToString)
            Return 0

        Finally

            ' Finally runs after the Return statements as well, so sqlc goes to ser.Cerrar on
            ' success and failure alike.
            ser.Cerrar(sqlc)

        End Try

    End Function

    ' FUNCION PARA ELIMINAR UNA ORDEN DE PRODUCION DETERMINADA 
    Function Eliminar(ByVal codOrden As Long, ByVal numero As String, ByVal codSucursal As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' Deletes an order and returns True on commit, False after a failure. Stock is given back
        ' from the dtMateriaPrima rows the caller passes, not from the stored ORDENPRODCOCINADOMP
        ' rows, so that table must hold the order's materials with CODPRODUCTO, CODSUCURSAL and
        ' CANTIDAD.
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            Dim i As Integer

            ' ACTUALIZAR STOCK EN LA TABLA PRODUCTOSUCURSAL EN CASO DE SER CONTROLADO DESPUES DE ELIMIAR LA ORDEN DE PRODUCCION
            For i = 0 To dtMateriaPrima.Rows.Count - 1
                ' Mirror of the deduction in Insertar: each tracked material's quantity is added
                ' back to the same branch row, so 1.75 left plus 1.25 returned gives 3. The local
                ' i declared above hides the class field.
                cantidad = dtMateriaPrima.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(i).Item("CODPRODUCTO"), codEmpresa) = 1 Then
                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                    "WHERE CODSUCURSAL = @CODSUCURSAL " & _
                    "AND CODPRODUCTO = @CODPRODUCTO "
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                    cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(i).Item("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtMateriaPrima.Rows(i).Item("CODPRODUCTO"))
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                End If

            Next

            'ELIMINAR LO DE LA TABLA ORDENPRODCOCINADOMP
            sql = ""
            ' Children go first: materials, then product lines, then the ORDENPRODCOCINADO header
            ' itself. cmd.Parameters is empty at this point because each stock update clears it.
            sql = "DELETE FROM ORDENPRODCOCINADOMP WHERE CODORDENPROD = " + CStr(codOrden) + ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'ELIMINAR LO DE LA TABLA ORDENPRODCOCINADODET
            sql = ""
            sql = "DELETE FROM ORDENPRODCOCINADODET WHERE CODORDENPROD = " + CStr(codOrden) + ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'Eliminar LO de la tabla ORDENPRODCOCINADO
            sql = ""
            sql = "DELETE FROM ORDENPRODCOCINADO WHERE CODORDENPROD = " + CStr(codOrden) + ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Logged inside the transaction before Commit, as in Insertar, with the caller's
            ' numero as the order number.
            auditoria.InsertarMovimiento("Orden de Producción de Cocinados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception

            ' Only a SqlException from Rollback is caught here, and no message box is shown; every
            ' handled failure ends in False.
            Try
                myTrans.Rollback("EliminarOrden")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False

        Finally

            ser.Cerrar(sqlc)

        End Try


    End Function

    ' FUNCION PARA DEVOLVER EL CODIGO DEL COMPROBANTE DE ORDEN DE PRODUCCION
    Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable

        ' Returns every order code of one company in the shared dtCodigo; after a database error
        ' the message is shown and the table is still returned, possibly empty.
        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()
        sql = ""

        sql = "SELECT CODORDENPROD FROM ORDENPRODCOCINADO WHERE CODEMPRESA = " + CStr(codigo_empresa) + ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo

    End Function

    ' FUNCION PARA DEVOLVER LAS DESCRIPCIONES DE LA ORDEN DE PRODUCCION DE COCINADO
    Function DsRecorrerDescripcion(ByVal codOrden As Long) As DataTable

        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""

        ' Header view of one order, with branch, voucher type, supplier and currency joined by
        ' code and FECHAOP formatted with style 103 as dd/mm/yyyy. The supplier's surname and name
        ' are joined by a space. Because these are INNER JOINs, an order whose branch, type,
        ' supplier or currency row is missing returns no row.
        sql = "SELECT OP.CODORDENPROD, S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
         "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) " & _
         "AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, OP.NUMEROOP AS NUMERO, " & _
         "CONVERT(VARCHAR(10), OP.FECHAOP, 103) AS FECHA, P.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) " & _
         "AS NUMPROVEEDOR, RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE) AS PROVEEDOR, " & _
         "RTRIM(OP.OBSERVACION) AS OBSERVACION, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
         "RTRIM(M.DESMONEDA) AS DESMONEDA, OP.COTIZACION1, OP.COTIZACION2 FROM ORDENPRODCOCINADO OP " & _
         "INNER JOIN SUCURSAL S ON OP.CODSUCURSAL = S.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE T " & _
         "ON OP.CODCOMPROBANTE = T.CODCOMPROBANTE INNER JOIN PROVEEDOR P ON OP.CODPROVEEDOR = P.CODPROVEEDOR " & _
         "INNER JOIN MONEDA M ON OP.CODMONEDA = M.CODMONEDA WHERE OP.CODORDENPROD = " + CStr(codOrden) + ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion

    End Function

    ' FUNCION PARA DEVOLVER LOS PRODUCTOS DE LA ORDEN DE PRODUCCION 
    Function DsRecorrerProductos(ByVal codOrden As Long) As DataTable

        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        ' Product lines in entry order (CODLINEA), with the recipe number taken from
        ' PRODUCCIONRECETA; a missing COSTO reads as 0. A line whose recipe or product row is
        ' missing is left out.
        sql = "SELECT OD.CODRECETA, PR.NUMRECETA AS NUMRECETA , OD.CODPRODUCTO, OD.CANTIDAD, ISNULL(OD.COSTO, 0) AS COSTO, " & _
        "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
        "RTRIM(P.DESPRODUCTO) AS PRODUCTO " & _
        "FROM ORDENPRODCOCINADODET OD INNER JOIN PRODUCTOS P ON OD.CODPRODUCTO = P.CODPRODUCTO  " & _
        "INNER JOIN PRODUCCIONRECETA PR ON PR.CODRECETA = OD.CODRECETA " & _
        "WHERE OD.CODORDENPROD = " & CStr(codOrden) & " " & _
        "ORDER BY OD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto

    End Function

    ' FUNCION PARA DEVOLVER EL UN DETALLE EL DE MATERIAPRIMA.
    Function DsRecorrerMateriaPrima(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        ' Material lines stored for the order, in CODLINEA order. The aliases expose CODPRODUCTOMP
        ' as CODPRODUCTO and COSTO as COSTOPROMEDIO, which are the same column names
        ' DsMateriaPrima produces.
        sql = " SELECT MT.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " MT.CODPRODUCTOMP AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              " U.CODMEDIDA AS CODMEDIDA, RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, RTRIM(U.DESMEDIDA) AS DESMEDIDA, " & _
              " RTRIM(P.DESPRODUCTO) AS PRODUCTO, MT.CANTIDAD, ISNULL(MT.COSTO, 0) AS COSTOPROMEDIO " & _
              " FROM ORDENPRODCOCINADOMP MT INNER JOIN SUCURSAL S ON S.CODSUCURSAL = MT.CODSUCURSAL " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = MT.CODPRODUCTOMP " & _
              " INNER JOIN UNIDADMEDIDA U ON U.CODMEDIDA = P.CODMEDIDA " & _
              " WHERE CODORDENPROD = " + CStr(codOrden) + " " & _
              " ORDER BY MT.CODLINEA "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima
    End Function

    ' FUNCION PARA DEVOLVER EL UN DETALLE EL DE MATERIAPRIMA.
    Function DsMateriaPrima(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal codEmpresa As Long, ByVal cantidad As String, ByVal fecha As String, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long, ByVal CODRECETA As Long) As DataTable
        ' Builds the material list of one active recipe (ESTADO = 1) for one product and company.
        ' STOCK depends on the product's ACTUALIZARSTOCK value. With 0 it is the recipe quantity
        ' times @CANTIDAD, so 0.5 per unit times 4 units gives 2. With 1 it is the branch stock,
        ' and any other value leaves it NULL.
        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        ' The query is chosen by comparing text with Now.ToShortDateString. An equal string reads
        ' the current PRODUCTOSUCURSAL.CANTIDAD. Any other string asks DBO.FN_STOCK_SUCURSAL for
        ' stock at CAST(@FECHA AS DATETIME), passing CODPOLLITO and CODPOLLO along. Today's date
        ' written in another format therefore takes the dated branch.
        If fecha <> Now.ToShortDateString Then
            sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, P.CODMEDIDA, " & _
            "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
            "P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, P.CODMONEDA, " & _
            "M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
            "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) WHEN 1 THEN ISNULL(DBO.FN_STOCK_SUCURSAL(" & codigo_Sucursal & ", PFD.CODPRODUCTO, CAST(@FECHA AS DATETIME), " & CODPOLLITO & ", " & CODPOLLO & "), 0) END) AS STOCK " & _
            "FROM PRODUCCIONRECETA PF INNER JOIN " & _
            "PRODUCCIONRECETADET PFD ON PF.CODRECETA = PFD.CODRECETA INNER JOIN " & _
            "PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO INNER JOIN " & _
            "UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
            "WHERE PF.ESTADO = 1 AND PF.CODPRODUCTO = " + CStr(codigo_producto) + " " & _
            "AND PF.CODEMPRESA = " + CStr(codEmpresa) + " " & _
            "AND PF.CODRECETA =  " + CStr(CODRECETA) + "" & _
            "ORDER BY PFD.CODLINEA"
        Else
            'PARA EL DIA DE HOY
            sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, P.CODMEDIDA, " & _
         "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
         "P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, P.CODMONEDA, " & _
         "M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
         "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) WHEN 1 THEN ISNULL((SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODSUCURSAL = " & codigo_Sucursal & " AND PS.CODPRODUCTO = PFD.CODPRODUCTO), 0) END) AS STOCK " & _
         "FROM PRODUCCIONRECETA PF INNER JOIN " & _
         "PRODUCCIONRECETADET PFD ON PF.CODRECETA = PFD.CODRECETA INNER JOIN " & _
         "PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO INNER JOIN " & _
         "UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
         "WHERE PF.ESTADO = 1 AND PF.CODPRODUCTO = " + CStr(codigo_producto) + " " & _
         "AND PF.CODEMPRESA = " + CStr(codEmpresa) + " " & _
         "AND PF.CODRECETA =  " + CStr(CODRECETA) + "" & _
         "ORDER BY PFD.CODLINEA"

        End If

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            ' @CANTIDAD goes in as a string and is multiplied inside SQL, so it must be text that
            ' SQL Server can convert to a number.
            cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Clearing in Finally keeps @FECHA and @CANTIDAD off the shared command, whether the
            ' fill worked or not.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima
    End Function

    ' FUNCION PARA DEVOLVER EL UN DETALLE EL DE MATERIAPRIMA POR SUCURSAL.
    Function DsMateriaPrimaSucursal(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal fecha As String, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As DataTable

        ' Lists one product's stock in every branch whose CODSUCURSALPERTENECE is the given
        ' branch, lowest stored quantity first.
        ser.Abrir(sqlc)
        dtMateriaPrimaSucursal.Rows.Clear()

        sql = ""
        ' For any date other than today, the quantity comes from FN_STOCK_SUCURSAL at that date,
        ' branches are not filtered, and ORDER BY still sorts on the stored PS.CANTIDAD rather
        ' than the computed value. For today, only branches with stored quantity above 0 are
        ' listed.
        If fecha <> Now.ToShortDateString Then
            sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, ISNULL(DBO.FN_STOCK_SUCURSAL(PS.CODSUCURSAL, PS.CODPRODUCTO, CAST(@FECHA AS DATETIME), " & CODPOLLITO & ", " & CODPOLLO & "), 0) AS CANTIDAD " & _
           "FROM PRODUCTOSUCURSAL PS " & _
           "INNER JOIN SUCURSAL S ON " & _
           "S.CODSUCURSAL = PS.CODSUCURSAL " & _
           "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " " & _
           "AND PS.CODPRODUCTO = " & codigo_producto & " " & _
           "ORDER BY PS.CANTIDAD ASC"
        Else
            sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, PS.CANTIDAD " & _
            "FROM PRODUCTOSUCURSAL PS " & _
            "INNER JOIN SUCURSAL S ON " & _
            "S.CODSUCURSAL = PS.CODSUCURSAL " & _
            "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " " & _
            "AND PS.CODPRODUCTO = " & codigo_producto & " " & _
            "AND PS.CANTIDAD > 0 " & _
            "ORDER BY PS.CANTIDAD ASC"
        End If
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Only the dated query refers to @FECHA; it is added in both cases so one code path
            ' serves either query.
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrimaSucursal)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrimaSucursal

    End Function

    ' FUNCION PARA MODIFICAR UNA ORDENPROD
    Function Modificar(ByVal codorden As String, ByVal numero As String, ByVal codSucursal As Long, ByVal codSucursalPertenece As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal dtformula As DataTable) As Long

        ' Edits an order by rewriting CANTIDAD and COSTO on its product lines; the header,
        ' material lines and branch stock are left as they are. Returns the order code on commit
        ' and 0 after a failure.
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            For i = 0 To dtProductos.Rows.Count - 1
                cantidad = dtProductos.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtProductos.Rows(i).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' Lines are matched on order, product and recipe. A dtProductos row with no match
                ' updates nothing and raises no error, and two stored lines sharing product and
                ' recipe both receive the same values.
                sql = " UPDATE ORDENPRODCOCINADODET SET CANTIDAD = @CANTIDAD , COSTO = @COSTO  " & _
                      " WHERE CODORDENPROD = @CODORDEN AND CODPRODUCTO = @CODPRODUCTO " & _
                      " AND CODRECETA = @CODRECETA "
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                ' codorden is a String here and is sent as one; SQL Server converts it when
                ' comparing it with CODORDENPROD.
                cmd.Parameters.AddWithValue("@CODORDEN", codorden)
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CODRECETA", dtProductos.Rows(i).Item("CODRECETA"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' dtMateriaPrima only contributes its row count to this audit entry.
            auditoria.InsertarMovimiento("Orden de Producción de Cocinados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            ' The String code is converted back to the Long return type, so "57" comes back as 57.
            Return CStr(codorden)

        Catch ex As Exception

            Try
                ' Same rollback handling as Insertar: an early 0 when Rollback throws and a
                ' connection remains, otherwise the message box and 0.
                myTrans.Rollback("ModOrden")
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

End Class
