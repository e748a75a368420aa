' Records, reverses and reads back receipts of finished recipe products into a branch's stock,
' each line tied to a production order, using SQL Server through ADO.NET. Insertar and Eliminar
' open the shared connection, start a named transaction and run every statement through the one
' shared command, including the audit movement, then commit or roll back and close the connection
' in Finally. The read methods refill class-level DataTables on each call and return those same
' instances. VerificaCantidad and DevuelveCantidad compare a production order's quantity with what
' saved receipts already took, to validate or propose a quantity before Insertar. Quantities and
' costs arrive as text with '.' for thousands and ',' for decimals, and become invariant decimals
' before being sent as parameters.
Imports Funcion.Funcion
Imports BD.ABD

Public Class IngresoRecetaTerminada

    ''' <summary>
    ''' Used only for Descripcion_Tabla lookups that turn branch, voucher type and currency codes
    ''' into the texts passed to the audit log.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Opens and closes sqlc; every public method pairs Abrir with a Cerrar in its Finally block.
    ''' </summary>
    Dim ser As New BD.ABD

    ''' <summary>
    ''' Connection, command, transaction and reader are shared by all methods, so the command's
    ''' Parameters are cleared around each parameterized statement to keep one statement's values
    ''' out of the next.
    ''' </summary>
    Dim sqlc As New SqlClient.SqlConnection
    Dim cmd As New SqlClient.SqlCommand
    Dim myTrans As SqlClient.SqlTransaction
    Dim sql As String
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Hold the normalized text of the current detail line between the Replace steps and the parse.
    ''' </summary>
    Dim cantidad, costopromedio, costo As String
    ''' <summary>
    ''' Each read method clears the rows of its own table, fills it again and returns that same
    ''' instance, so a table returned earlier shows the new rows after the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtIngresoProducto As New DataTable("INGRESOPRODUCTO")
    Dim i, ii As Integer

    ''' <summary>
    ''' Float style with the invariant culture accepts a sign, '.' as decimal point and an exponent,
    ''' but no thousands separator, so callers first remove '.' and turn ',' into '.'. For example
    ''' "1.234,50" becomes "1234,50", then "1234.50", which parses to 1234.50; text that still holds
    ''' a comma throws.
    ''' </summary>
    Private Function ValorDecimal(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Saves one receipt and returns its new CODINGRESOPROTER, or 0 on any error. It inserts the
    ''' header, then the detail lines with product costs, then branch stock, then the audit row, all
    ''' in one transaction. codSucursal is stored on the receipt and stock, while
    ''' codSucursalPertenece only selects the DETPC numbering counter.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codSucursalPertenece As Long, _
    ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, _
    ByVal cotizacion2 As String, ByVal dtDetalle As DataTable, ByVal codigo_ip As String) As Long

        Dim numComprobante As String
        ser.Abrir(sqlc)
        ' The transaction name is repeated in the Rollback call in the Catch block.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarIngresoProducto")
        cmd.Connection = sqlc
        ' SqlClient rejects a command on a connection with a pending local transaction unless the
        ' command carries that transaction, so every statement below runs on this one command.
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' This batch runs as one command. @CODIGO is MAX+1, so the first receipt gets 1 and a
            ' code is never 0. @NUMERO starts at DETPC.ULTIMO+1 for this company, branch, IP and
            ' voucher type, or at 1 when ULTIMO is NULL or missing. The loop skips numbers already used by
            ' this voucher type, and ULTIMO is then set to the number taken. For example, with
            ' ULTIMO 41 and receipts 42 and 43 already present, 44 is used and ULTIMO becomes 44.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
                   "       @CONDICION INTEGER, " & vbCrLf & _
                   "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
                   "       @NUMERO INTEGER, " & vbCrLf & _
                   "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
                   "       SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESOPROTER), 0) + 1 FROM PRODRECETAINGRESOPROD WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
                   "       SET @CONDICION = 10 " & vbCrLf & _
                   "       SET @NUMERO = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D " & vbCrLf & _
                   "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                   "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
                   "       AND D.IP = @IP " & vbCrLf & _
                   "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
                   "       WHILE @CONDICION = 10 " & vbCrLf & _
                   vbTab & "    BEGIN " & vbCrLf & _
                   vbTab & vbTab & "    SELECT @EXISTE=ISNULL(MAX(CODINGRESOPROTER),0) " & vbCrLf & _
                   "           FROM PRODRECETAINGRESOPROD " & vbCrLf & _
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
                   "       INSERT INTO PRODRECETAINGRESOPROD(CODINGRESOPROTER, CODCOMPROBANTE, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & vbCrLf & _
                   "       CODPROVEEDOR, NUMCOMPROBANTE, CODMONEDA, COTIZACION1, COTIZACION2, FECHACOMPROBANTE, FECGRA) " & vbCrLf & _
                   "       VALUES (@CODIGO, " & codComprobante & ", " & codUsuario & ", " & vbCrLf & _
                   "       " & codEmpresa & ", " & codSucursal & ", " & codProveedor & ", " & vbCrLf & _
                   "       @NUMEROCOMPROBANTE, " & codMoneda & ", @COTIZACION1, @COTIZACION2, @FECHA, GETDATE()) " & vbCrLf & _
                   "       UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
                   "       WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                   "       AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & _
                   "        SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            ' The UPDLOCK, HOLDLOCK hint keeps the lock taken by the MAX read until commit, so a
            ' concurrent Insertar waits instead of computing the same @CODIGO. When DETPC has no
            ' row for the key, the closing UPDATE changes nothing and the next receipt again
            ' starts searching from 1.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing is sent as an empty string for @IP and @FECHA.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(cotizacion2))
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            ' The batch ends with one SELECT row carrying the new code and number; the detail
            ' lines need the code, so it is read before they run.
            dr = cmd.ExecuteReader()
            cmd.Parameters.Clear()
            If dr.HasRows Then
                dr.Read()
                Insertar = dr("CODIGO")
                numComprobante = dr("NUMERO")
                ' The reader has to be closed before the same connection runs another command.
                dr.Close()
            End If

            ' Inserts each line under the new header and moves the product's ULTIMOCOSTO into
            ' COSTOANTERIOR while setting ULTIMOCOSTO and COSTOPP to the line's cost. If one
            ' product appears on two lines with costs 5 and 7, it ends with ULTIMOCOSTO 7 and
            ' COSTOANTERIOR 5.
            For i = 0 To dtDetalle.Rows.Count - 1
                ' Grid values are local-format text; "1.500,25" ends as "1500.25" before
                ' ValorDecimal parses it.
                cantidad = dtDetalle.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = dtDetalle.Rows(i)("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                sql = ""
                ' The receipt code returned by the first batch is written straight into the
                ' statement as CODINGRESOPROTER.
                sql = " INSERT INTO PRODRECETAINGRESOPRODDET(CODLINEA, CODINGRESOPROTER, CODPRODUCTO, " & vbCrLf & _
                      "       CANTIDAD, COSTO, CODORDENPROD) " & vbCrLf & _
                      "       VALUES(@LIN, " & Insertar & ", @CODPRODUCTO, " & vbCrLf & _
                      "       @CANTIDAD, @COSTO, @CODORDEN) " & vbCrLf & _
                      "       " & vbCrLf & _
                      "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & vbCrLf & _
                      "       ULTIMOCOSTO = @COSTO, " & vbCrLf & _
                      "       COSTOPP = @COSTO " & vbCrLf & _
                      "       WHERE CODPRODUCTO = @CODPRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@LIN", dtDetalle.Rows(i)("LIN"))
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ValorDecimal(cantidad))
                cmd.Parameters.AddWithValue("@COSTO", ValorDecimal(costo))
                cmd.Parameters.AddWithValue("@CODORDEN", dtDetalle.Rows(i)("CODORDEN"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Month and Year parse fecha with the current culture; a fecha in March gives "01/3/"
            ' plus its year, with no leading zero, and this text is placed inside the SQL for
            ' ULTIMOINVENTARIO.
            Dim ulDiaMes As String = "01/" & Month(fecha) & "/" & Year(fecha)
            ' Runs after all detail lines are stored. Each line adds its quantity to the product's
            ' stock in codSucursal, creating the PRODUCTOSUCURSAL row with that quantity and
            ' STOCKINICIAL 0 when missing. With stock 10 and a line of "2,5" the stock becomes
            ' 12.5; a second line for the same product adds to the row the first one created.
            For i = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & vbCrLf & _
                      "       DECLARE @CODSUCURSAL NUMERIC(18) " & vbCrLf & _
                      "       SET @CODPRODUCTO = @PRODUCTO " & vbCrLf & _
                      "       SET @CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
                      "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & vbCrLf & _
                      "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & vbCrLf & _
                      "       BEGIN " & vbCrLf & _
                      "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO,  FECGRA )" & vbCrLf & _
                      "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @CANTIDAD, 0, '" & ulDiaMes & "' , GETDATE()) " & vbCrLf & _
                      "       END " & vbCrLf & _
                      "       ELSE " & vbCrLf & _
                      "       BEGIN " & vbCrLf & _
                      "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & vbCrLf & _
                      "           WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                      "       END "

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ValorDecimal(cantidad))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' The audit call receives cmd, so its row joins this transaction and an error inside
            ' it rolls back the whole receipt. The flag arguments here are 1, 0, 0, where Eliminar
            ' passes 0, 0, 1.
            auditoria.InsertarMovimiento("Ingreso de Productos Cocinados", _
                                            funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                            funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), _
                                            numComprobante & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, _
                                            cotizacion2, fecha, Now.ToShortDateString, "", 0, dtDetalle.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' Nothing becomes permanent until this commit, so a failure in any loop leaves no
            ' header, lines or stock change.
            myTrans.Commit()
        Catch ex As Exception
            Try
                ' If the rollback itself fails while the transaction still has a connection, 0 is
                ' returned without the message box; otherwise the error is shown and 0 is
                ' returned. Finally closes the connection on both paths.
                myTrans.Rollback("InsertarIngresoProducto")
            Catch
                If Not (myTrans.Connection Is Nothing) Then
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
    ''' Reverses a receipt: subtracts each given line's quantity from branch stock, deletes the
    ''' detail rows and then the header, logs the movement and commits. Returns True on success and
    ''' False on any error, without showing a message.
    ''' </summary>
    Public Function Eliminar(ByVal codIngreso As Long, ByVal numero As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codProveedor As Long, _
        ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
        ByVal dtDetalle As DataTable) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            ' The caller's dtDetalle drives the subtraction, not the lines stored in the database;
            ' the lowercase "cantidad" still finds the column because DataTable column lookup
            ' ignores case. Stock 12.5 with "2,5" becomes 10, and a product with no
            ' PRODUCTOSUCURSAL row in this branch is left unchanged.
            For i As Integer = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i)("cantidad")

                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                    "WHERE CODSUCURSAL = " & codSucursal & " " & _
                    "AND CODPRODUCTO = @CODPRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", ValorDecimal(cantidad))
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next i

            sql = ""
            ' Detail rows are removed before the header row they belong to.
            sql = "DELETE FROM PRODRECETAINGRESOPRODDET WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODRECETAINGRESOPROD WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Uses cmd, so the audit row commits or rolls back with the deletions.
            auditoria.InsertarMovimiento("Ingreso de Productos Cocinados", _
                                           funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                           funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), _
                                           numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, _
                                           cotizacion2, fecha, Now.ToShortDateString, "", 0, dtDetalle.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarIngresoProducto")
            Catch ex1 As SqlClient.SqlException
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Lists every receipt code of the company, in whatever order the server returns them. On error
    ''' the message is shown and the cleared table comes back empty or partly filled.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()
        sql = ""
        sql = "SELECT CODINGRESOPROTER FROM PRODRECETAINGRESOPROD WHERE CODEMPRESA = " & codEmpresa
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
    ''' Reads one receipt header with voucher type, branch, supplier and currency names, the date as
    ''' dd/mm/yyyy text (style 103) and both quotes. The INNER JOINs return no row when any of those
    ''' four referenced rows is missing.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""
        sql = "SELECT T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
            "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
            "S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
            "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, P.CODPROVEEDOR, " & _
            "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
            "RTRIM(RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE)) AS PROVEEDOR, " & _
            "PT.NUMCOMPROBANTE AS NUMERO, CONVERT(VARCHAR(10), PT.FECHACOMPROBANTE, 103) AS FECHACOMPROBANTE, " & _
            "M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, PT.COTIZACION1, " & _
            "PT.COTIZACION2 " & _
            "FROM PRODRECETAINGRESOPROD PT " & _
            "INNER JOIN TIPOCOMPROBANTE T ON PT.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            "INNER JOIN SUCURSAL S ON PT.CODSUCURSAL = S.CODSUCURSAL " & _
            "INNER JOIN PROVEEDOR P ON PT.CODPROVEEDOR = P.CODPROVEEDOR " & _
            "INNER JOIN MONEDA M ON PT.CODMONEDA = M.CODMONEDA " & _
            "WHERE PT.CODINGRESOPROTER = " & codIngresoProducto
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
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
    ''' Reads the receipt's lines with product data and the production order each came from. The
    ''' voucher type joined here is the order's, and NUMERO is the order's NUMEROOP.
    ''' </summary>
    Public Function DrRecorrerDetalle(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtIngresoProducto.Rows.Clear()
        sql = ""
        sql = "SELECT PI.CODINGRESOPROTER, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
            "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, PI.CANTIDAD, PI.COSTO, " & _
            "T.CODCOMPROBANTE AS CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
            "OPC.CODORDENPROD AS CODORDENPROD, RTRIM(OPC.NUMEROOP) AS NUMERO " & _
            "FROM PRODRECETAINGRESOPRODDET PI " & _
            "INNER JOIN PRODUCTOS P ON PI.CODPRODUCTO = P.CODPRODUCTO " & _
            "INNER JOIN ORDENPRODCOCINADO OPC ON PI.CODORDENPROD = OPC.CODORDENPROD " & _
            "INNER JOIN TIPOCOMPROBANTE T ON OPC.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            "WHERE PI.CODINGRESOPROTER = " & codIngresoProducto & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtIngresoProducto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtIngresoProducto
    End Function

    ''' <summary>
    ''' Checks a quantity about to be received for one product of a production order. estado is set
    ''' to 0 when accepted and 1 when rejected, and the returned message is "0" when accepted. Only
    ''' receipt lines already saved count as received. With 100 ordered and 60 received, 40 passes
    ''' and 40.5 is rejected; with nothing received, anything above the ordered amount is rejected,
    ''' and an order with no line for the product is always rejected.
    ''' </summary>
    Public Function VerificaCantidad(ByVal codOrdenProduccion As Long, ByVal codProducto As Long, ByVal cantidad As String, ByRef estado As Integer) As String

        ' Same local-to-invariant conversion as in Insertar, applied before ValorDecimal.
        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")

        Dim mensaje As String

        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPROD AS NUMERIC(18), " & _
                    vbTab & "    @CODPRODUCTO AS NUMERIC(18), " & _
                    vbTab & "    @CANTIDADORDEN AS NUMERIC(18,5), " & _
                    vbTab & "    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
                    vbTab & "    @CANTIDADINGRESADA AS NUMERIC(18,5), " & _
                    "       @ESTADO AS TINYINT, " & _
                    vbTab & "    @MENSAJE AS VARCHAR(100) " & _
                    "        SET @CODORDENPROD = " & codOrdenProduccion & " " & _
                    "       SET @CODPRODUCTO = " & codProducto & " " & _
                    "       SET @CANTIDADINGRESADA = @CANTIDAD " & _
                    "       SET @MENSAJE = '0'" & _
                    "        SET @ESTADO = 0  " & _
                    vbTab & vbTab & "SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODCOCINADODET " & _
                    vbTab & vbTab & "WHERE CODORDENPROD = @CODORDENPROD " & _
                    vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
                    vbTab & vbTab & "SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODRECETAINGRESOPRODDET " & _
                    vbTab & vbTab & "WHERE CODORDENPROD = @CODORDENPROD " & _
                    vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0) " & _
                    "        IF @CANTIDADORDEN = 0" & _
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
            cmd.Parameters.AddWithValue("@CANTIDAD", ValorDecimal(cantidad))
            dr = cmd.ExecuteReader
            cmd.Parameters.Clear()
            ' The batch returns exactly one row, so the loop reads it once.
            While dr.Read = True
                mensaje = dr("MENSAJE")
                estado = dr("ESTADO")
            End While
            ' On error the message box is shown, Nothing is returned and estado keeps the caller's
            ' value.
            Return mensaje
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' The reader is closed here before Cerrar, on both success and error paths.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            ser.Cerrar(sqlc)
        End Try
        Return mensaje
    End Function

    ''' <summary>
    ''' Returns the quantity still to be received: the ordered quantity minus the sum of saved
    ''' receipt lines for that order and product, or 0 when the order has no line for it. With 100
    ''' ordered and 60 received it returns 40; if saved receipts exceed the order the result is
    ''' negative.
    ''' </summary>
    Public Function DevuelveCantidad(ByVal codOrdenProduccion As Long, ByVal codProducto As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPROD AS NUMERIC(18), " & _
                    vbTab & "    @CODPRODUCTO AS NUMERIC(18), " & _
                    vbTab & "    @CANTIDADORDEN AS NUMERIC(18,5), " & _
                    vbTab & "    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
                    vbTab & "    @CANTIDAD AS NUMERIC(18,5)" & _
                    "        SET @CODORDENPROD = " & codOrdenProduccion & " " & _
                    "       SET @CODPRODUCTO = " & codProducto & " " & _
                    " " & vbTab & vbTab & "SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODCOCINADODET " & _
                    vbTab & vbTab & "WHERE CODORDENPROD = @CODORDENPROD " & _
                    vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
                    vbTab & vbTab & "SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODRECETAINGRESOPRODDET " & _
                    vbTab & vbTab & "WHERE CODORDENPROD = @CODORDENPROD " & _
                    vbTab & vbTab & "AND CODPRODUCTO = @CODPRODUCTO), 0) " & _
                    "        IF @CANTIDADORDEN = 0" & _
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
            dr = cmd.ExecuteReader
            ' The batch always ends with a single SELECT, so the Else branch is a fallback for an
            ' empty result.
            If dr.HasRows = True Then
                While dr.Read = True
                    DevuelveCantidad = dr("CANTIDAD")
                End While
            Else
                DevuelveCantidad = 0
            End If
            Return DevuelveCantidad
        Catch ex As Exception
            ' After showing the error, control passes through Finally and the method returns 0.
            MsgBox(ex.ToString)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function

End Class
