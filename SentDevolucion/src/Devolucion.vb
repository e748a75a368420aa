' Records, reverses and looks up customer returns in SQL Server, keeping branch stock in
' PRODUCTOSUCURSAL in step with them. insertar writes a DEVOLUCION header with the next free
' return number, then one DEVOLUCIONDETALLE row per line, adding each returned quantity to stock;
' eliminar subtracts those quantities and deletes detail and header. Both run inside one
' transaction and log an audit movement through the same command before committing. Every method
' shares the one connection, command, reader, adapter and SQL text held in fields, so one call
' must finish before the next begins. The lookup methods refill and return the same DataTable
' instances each time.
Imports System.Data.SqlClient

Public Class Devolucion

    ''' <summary>
    ''' The DataTable fields are reused by every call of their method: rows are cleared and
    ''' refilled, so a caller still holding an earlier result sees its rows replaced.
    ''' </summary>
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand

    Private myTrans As SqlTransaction
    Private sql As String
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtDetalle As New DataTable("DETALLE")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtPrioridad As New DataTable("PRIORIDAD")
    Private dt As New DataTable

    ''' <summary>
    ''' Only creates an empty command and connection; each method opens the connection through ser
    ''' and points cmd at it before running SQL.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    'Inserta en 3 partes cabecera
    Public Function insertar(ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long _
    , ByVal codigo_sucursal As Integer, ByVal codigo_cliente As Long, ByVal codigo_comprobante As Integer _
    , ByVal numero_Devolucion As String, ByVal fecha_Devolucion As Date, ByVal cotizacion1 As String _
    , ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String _
    , ByVal total_Devolucion As String, ByVal total_descuento As String, _
     ByVal codventas As String, ByVal porcendescuento As String, _
    ByVal detalles As DataTable, ByVal codigo_ip As String, ByVal codvendedor As Long) As Long


        ' Header and detail totals arrive as text and are stored through parameters; on any error
        ' the transaction is rolled back and 0 is returned instead of the new CODDEVOLUCION.
        Dim cantidad As String
        Dim costo As String
        Dim linea As Integer
        Dim codigo As Long
        Dim preciobruto, preciolista, precioneto, costo_ultimo As String
        Dim ivas, descuentos, comisiones As String


        ser.Abrir(sqlc)
        ' BeginTransaction needs the connection already open; the name given here is the one
        ' passed to Rollback in the Catch block.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarDevoluciones")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' codventas must be numeric text, since CDbl runs before the Try; "0" means the return has
        ' no linked sale and CODVENTA is stored as NULL, any other value is passed as given.
        Dim venta As Object = codventas
        If CDbl(codventas) = 0 Then
            venta = DBNull.Value
        End If

        Try

            sql = ""
            ' One batch does the whole header: @CODIGO is MAX(CODDEVOLUCION)+1 (1 on an empty
            ' table), and the return number starts at DETPC.ULTIMO+1 for this company, branch, IP
            ' and voucher type, or 1 if there is no DETPC row. The WHILE loop then steps past
            ' numbers already used by this voucher type; e.g. ULTIMO = 7 with returns 8 and 9
            ' already present gives 10. ULTIMO is then set to the number used, and the batch ends
            ' by selecting @CODIGO.
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODDEVOLUCION), 0) + 1 FROM DEVOLUCION) " & _
                  "SET  @CONDICION = 10 SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D " & _
                    "WHERE D.CODEMPRESA = " & codigo_empresa & " AND D.CODSUCURSAL = " & codigo_sucursal & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & codigo_comprobante & "), 1) " & _
                    "WHILE @CONDICION = 10 " & _
                    "	BEGIN " & _
                    "		SELECT @EXISTE=ISNULL(MAX(CODDEVOLUCION),0) FROM DEVOLUCION " & _
                    "       WHERE NUMDEVOLUCION = @NUMORDEN AND CODCOMPROBANTE = " & codigo_comprobante & " " & _
                    "		IF @EXISTE = 0 " & _
                    "			BEGIN " & _
                    "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                    "				SET @CONDICION=20 " & _
                    "			END " & _
                    "		ELSE " & _
                    "			BEGIN " & _
                    "				SET @NUMORDEN = @NUMORDEN + 1 " & _
                    "			END " & _
                    "		END " & _
                    "INSERT INTO DEVOLUCION(CODDEVOLUCION, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCLIENTE, CODCOMPROBANTE, NUMDEVOLUCION, FECHADEVOLUCION, CODVENTA, COTIZACION1, COTIZACION2, TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALDEVOLUCION, TOTALDESCUENTO, PORCENTAJEDESCUENTO, FECGRA, CODVENDEDOR) " & _
                    " VALUES (@CODIGO, " & codigo_moneda & ", " & codigo_usuario & ", " & codigo_empresa & ", " & codigo_sucursal & ", " & codigo_cliente & _
                    ", " & codigo_comprobante & ", @NUMEROCOMPROBANTE, @FECHADEVOLUCION, @CODVENTA, @COTIZACION1, @COTIZACION2, @TOTALEXENTA, @TOTALGRAVADA" & _
                    ", @TOTALIVA, @TOTALDEVOLUCION, @TOTALDESCUENTO, @PORCENTAJEDESCUENTO,GETDATE(), " & _
                    codvendedor & ")" & _
                    "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE WHERE IP = @IP" & _
                    " AND CODEMPRESA = " & codigo_empresa & _
                    " AND CODSUCURSAL = " & codigo_sucursal & _
                    " AND CODCOMPROBANTE = " & codigo_comprobante & _
                    " SELECT @CODIGO AS CODIGO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A missing IP is sent as an empty string, so the DETPC lookup and update match rows
            ' whose IP is empty rather than comparing with NULL.
            cmd.Parameters.AddWithValue("@IP", IIf(codigo_ip Is Nothing, "", codigo_ip))
            cmd.Parameters.AddWithValue("@FECHADEVOLUCION", fecha_Devolucion)
            cmd.Parameters.AddWithValue("@CODVENTA", venta)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.Parameters.AddWithValue("@TOTALEXENTA", total_exenta)
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", total_gravada)
            cmd.Parameters.AddWithValue("@TOTALIVA", total_iva)
            cmd.Parameters.AddWithValue("@TOTALDEVOLUCION", total_Devolucion)
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", total_descuento)
            cmd.Parameters.AddWithValue("@PORCENTAJEDESCUENTO", porcendescuento)
            cmd.Parameters.AddWithValue("@NUMERODEVOLUCION", numero_Devolucion)
            ' The final SELECT yields one row holding the new key; if none comes back codigo stays
            ' 0 and the detail rows would be written against 0.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                codigo = CLng(dr("CODIGO"))
                ' The reader must be closed before the same command runs again on this connection
                ' in the detail loop.
                dr.Close()
            End If
            cmd.Parameters.Clear()
            sql = ""

            ' Each detail value is turned from a formatted number into SQL decimal text by
            ' dropping dots and making the comma the decimal point, e.g. "1.234,50" becomes
            ' "1234,50" then "1234.50"; the input must use comma decimals or the value changes.
            For i As Integer = 0 To detalles.Rows.Count - 1

                cantidad = detalles.Rows(i)("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                preciobruto = detalles.Rows(i)("precioventabruto")
                preciobruto = preciobruto.Replace(".", "")
                preciobruto = preciobruto.Replace(",", ".")
                precioneto = detalles.Rows(i)("precioventaneto")
                precioneto = precioneto.Replace(".", "")
                precioneto = precioneto.Replace(",", ".")
                preciolista = detalles.Rows(i)("precioventalista")
                preciolista = preciolista.Replace(".", "")
                preciolista = preciolista.Replace(",", ".")
                costo = detalles.Rows(i)("costopromedio")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                costo_ultimo = detalles.Rows(i)("ultimocosto")
                costo_ultimo = costo_ultimo.Replace(".", "")
                costo_ultimo = costo_ultimo.Replace(",", ".")
                ivas = detalles.Rows(i)("poriva")
                ivas = ivas.Replace(".", "")
                ivas = ivas.Replace(",", ".")
                descuentos = detalles.Rows(i)("pordesc")
                descuentos = descuentos.Replace(".", "")
                descuentos = descuentos.Replace(",", ".")
                comisiones = detalles.Rows(i)("porcencomi")
                comisiones = comisiones.Replace(".", "")
                comisiones = comisiones.Replace(",", ".")

                sql = ""
                ' Per line: the detail row is inserted with LINEANUMERO equal to the zero-based
                ' row index, which DsRecorrerDetalle later orders by. Stock for the product in
                ' this branch is then raised by the returned quantity, or a new PRODUCTOSUCURSAL
                ' row is created holding that quantity, STOCKINICIAL 0 and the return date as
                ' ULTIMOINVENTARIO.
                sql = "DECLARE @CODPRODUCTO NUMERIC(18), @CODSUCURSAL NUMERIC(18) " & vbCrLf
                sql = sql & "INSERT INTO DEVOLUCIONDETALLE(CODPRODUCTO, CODDEVOLUCION, CANTIDADDEVUELTA, PRECIOBRUTO, PRECIONETO, COSTOPROMEDIO, COSTOULTIMO, IVA, [DESC], LINEANUMERO) VALUES (@PRODUCTO, " & codigo & ", @CANTIDAD, " & _
                "@PRECIOBRUTO, @PRECIONETO, @COSTOPROMEDIO" & _
                ", @COSTOULTIMO, @IVA, @DESCUENTO, " & i & ")" & _
                " SET @CODPRODUCTO = @PRODUCTO " & vbCrLf & _
                "SET @CODSUCURSAL = " & codigo_sucursal & " " & vbCrLf & _
                "IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & vbCrLf & _
                "BEGIN" & _
                "    UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD" & _
                "    WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL" & _
                " END " & vbCrLf & _
              "ELSE" & _
              " BEGIN" & _
              "    INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD," & _
              "    STOCKINICIAL,ULTIMOINVENTARIO,FECGRA)" & _
              "    VALUES(@CODPRODUCTO,@CODSUCURSAL,@CANTIDAD," & _
              " 0, @FECHADEVOLUCION, GETDATE())" & _
              " END " & vbCrLf
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The product code is taken from the row as is, not reformatted like the numeric
                ' columns.
                cmd.Parameters.AddWithValue("@PRODUCTO", detalles.Rows(i)("Codproducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@PRECIOBRUTO", preciobruto)
                cmd.Parameters.AddWithValue("@PRECIONETO", precioneto)
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", costo)
                cmd.Parameters.AddWithValue("@COSTOULTIMO", costo_ultimo)
                cmd.Parameters.AddWithValue("@IVA", ivas)
                cmd.Parameters.AddWithValue("@DESCUENTO", descuentos)
                cmd.Parameters.AddWithValue("@FECHADEVOLUCION", fecha_Devolucion)
                cmd.ExecuteNonQuery()

            Next
            cmd.Parameters.Clear()
            ' The audit call receives cmd, which still carries the open connection and
            ' transaction, so its work is inside the same commit or rollback; insertar passes 1,
            ' 0, 0 where eliminar passes 0, 0, 1.
            With auditoria
                .InsertarMovimiento("Devolución", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa) _
                , funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & " " _
                , numero_Devolucion & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa) _
                , cotizacion1, cotizacion2, fecha_Devolucion _
                , Now.ToShortDateString, "", total_Devolucion, detalles.Rows.Count, 1, 0, 0, codigo_usuario, codigo_empresa, cmd)
            End With

            ' Commit comes only after header, every detail and the audit; any exception before it
            ' undoes all of them.
            myTrans.Commit()
            insertar = codigo
        Catch ex As Exception
            MsgBox(ex.ToString)
            myTrans.Rollback("InsertarDevoluciones")
            insertar = 0
        Finally
            sqlc.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Stock is reversed from the detalles table the caller passes, not from DEVOLUCIONDETALLE, so
    ''' it must hold the same products and quantities that were recorded. Returns False on any
    ''' error, after rolling back, without a message.
    ''' </summary>
    Public Function eliminar(ByVal cod_Devolucion As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_moneda As Long, ByVal codigo_comprobante As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fecha_devolucion As String, ByVal total_devolucion As String, ByVal numdevolucion As String) As Boolean
        Dim cantidad As String
        ser.Abrir(sqlc)
        Dim trans As SqlTransaction = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarDevolucion")
        cmd.Connection = sqlc
        cmd.Transaction = trans
        Try

            'Actualiza la cantidad que trajeron
            For i As Integer = 0 To detalles.Rows.Count - 1
                ' Same dot/comma conversion as in insertar, so "12,5" subtracts 12.5 units.
                cantidad = detalles.Rows(i)("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                ' Only existing PRODUCTOSUCURSAL rows are updated; a product with no row for this
                ' branch is skipped silently.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD WHERE CODSUCURSAL = " & codigo_sucursal & " AND CODPRODUCTO = @PRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@PRODUCTO", detalles.Rows(i)("Codproducto"))
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            sql = ""
            'Elimina detalles de la Devolucion
            sql = "DELETE FROM DEVOLUCIONDETALLE WHERE CODDEVOLUCION = " & cod_Devolucion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            'Elimina la cabecera de la Devolucion
            sql = "DELETE FROM DEVOLUCION WHERE CODDEVOLUCION = " & cod_Devolucion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            With auditoria
                .InsertarMovimiento("Devolución", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa) _
                , funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & " " _
                , numdevolucion, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa) _
                , cotizacion1, cotizacion2, fecha_devolucion _
                , Now.ToShortDateString, "", total_devolucion, detalles.Rows.Count, 0, 0, 1, codigo_usuario, codigo_empresa, cmd)
            End With


            trans.Commit()
            eliminar = True
        Catch ex As Exception
            trans.Rollback("EliminarDevolucion")
            eliminar = False
        Finally
            sqlc.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function


    ''' <summary>
    ''' Lists every return key of one company; errors are swallowed, so a failure returns an empty
    ''' table.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            sql = "SELECT CODDEVOLUCION AS CODDEVOLUCION FROM DEVOLUCION WHERE CODEMPRESA = " & codigo_empresa & ""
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

    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            ' Header of one return with descriptive names joined in; dates come back as dd/mm/yyyy
            ' text (style 103). Branch, voucher type, client, vendor and currency are inner joins,
            ' so a return missing any of them yields no row. The sale is a left join, so a return
            ' without a sale gets CODVENTA 0 and empty sale texts.
            sql = " SELECT D.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
                  " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                  " D.CODCOMPROBANTE, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE)AS DESCOMPROBANTE, " & _
                  " D.NUMDEVOLUCION, CONVERT(VARCHAR(10), D.FECGRA, 103) AS FECGRA, " & _
                  " CONVERT(VARCHAR(10), D.FECHADEVOLUCION, 103) AS FECHADEVOLUCION, " & _
                  " D.CODCLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, (RTRIM(CL.APELLIDO)+' ' + RTRIM(CL.NOMBRE)) AS NOMBRECLIENTE, " & _
                  " D.CODVENDEDOR, RTRIM(VN.NUMVENDEDOR) AS NUMVENDEDOR, RTRIM(VN.DESVENDEDOR) AS DESVENDEDOR, " & _
                  " D.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                  " D.TOTALEXENTA, D.TOTALGRAVADA, D.TOTALIVA, D.TOTALDESCUENTO, D.TOTALDEVOLUCION, " & _
                  " D.COTIZACION1, D.COTIZACION2, " & _
                  " ISNULL(D.CODVENTA, 0) AS CODVENTA, " & _
                  " ISNULL(T.CODCOMPROBANTE, 0) AS CODCOMPROBANTEVENTA, " & _
                  " ISNULL(RTRIM(T.NUMTIPOCOMPRO), '') AS NUMCOMPROBANTEVENTA, " & _
                  " ISNULL(RTRIM(T.DESCOMPROBANTE), '') AS DESCOMPROBANTEVENTA, " & _
                  " ISNULL(RTRIM(V.NUMVENTA), '') AS NUMVENTA " & _
                  " FROM DEVOLUCION D INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & _
                  " INNER JOIN TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                  " INNER JOIN CLIENTES CL ON D.CODCLIENTE = CL.CODCLIENTE " & _
                  " INNER JOIN VENDEDOR VN ON D.CODVENDEDOR = VN.CODVENDEDOR " & _
                  " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " & _
                  " LEFT OUTER JOIN VENTAS V ON D.CODVENTA = V.CODVENTA " & _
                  " LEFT OUTER JOIN TIPOCOMPROBANTE T ON V.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                  " WHERE D.CODDEVOLUCION = " & codigo_de_busqueda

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


    ''' <summary>
    ''' Lines of one return in their original order by LINEANUMERO, with product, VAT coefficient
    ''' and the client's exempt flag (0 when NULL); a product without a matching IVA row drops its
    ''' line.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo_Devolucion As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""
        sql = "SELECT D.CODDEVOLUCION, D.CODPRODUCTO, D.CANTIDADDEVUELTA, " & _
              "ISNULL(D.COSTOPROMEDIO,0) AS COSTOPROMEDIO, D.PRECIOBRUTO, D.PRECIONETO, D.IVA, D.[DESC], D.COSTOULTIMO, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA, P.CODLINEA AS CODLINEA, " & _
              "I.COHEFICIENTE AS COHEFICIENTE, " & _
              " ISNULL(CL.CLIENTEEXENTO,0) AS CLIENTEEXENTO" & _
              " FROM DEVOLUCIONDETALLE D INNER JOIN PRODUCTOS P ON D.CODPRODUCTO = P.CODPRODUCTO" & _
              " INNER JOIN IVA I ON P.CODIVA = I.CODIVA" & _
              " INNER JOIN DEVOLUCION DD ON DD.CODDEVOLUCION = D.CODDEVOLUCION" & _
              " INNER JOIN CLIENTES CL ON DD.CODCLIENTE = CL.CODCLIENTE" & _
              " WHERE D.CODDEVOLUCION = " & codigo_Devolucion & _
              " ORDER BY D.LINEANUMERO "
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function


    ''' <summary>
    ''' Product data for pricing; the inner join with DESCUENTOPRODUCTO means a product whose
    ''' discount code has no row returns an empty table, as do swallowed errors.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, PORCENTAJEDESCUENTO, COSTOANTERIOR, ULTIMOCOSTO, " & _
                "ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA, I.COHEFICIENTE " & _
                "FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
                "INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
                "WHERE CODPRODUCTO = " & codigoProducto & " "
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

    'Retorna un datatable para ordenar 
    Public Function OrdenPrioridad(ByVal campo_Cod As String, ByVal campo_Num As String, ByVal campo_Des As String, ByVal nombre_tabla As String, ByVal valor_empresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtPrioridad.Rows.Clear()
        sql = ""
        sql = "SELECT " & campo_Cod & " , RTRIM(" & campo_Num & ") AS " & campo_Num & " , RTRIM(" & campo_Des & ") AS  " & campo_Des & _
                "  FROM " & nombre_tabla & _
                "  WHERE CODEMPRESA = " & valor_empresa & _
                "  AND ORDEN = 1"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtPrioridad)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtPrioridad
    End Function

    Public Function drfacpag(ByVal codigo_Devolucion As Long) As SqlDataReader
        Dim datareader As SqlDataReader
        Return datareader
    End Function

    ''' <summary>
    ''' Total quantity of one product already returned against one sale, across all its returns.
    ''' </summary>
    Public Function cantidad_devuelta(ByVal codVenta As Long, ByVal codproducto As Long) As Decimal
        Dim cantidadDevuelta As Decimal
        ser.Abrir(sqlc)
        sql = ""
        ' SUM always yields one row; with no matching lines the value is NULL, CDec throws, the
        ' empty Catch swallows it and the final Return 0 runs.
        sql = "SELECT SUM(DD.CANTIDADDEVUELTA) AS CANTIDADDEVUELTA" & _
            " FROM DEVOLUCION D INNER JOIN DEVOLUCIONDETALLE DD" & _
            " ON D.CODDEVOLUCION = DD.CODDEVOLUCION" & _
            " WHERE D.CODVENTA = " & codVenta & " AND DD.CODPRODUCTO = " & codproducto & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            If dr.HasRows Then
                While dr.Read()
                    cantidadDevuelta = CDec(dr("CANTIDADDEVUELTA"))
                    Return cantidadDevuelta
                End While
            End If
        Catch
        Finally
            dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Outstanding balance of one sale: each unpaid installment balance times the sale's
    ''' COTIZACION1, summed.
    ''' </summary>
    Function SaldoFactura(ByVal codigo As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT SUM(FA.SALDOCUOTA * V.COTIZACION1) AS SALDOFACTURA " & _
              " FROM FACTURACOBRAR FA INNER JOIN VENTAS V ON FA.CODVENTA = V.CODVENTA " & _
              " WHERE FA.SALDOCUOTA <> 0 " & _
              " AND FA.CODVENTA = " & codigo

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            While dr.Read()
                ' With no unpaid installments SUM is NULL, CDec throws and the Catch returns 0.
                Return CDec(dr("SALDOFACTURA"))
            End While

        Catch ex As Exception
            Return 0
        Finally
            dr.Close()
            ser.Cerrar(sqlc)
        End Try
        ' Return Nothing on a Decimal gives 0.
        Return Nothing
    End Function

    ''' <summary>
    ''' Client balance due up to a date: promissory notes times their own rate plus positive invoice
    ''' installment balances times the sale rate, each part wrapped in ISNULL so the total is 0
    ''' rather than NULL when nothing matches.
    ''' </summary>
    Function SaldoCliente(ByVal codCliente As Long, ByVal hastaFecha As String) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT ISNULL((SELECT SUM(P.SALDOPAGARE * P.COTIZACION1) AS SALDOPAGARE " & _
              " FROM PAGARE P " & _
              " WHERE P.CODCLIENTE = " & codCliente & " AND P.FECHAVCTO <= @HASTAFECHA), 0) " & _
              " +  ISNULL((SELECT SUM(FC.SALDOCUOTA * V.COTIZACION1) AS SALDOFACTURA " & _
              " FROM FACTURACOBRAR FC INNER JOIN VENTAS V ON FC.CODVENTA = V.CODVENTA " & _
              " WHERE SALDOCUOTA > 0 " & _
              " AND V.CODCLIENTE = " & codCliente & " AND FC.FECHAVCTO <= @HASTAFECHA), 0) " & _
              " AS SALDOCLIENTE "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' The date goes as text and SQL Server converts it when comparing with FECHAVCTO, so
            ' its format must be one the server reads.
            cmd.Parameters.AddWithValue("@HASTAFECHA", IIf(hastaFecha Is Nothing, "", hastaFecha))
            dr = cmd.ExecuteReader()
            While dr.Read()
                Return CDec(dr("SALDOCLIENTE"))
            End While
            Return 0
        Catch ex As Exception
            ' After the message the method falls through to Return Nothing, so errors yield 0.
            MsgBox(ex.ToString)
        Finally
            ' Parameters are cleared here so @HASTAFECHA does not stay on the shared command for
            ' the next call.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return Nothing
    End Function

End Class
