''' <summary>
''' Records, deletes and reads purchase returns (a DEVOLUCIONCOMPRA header plus
''' DEVOLUCIONCOMPRADETALLE lines) in SQL Server, moving branch stock in PRODUCTOSUCURSAL and
''' writing an audit movement. Every method shares one connection, command, reader and adapter held
''' in fields, so calls on one instance must not overlap. Each method opens the connection with
''' ser.Abrir and releases it with ser.Cerrar. insertar and eliminar run all their steps inside one
''' transaction, so the header, lines, stock change and audit entry commit or roll back together.
''' The read methods clear and refill the same field DataTables and return them, so a later call
''' replaces rows a caller may still hold.
''' </summary>
Public Class DevolucionCompra
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    Dim cmd As New SqlClient.SqlCommand
    Dim sqlc As New SqlClient.SqlConnection
    ''' <summary>
    ''' Used only by insertar; eliminar keeps its own local transaction.
    ''' </summary>
    Dim myTrans As SqlClient.SqlTransaction
    Dim sql As String
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' These tables live as long as the instance and are returned by reference, so their rows are
    ''' replaced on each call to the matching read method.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtPrioridad As New DataTable("PRIORIDAD")
    Dim dt As New DataTable

#Region "Insertar"
    ''' <summary>
    ''' Returns the new CODDEVOLUCION, or 0 after showing the error and rolling back. The header
    ''' amounts (cotizaciones, totals, discount) go straight to ValorNumerico, so they must already
    ''' use a point as the decimal mark. The detail columns are instead converted from comma format
    ''' inside the loop. A codcompra of "0" stores NULL as the linked purchase.
    ''' </summary>
    Public Function insertar(ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Integer, _
                             ByVal codigo_proveedor As Long, ByVal codigo_comprobante As Integer, ByVal numero_Devolucion As String, ByVal fecha_Devolucion As Date, ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, _
                             ByVal total_Devolucion As String, ByVal total_descuento As String, ByVal codcompra As String, ByVal porcendescuento As String, ByVal detalles As DataTable, _
                             ByVal codigo_ip As String) As Long

        ser.Abrir(sqlc)

        ' The transaction is named so that Rollback in the Catch can refer to the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarDevoluciones")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' The string is compared with 0 numerically, so "0" becomes the marker "Null", which is
        ' turned into DBNull.Value when @CODCOMPRA is bound.
        If codcompra = 0 Then
            codcompra = "Null"
        End If

        Try
            sql = ""
            ' One batch does all the header work. It takes the highest existing code plus one (1
            ' on an empty table; 42 if the maximum is 41) and inserts the header with FECGRA from
            ' the server clock. It then sets DETPC.ULTIMO to the return number on the rows for
            ' this IP, company, branch and voucher type. Finally it selects the code, so
            ' ExecuteReader gets it back.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODDEVOLUCION), 0) + 1 FROM DEVOLUCIONCOMPRA) " & _
                  "INSERT INTO DEVOLUCIONCOMPRA(CODDEVOLUCION, CODMONEDA, CODUSUARIO, " & _
                  "CODEMPRESA, CODSUCURSAL, CODPROVEEDOR, CODCOMPROBANTE, NUMDEVOLUCION, " & _
                  "FECHADEVOLUCION, CODCOMPRA, COTIZACION1, COTIZACION2, TOTALEXENTA, " & _
                  "TOTALGRAVADA, TOTALIVA, TOTALDEVOLUCION, TOTALDESCUENTO, PORCENTAJEDESCUENTO, " & _
                  "FECGRA) " & _
                  " VALUES " & _
                  "(@CODIGO, " & codigo_moneda & ", " & codigo_usuario & ", " & codigo_empresa & ", " & _
                       codigo_sucursal & ", " & codigo_proveedor & ", " & codigo_comprobante & ", " & _
                       "@NUMDEVOLUCION, @FECHADEVOLUCION, @CODCOMPRA, @COTIZACION1, " & _
                       "@COTIZACION2, @TOTALEXENTA, @TOTALGRAVADA, " & _
                       "@TOTALIVA, @TOTALDEVOLUCION, @TOTALDESCUENTO, @PORCENDESCUENTO,GETDATE())" & _
                       "UPDATE DETPC SET ULTIMO =  @NUMDEVOLUCION" & _
                  " WHERE IP = @IP AND CODEMPRESA = " & codigo_empresa & _
                  " AND CODSUCURSAL = " & codigo_sucursal & _
                  " AND CODCOMPROBANTE = " & codigo_comprobante & _
                  " SELECT @CODIGO AS CODIGO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If(x, "") replaces Nothing with an empty string so the parameter always has a value.
            cmd.Parameters.AddWithValue("@NUMDEVOLUCION", If(numero_Devolucion, ""))
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@FECHADEVOLUCION", fecha_Devolucion)
            If codcompra = "Null" Then
                cmd.Parameters.AddWithValue("@CODCOMPRA", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@CODCOMPRA", ValorNumerico(codcompra))
            End If
            cmd.Parameters.AddWithValue("@COTIZACION1", ValorNumerico(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", ValorNumerico(cotizacion2))
            cmd.Parameters.AddWithValue("@TOTALEXENTA", ValorNumerico(total_exenta))
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", ValorNumerico(total_gravada))
            cmd.Parameters.AddWithValue("@TOTALIVA", ValorNumerico(total_iva))
            cmd.Parameters.AddWithValue("@TOTALDEVOLUCION", ValorNumerico(total_Devolucion))
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", ValorNumerico(total_descuento))
            cmd.Parameters.AddWithValue("@PORCENDESCUENTO", ValorNumerico(porcendescuento))

            ' The reader is closed after the code is read, before the detail commands reuse the
            ' same connection.
            dr = cmd.ExecuteReader

            If dr.HasRows Then
                dr.Read()
                insertar = dr("CODIGO")
                dr.Close()
            End If

            cmd.Parameters.Clear()
            sql = ""


            ' Each row produces one batch that inserts the line with LINEANUMERO set to the
            ' zero-based row index. That index later fixes the order in DsRecorrerDetalle. The
            ' same batch also takes the quantity out of the branch's stock.
            For i As Integer = 0 To detalles.Rows.Count - 1 Step 1
                Dim cantidad, costobruto, costoneto, costopromedio, ultimocosto, iva, descuento, porcencomisiones As String
                ' Thousand dots are removed before the comma becomes a point: "1.234,50" becomes
                ' "1234,50" and then "1234.50", which parses to 1234.50. Swapping the two steps
                ' would also delete the new decimal point.
                cantidad = detalles.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costobruto = detalles.Rows(i).Item("COSTOBRUTO")
                costobruto = costobruto.Replace(".", "")
                costobruto = costobruto.Replace(",", ".")
                costoneto = detalles.Rows(i).Item("COSTONETO")
                costoneto = costoneto.Replace(".", "")
                costoneto = costoneto.Replace(",", ".")
                costopromedio = detalles.Rows(i).Item("COSTOPROMEDIO")
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")
                ultimocosto = detalles.Rows(i).Item("ULTIMOCOSTO")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")
                iva = detalles.Rows(i).Item("PORIVA")
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")
                descuento = detalles.Rows(i).Item("PORDESC")
                descuento = descuento.Replace(".", "")
                descuento = descuento.Replace(",", ".")
                porcencomisiones = detalles.Rows(i).Item("PORCENCOMI")
                porcencomisiones = porcencomisiones.Replace(".", "")
                porcencomisiones = porcencomisiones.Replace(",", ".")

                sql = ""
                sql = "DECLARE @CODPRODUCTO NUMERIC(18), @CODSUCURSAL NUMERIC(18) " & vbCrLf
                ' insertar already holds the header code read above, so it is written into the
                ' text. If the product has a PRODUCTOSUCURSAL row for this branch, CANTIDAD drops
                ' by the returned amount. Otherwise a row is created with stock -CANTIDAD,
                ' STOCKINICIAL 0 and ULTIMOINVENTARIO set to the return date. Returning 5 units of
                ' a product with no stock row therefore leaves -5.
                sql = sql & "INSERT INTO DEVOLUCIONCOMPRADETALLE(CODPRODUCTO, CODDEVOLUCION, CANTIDADDEVUELTA, " & _
                      "COSTOBRUTO, COSTONETO, COSTOPROMEDIO, " & _
                      "COSTOULTIMO, IVA, [DESC], LINEANUMERO) " & _
                      "VALUES (@PRODUCTO, " & insertar & ", " & _
                      "@CANTIDAD, @COSTOBRUTO, @COSTONETO, @COSTOPROMEDIO, " & _
                      "@ULTIMOCOSTO, @IVA, @DESCUENTO, " & i & ") " & _
                      "SET @CODPRODUCTO = @PRODUCTO " & vbCrLf & _
                      "SET @CODSUCURSAL = " & codigo_sucursal & " " & vbCrLf & _
                      "IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & _
                      "WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & vbCrLf & _
                      "BEGIN " & _
                      "   UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                      "   WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                      "END " & vbCrLf & _
                      "ELSE " & _
                      "BEGIN " & _
                      "   INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD, " & _
                      "   STOCKINICIAL,ULTIMOINVENTARIO,FECGRA) " & _
                      "   VALUES(@CODPRODUCTO,@CODSUCURSAL,-1 * @CANTIDAD, 0, @FECHADEVOLUCION, GETDATE()) " & _
                      "END " & vbCrLf

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The product code is passed exactly as it sits in the Codproducto column, with no
                ' conversion.
                cmd.Parameters.AddWithValue("@PRODUCTO", detalles.Rows(i).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@FECHADEVOLUCION", fecha_Devolucion)
                cmd.Parameters.AddWithValue("@CANTIDAD", ValorNumerico(cantidad))
                cmd.Parameters.AddWithValue("@COSTOBRUTO", ValorNumerico(costobruto))
                cmd.Parameters.AddWithValue("@COSTONETO", ValorNumerico(costoneto))
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", ValorNumerico(costopromedio))
                cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ValorNumerico(ultimocosto))
                cmd.Parameters.AddWithValue("@IVA", ValorNumerico(iva))
                cmd.Parameters.AddWithValue("@DESCUENTO", ValorNumerico(descuento))
                cmd.ExecuteNonQuery()
            Next

            ' The command still carries the open transaction when it is handed to the audit call.
            cmd.Parameters.Clear()

            ' Logs the return using the branch, voucher and currency descriptions and the number
            ' of detail rows. The flags 1, 0, 0 differ from the 0, 0, 1 that eliminar passes.
            auditoria.InsertarMovimiento("Devolución", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & " ", _
                                         numero_Devolucion & " ", _
                                         funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), _
                                         cotizacion1, cotizacion2, _
                                         fecha_Devolucion, Now.ToShortDateString, "", total_Devolucion, detalles.Rows.Count, 1, 0, 0, codigo_usuario, codigo_empresa, cmd)

            ' The commit comes after the audit call, so a failure there also undoes the header,
            ' lines and stock changes.
            myTrans.Commit()

            Return insertar

        Catch ex As Exception
            MsgBox(ex.ToString)
            ' A failure at any step, including a FormatException from ValorNumerico, ends here and
            ' discards every statement run so far.
            myTrans.Rollback("InsertarDevoluciones")
            insertar = 0

        Finally
            sqlc.Close()
            ser.Cerrar(sqlc)

        End Try

    End Function

#End Region

#Region "Eliminar"
    ''' <summary>
    ''' Reverses a return. It adds each line's quantity back to branch stock, deletes the lines and
    ''' then the header, logs an audit movement and commits. It returns True on success. On any
    ''' error it rolls back and returns False without showing a message. Quantities are read from
    ''' the detalles column "cantidad" in comma-decimal format.
    ''' </summary>
    Public Function eliminar(ByVal cod_Devolucion As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal codigo_usuario As Long, _
                             ByVal codigo_empresa As Long, ByVal codigo_moneda As Long, ByVal codigo_comprobante As Long, ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, ByVal fecha_devolucion As String, ByVal total_devolucion As String, ByVal numdevolucion As String) As Boolean
        ser.Abrir(sqlc)
        Dim trans As SqlClient.SqlTransaction = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarDevolucion")
        cmd.Connection = sqlc
        cmd.Transaction = trans

        Try

            ' Only existing PRODUCTOSUCURSAL rows are updated; a product with no row for this
            ' branch is left without one (zero rows affected).
            For i As Integer = 0 To detalles.Rows.Count - 1 Step 1
                Dim cantidad As String = detalles.Rows(i).Item("cantidad")
                ' Same conversion as in insertar: "2,5" becomes "2.5", which adds 2.5 units back.
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                "WHERE CODSUCURSAL = " & codigo_sucursal & " AND CODPRODUCTO = @PRODUCTO"

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", ValorNumerico(cantidad))
                cmd.Parameters.AddWithValue("@PRODUCTO", detalles.Rows(i).Item("Codproducto"))
                cmd.ExecuteNonQuery()

            Next

            cmd.Parameters.Clear()

            ' Lines are deleted before their header, so no detail row is left pointing at a return
            ' that no longer exists.
            sql = ""
            sql = "DELETE FROM DEVOLUCIONCOMPRADETALLE WHERE CODDEVOLUCION = " & cod_Devolucion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM DEVOLUCIONCOMPRA WHERE CODDEVOLUCION = " & cod_Devolucion & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarMovimiento("Devolución", _
                                        funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa), _
                                        funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & " ", _
                                        numdevolucion, _
                                        funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), _
                                        cotizacion1, cotizacion2, _
                                        fecha_devolucion, Now.ToShortDateString, "", total_devolucion, detalles.Rows.Count, 0, 0, 1, codigo_usuario, codigo_empresa, cmd)

            ' Commits only after the stock updates, both deletes and the audit entry have all
            ' succeeded.
            trans.Commit()

            Return True

        Catch ex As Exception
            trans.Rollback("EliminarDevolucion")
            Return False

        Finally
            sqlc.Close()
            ser.Cerrar(sqlc)

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Float. This accepts a point decimal, a
    ''' sign, an exponent and surrounding spaces, but no group separators. "1234.50" gives 1234.50,
    ''' while "1.234,50" throws FormatException.
    ''' </summary>
    Private Function ValorNumerico(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
    End Function

#Region "Recorrer"
    ''' <summary>
    ''' Lists every return code for the company. An error is swallowed, so the caller gets the table
    ''' with whatever rows were filled (empty if the query failed).
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)

        Try
            sql = ""
            sql = "SELECT CODDEVOLUCION AS CODDEVOLUCION" & _
                  " FROM DEVOLUCIONCOMPRA" & _
                  " WHERE CODEMPRESA = " & codigo_empresa & ""

            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)

        End Try

        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns the header row for one return, joined to branch, voucher type, provider, currency
    ''' and user. Dates come back as dd/mm/yyyy text (style 103).
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        Try
            sql = ""
            ' The left joins to COMPRAS and its voucher type yield CODCOMPRA 0 and empty strings
            ' when the return has no linked purchase. The inner joins mean a missing branch,
            ' voucher type, provider, currency or user row gives an empty table.
            sql = " SELECT D.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
                  " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                  " D.CODCOMPROBANTE, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
                  "RTRIM(TC.DESCOMPROBANTE)AS DESCOMPROBANTE, " & _
                  " D.NUMDEVOLUCION, CONVERT(VARCHAR(10), D.FECGRA, 103) AS FECGRA, " & _
                  " CONVERT(VARCHAR(10), D.FECHADEVOLUCION, 103) AS FECHADEVOLUCION, " & _
                  " D.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
                  "(RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR, " & _
                  " D.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                  " D.TOTALEXENTA, D.TOTALGRAVADA, D.TOTALIVA, D.TOTALDESCUENTO, D.TOTALDEVOLUCION, " & _
                  " D.COTIZACION1, D.COTIZACION2, " & _
                  " ISNULL(D.CODCOMPRA, 0) AS CODCOMPRA, " & _
                  " ISNULL(T.CODCOMPROBANTE, 0) AS CODCOMPROBANTECOMPRA, " & _
                  " ISNULL(RTRIM(T.NUMTIPOCOMPRO), '') AS NUMCOMPROBANTECOMPRA, " & _
                  " ISNULL(RTRIM(T.DESCOMPROBANTE), '') AS DESCOMPROBANTECOMPRA, " & _
                  " ISNULL(RTRIM(C.NUMCOMPRA), '') AS NUMCOMPRA, RTRIM(U.DESUSUARIO) AS USUARIO " & _
                  " FROM DEVOLUCIONCOMPRA D INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & _
                  " INNER JOIN TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                  " INNER JOIN PROVEEDOR P ON D.CODPROVEEDOR = P.CODPROVEEDOR " & _
                  " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " & _
                  " LEFT OUTER JOIN COMPRAS C ON D.CODCOMPRA = C.CODCOMPRA " & _
                  " LEFT OUTER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                  " INNER JOIN USUARIO U ON U.CODUSUARIO = D.CODUSUARIO " & _
                  " WHERE D.CODDEVOLUCION = " & codigo_de_busqueda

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
    ''' Returns the lines of one return in LINEANUMERO order, which reproduces the row order of the
    ''' detalles table given to insertar.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo_Devolucion As Long) As DataTable

        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()

        sql = ""
        ' The inner joins drop any line whose product or its IVA row is missing. COSTOPROMEDIO is
        ' shown as 0 when it is NULL.
        sql = "SELECT D.CODDEVOLUCION, D.CODPRODUCTO, D.CANTIDADDEVUELTA, " & _
        "ISNULL(D.COSTOPROMEDIO,0) AS COSTOPROMEDIO, D.COSTOBRUTO, " & _
        "D.COSTONETO, D.IVA, D.[DESC], D.COSTOULTIMO, " & _
        "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
        "P.CODMONEDA, P.CODIVA, P.CODLINEA AS CODLINEA, I.COHEFICIENTE AS COHEFICIENTE " & _
        "FROM DEVOLUCIONCOMPRADETALLE D INNER JOIN PRODUCTOS P ON D.CODPRODUCTO = P.CODPRODUCTO " & _
        "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
        "WHERE D.CODDEVOLUCION = " & codigo_Devolucion & " ORDER BY D.LINEANUMERO "

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDetalle

    End Function
#End Region

    ''' <summary>
    ''' Returns the description, currency, discount percentage, costs and VAT data for one product.
    ''' COSTOPP is shown as 0 when it is NULL.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()

        sql = ""
        ' The inner join on DESCUENTOPRODUCTO means a product without a matching discount row
        ' yields no rows. Errors are swallowed silently.
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, PORCENTAJEDESCUENTO, " & _
                "COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP, " & _
                "I.PORCENTAJEIVA, I.COHEFICIENTE " & _
              "FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
              "INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
              "WHERE CODPRODUCTO = " & codigoProducto & " "

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtProducto)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)

        End Try

        Return dtProducto

    End Function

    ''' <summary>
    ''' Adds up the quantity of one product already returned across all returns linked to a
    ''' purchase. When nothing matches, SUM yields NULL and converting it to Decimal throws. The
    ''' empty Catch takes that exception, and execution falls through to the final Return 0.
    ''' </summary>
    Public Function cantidad_devuelta(ByVal codCompra As Long, ByVal codproducto As Long) As Decimal
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT SUM(DD.CANTIDADDEVUELTA) AS CANTIDADDEVUELTA " & _
                "FROM DEVOLUCIONCOMPRA D INNER JOIN DEVOLUCIONCOMPRADETALLE DD " & _
                "ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                "WHERE D.CODCOMPRA = " & codCompra & " AND DD.CODPRODUCTO = " & codproducto & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            If dr.HasRows Then

                ' The query has no GROUP BY, so it produces a single row, and its value is
                ' returned on the first Read.
                While dr.Read
                    Return dr("CANTIDADDEVUELTA")
                End While
            End If

        Catch ex As Exception

        Finally
            dr.Close()
            ser.Cerrar(sqlc)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Sums the purchase's outstanding instalment balances multiplied by the purchase's
    ''' COTIZACION1, skipping instalments whose balance is zero. A balance of 100 with COTIZACION1
    ''' 7000 contributes 700000.
    ''' </summary>
    Public Function SaldoFactura(ByVal codigo As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT SUM(FP.SALDOCUOTA * C.COTIZACION1) AS SALDOFACTURA " & _
              " FROM FACTURAPAGAR FP INNER JOIN COMPRAS C ON FP.CODCOMPRA = C.CODCOMPRA " & _
              " WHERE FP.SALDOCUOTA <> 0 " & _
              " AND FP.CODCOMPRA = " & codigo
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                ' With no matching instalments the sum is NULL. The conversion then fails and the
                ' Catch returns 0; any other error also returns 0.
                Return dr("SALDOFACTURA")
            End While

        Catch ex As Exception
            Return 0

        Finally
            dr.Close()
            ser.Cerrar(sqlc)

        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Sums positive instalment balances across all of a provider's purchases, each multiplied by
    ''' its purchase's COTIZACION1. Only instalments due on or before hastaFecha count. Errors are
    ''' shown and the method returns 0.
    ''' </summary>
    Public Function SaldoProveedor(ByVal codProveedor As Long, ByVal hastaFecha As String) As Decimal
        ser.Abrir(sqlc)

        sql = ""
        ' ISNULL wraps the subquery, so a provider with no qualifying instalments gets 0 straight
        ' from the query instead of NULL.
        sql = " SELECT ISNULL((SELECT SUM(FP.SALDOCUOTA * C.COTIZACION1) AS SALDOFACTURA " & _
              " FROM FACTURAPAGAR FP INNER JOIN COMPRAS C ON FP.CODCOMPRA = C.CODCOMPRA " & _
              " WHERE SALDOCUOTA > 0 " & _
              " AND C.CODPROVEEDOR = " & codProveedor & " AND FP.FECHAVCTO <= @HASTAFECHA), 0) " & _
              " AS SALDOPROVEEDOR "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' The date is bound as a string, so SQL Server converts it under its own date settings
            ' when comparing it with FECHAVCTO.
            cmd.Parameters.AddWithValue("@HASTAFECHA", If(hastaFecha, ""))
            dr = cmd.ExecuteReader

            While dr.Read
                Return dr("SALDOPROVEEDOR")
            End While

        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return 0
    End Function
End Class
