' Rewrites an existing purchase inside one SQL transaction. The header row in COMPRAS is updated
' in place. The purchase's rows in TPY, COMPRASDETALLE, FACTURAPAGAR, COMPRASORDENCOMPRA,
' COMPRASGASTOS and COMPRASPORCENPRECIO are deleted and rebuilt from the DataTables passed in. It
' also shifts product costs in PRODUCTOS and upserts a sale price in PRECIO for every pair of
' detail line and customer-type percentage. Every statement reuses one shared command, connection
' and transaction, so each step clears the command's parameters before adding its own. Any
' exception outside the read of the old lines rolls the whole edit back and returns False; success
' commits and returns True.
Imports System.Data.SqlClient
Imports System.Data

Partial Public Class Compras
    ''' <summary>
    ''' Class-level scratch strings reused by the loops below; each holds only the current row's
    ''' normalized number and is overwritten on the next row.
    ''' </summary>
    Dim costo_promedio As String
    Dim porcentaje As String
    Dim costo As String
    Dim poriva As String
    ''' <summary>
    ''' ultimocosto feeds the PRODUCTOS cost shift; costoBruto feeds COMPRASDETALLE.COSTOBRUTO.
    ''' </summary>
    Dim ultimocosto As String, costoBruto As String
#Region "Modificar"

    ''' <summary>
    ''' Returns True only after Commit succeeds. On a failure it shows a message box with the error
    ''' and returns False, except in the silent rollback case handled in the Catch. The detail-like
    ''' tables are replaced rather than merged, so callers must pass the complete current set of
    ''' rows. An empty table leaves that part of the purchase with no rows. Numeric text fields in
    ''' the row tables must use '.' as thousands separator and ',' as decimal mark.
    ''' </summary>
    Public Function Modificar(ByVal cod_compra As Long, _
                              ByVal codigo_moneda As Long, _
                              ByVal codigo_usuario As Long, _
                              ByVal codigo_empresa As Long, _
                              ByVal codigo_sucursal As Integer, _
                              ByVal codigo_proveedor As Long, _
                              ByVal codigo_comprobante As Integer, _
                              ByVal numero_compra As String, _
                              ByVal fecha_compra As Date, _
                              ByVal cotizacion1 As String, _
                              ByVal cotizacion2 As String, _
                              ByVal total_exenta As String, _
                              ByVal total_gravada As String, _
                              ByVal total_iva As String, _
                              ByVal total_compra As String, _
                              ByVal total_descuento As String, _
                              ByVal baseImponible As String, _
                              ByVal numresponsable As String, _
                              ByVal detalles As DataTable, _
                              ByVal detpaganza As DataTable, _
                              ByVal tipofactura As Boolean, _
                              ByVal codigo_tipogastodet As Long, _
                              ByVal codigo_centrocosto As Long, _
                              ByVal modalidadPago As Integer, _
                              ByVal detOrdenCompra As DataTable, _
                              ByVal detGastoCompra As DataTable, _
                              ByVal detPorcentajePrecio As DataTable, _
                              ByVal canDecimales As Integer, ByVal detTarjeta As DataTable) As Boolean

        ser.Abrir(sqlc)
        ' The transaction is named so the rollback in the Catch can refer to it by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCompras")
        cmd.Connection = sqlc
        ' From here on, every statement on cmd runs inside myTrans, so none of the deletes or
        ' inserts become permanent until Commit.
        cmd.Transaction = myTrans

        'la generacion del codigo para este caso se la realiza antes de  realizar la transaccion
        Dim codigo As Long = funcion.Maximo("CODDETORDEN", "COMPRASORDENCOMPRA")
        Dim c As Integer 'variables enteras
        Dim i As Integer
        Dim linea As Integer

        ' Next free key for COMPRASORDENCOMPRA. For example, a current maximum of 7 gives 8, and
        ' each order inserted later takes 8, 9 and so on. An empty table (maximum 0) starts at 1.
        If codigo = 0 Then
            codigo = 1
        Else
            codigo = codigo + 1
        End If

        Try

            'tomamos los valores anteriores del comprasdetalle
            sql = ""
            ' cod_compra is a Long, so concatenating it into the SQL text can only produce digits.
            sql = "SELECT * FROM COMPRASDETALLE " & _
                  "WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            ' The reader must be closed before cmd runs any other statement on this connection.
            ' The Finally below guarantees that even if reading fails.
            dr = cmd.ExecuteReader

            Dim detanterior As New DataTable("detanterior")
            Dim dcLin As New DataColumn("Lin", GetType(Long))
            Dim dcCodProducto As New DataColumn("CodProducto", GetType(Long))
            Dim dcCantidad As New DataColumn("Cantidad", GetType(String))

            detanterior.Columns.Add(dcLin)
            detanterior.Columns.Add(dcCantidad)
            detanterior.Columns.Add(dcCodProducto)

            Try
                While dr.Read
                    ' Lin is 1-based. Because the row has just been appended, index c - 1 is that
                    ' same row, so the product and quantity land on it.
                    c = detanterior.Rows.Count + 1
                    Dim row As DataRow = detanterior.NewRow
                    row("Lin") = c
                    detanterior.Rows.Add(row)
                    detanterior.Rows(c - 1).Item("Codproducto") = dr("Codproducto")
                    detanterior.Rows(c - 1).Item("Cantidad") = dr("Cantidadcompra")
                End While
            Catch ex As Exception
                ' A read error is only shown to the user, not rethrown. Execution continues to the
                ' deletes and the rebuild, still inside the transaction.
                MsgBox(ex.ToString)
            Finally
                dr.Close()
            End Try

            sql = ""
            ' Card rows are removed before the detail and rebuilt from detTarjeta further down.
            sql = "DELETE FROM TPY " & _
                  "WHERE CODCOMPRA =" & cod_compra & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'eliminamos los datos del detalle de la compra
            sql = ""
            ' Old lines are dropped entirely; the loop below reinserts one row per row of
            ' detalles.
            sql = "DELETE FROM COMPRASDETALLE " & _
                  "WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' FECHACOMPRA is sent as a date parameter, so neither culture's date order
            ' affects it.
            sql = "UPDATE COMPRAS " & _
                  "SET CODMONEDA = " & codigo_moneda & ", " & _
                  "CODUSUARIO = " & codigo_usuario & ", " & _
                  "CODSUCURSAL = " & codigo_sucursal & ", " & _
                  "CODPROVEEDOR = " & codigo_proveedor & ", " & _
                  "CODCOMPROBANTE = " & codigo_comprobante & ", " & _
                  "NUMCOMPRA = @NUMCOMPRA, " & _
                  "FECHACOMPRA = @FECHACOMPRA, " & _
                  "COTIZACION1 = @COTIZACION1, " & _
                  "COTIZACION2 = @COTIZACION2, " & _
                  "TOTALEXENTA = @TOTALEXENTA, " & _
                  "TOTALGRAVADA = @TOTALGRAVADA, " & _
                  "TOTALIVA = @TOTALIVA, " & _
                  "TOTALCOMPRA = @TOTALCOMPRA, " & _
                  "TOTALDESCUENTO = @TOTALDESCUENTO, " & _
                  "BASEIMPONIBLE = @BASEIMPONIBLE, " & _
                  "FECGRA = GETDATE(), " & _
                  "CODTIPOGASTODET = " & codigo_tipogastodet & ", " & _
                  "CODCENTRO = " & codigo_centrocosto & ", " & _
                  "MODALIDADPAGO = " & modalidadPago & " " & _
                  "WHERE CODCOMPRA = " & cod_compra & " "
            cmd.CommandText = sql
            ' Clearing first keeps any parameters left on the shared command from being sent with
            ' this UPDATE.
            cmd.Parameters.Clear()
            ' A Nothing purchase number is stored as an empty string rather than NULL.
            cmd.Parameters.AddWithValue("@NUMCOMPRA", If(numero_compra, ""))
            cmd.Parameters.Add("@FECHACOMPRA", SqlDbType.DateTime).Value = fecha_compra
            ' The header amounts are passed as received, without the separator conversion applied
            ' to the row tables, so SQL Server converts them from the caller's text.
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.Parameters.AddWithValue("@TOTALEXENTA", total_exenta)
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", total_gravada)
            cmd.Parameters.AddWithValue("@TOTALIVA", total_iva)
            cmd.Parameters.AddWithValue("@TOTALCOMPRA", total_compra)
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", total_descuento)
            cmd.Parameters.AddWithValue("@BASEIMPONIBLE", baseImponible)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            'insertamos el detalle de la compra
            For c = 0 To detalles.Rows.Count - 1

                ' The cell is implicitly converted to String; a DBNull cell would raise and roll
                ' the whole edit back.
                cantidad = detalles.Rows(c).Item("cantidad")
                ' Separator conversion: dots are dropped as thousands separators, then the comma
                ' becomes the decimal point. For example, "1.234,56" becomes "1234.56". A value
                ' already written as "12.5" would become "125", so inputs must follow the comma
                ' convention.
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = detalles.Rows(c).Item("costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                costoBruto = detalles.Rows(c).Item("costoBruto")
                costoBruto = costoBruto.Replace(".", "")
                costoBruto = costoBruto.Replace(",", ".")
                poriva = detalles.Rows(c).Item("poriva")
                poriva = poriva.Replace(".", "")
                poriva = poriva.Replace(",", ".")
                ' Same conversion, applied to the FactorPromedio cell, which is stored as
                ' COSTOPROMEDIO.
                costo_promedio = CStr(detalles.Rows(c).Item("FactorPromedio")).Replace(".", "").Replace(",", ".")

                sql = ""
                sql = "INSERT INTO COMPRASDETALLE(" & _
                      "CODPRODUCTO, CODCOMPRA, COSTOBRUTO, COSTOPROMEDIO, " & _
                      "CANTIDADCOMPRA, IVA, COSTOUNITARIO, " & _
                      "FECGRA) " & _
                      " VALUES (@CODPRODUCTO, " & cod_compra & ", @COSTOBRUTO, @COSTOPROMEDIO, @CANTIDAD, @IVA, @COSTOUNITARIO, " & _
                      "GETDATE())"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The product code is sent as the raw cell value; only the numeric text fields go
                ' through the separator conversion.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(c).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@COSTOBRUTO", costoBruto)
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", costo_promedio)
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@IVA", poriva)
                cmd.Parameters.AddWithValue("@COSTOUNITARIO", costo)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            sql = ""

            For i = 0 To detTarjeta.Rows.Count - 1

                ' Card quantities use the same dot-removal and comma-to-point conversion as the
                ' detail quantities.
                cantidad = detTarjeta.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = "DECLARE @CODIGO NUMERIC(25) " & vbCrLf
                ' CODTPY is computed inside the same batch as MAX + 1 over the table, so each loop
                ' iteration gets the next number after the row it just inserted. ESTADO is always
                ' written as 0.
                sql = sql & "SET @CODIGO = (SELECT ISNULL(MAX(CODTPY),0) + 1 FROM TPY ) " & _
                            "INSERT INTO TPY(CODTPY, CODCOMPRA, CODSUCURSAL,CODPRODUCTO,NUMTPY, " & _
                            "CANTIDAD,FECGRA,CODUSUARIO,CODEMPRESA,ESTADO,FECHACOMPRA) " & _
                            "VALUES(@CODIGO," & cod_compra & ", " & codigo_sucursal & ", @CODPRODUCTO, @NUMTPY, @CANTIDAD,GETDATE()," & codigo_usuario & ", " & "" & codigo_empresa & ",0,@FECHACOMPRA)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detTarjeta.Rows(i).Item("CodProducto"))
                ' Concatenating with "" turns the NumTpy cell into text before it is bound.
                cmd.Parameters.AddWithValue("@NUMTPY", detTarjeta.Rows(i).Item("NumTpy") & "")
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                ' This is the same typed date as the header, so the card rows carry the purchase
                ' date unchanged.
                cmd.Parameters.Add("@FECHACOMPRA", SqlDbType.DateTime).Value = fecha_compra
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next


            'Actualizamos los costos anteriores ultimocosto
            For c = 0 To detalles.Rows.Count - 1

                ' Runs after the detail insert and updates each product's cost from its line's
                ' UltimoCosto.
                ultimocosto = detalles.Rows(c).Item("UltimoCosto")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")

                sql = ""
                ' In one UPDATE, SQL Server evaluates the right-hand side against the pre-update
                ' row, so COSTOANTERIOR receives the old ULTIMOCOSTO. If a product appears on two
                ' lines, the second update moves the first line's new cost into COSTOANTERIOR.
                ' Every call to Modificar shifts the costs again.
                sql = "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @ULTIMOCOSTO " & _
                      "WHERE CODPRODUCTO = @CODPRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ultimocosto)
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(c).Item("Codproducto"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

            Next

            sql = ""
            ' The payment schedule is replaced as a whole by the instalments in detpaganza.
            sql = "DELETE FROM FACTURAPAGAR " & _
                  "WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            For c = 0 To detpaganza.Rows.Count - 1

                Dim importe As String = detpaganza.Rows(c).Item("importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")
                sql = ""
                ' @IMPORTE appears twice in the VALUES list but is bound once, so each new
                ' instalment starts with its balance (SALDOCUOTA) equal to its amount.
                sql = "INSERT INTO FACTURAPAGAR(" & _
                      "CODCOMPRA, " & _
                      "NUMEROCUOTA, " & _
                      "CODUSUARIO, " & _
                      "CODEMPRESA, " & _
                      "FECHAVCTO, " & _
                      "IMPORTECUOTA, " & _
                      "SALDOCUOTA, " & _
                      "FECGRA) " & _
                      "VALUES (" & cod_compra & ", @NUMEROCUOTA, " & codigo_usuario & ", " & "" & codigo_empresa & ", " & "@FECHAVCTO, @IMPORTE, @IMPORTE,GETDATE())"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@NUMEROCUOTA", detpaganza.Rows(c).Item("cuota"))
                ' The due date is sent as text, so the server's own string-to-date rules decide
                ' how it is read.
                cmd.Parameters.AddWithValue("@FECHAVCTO", detpaganza.Rows(c).Item("vencimiento") & "")
                cmd.Parameters.AddWithValue("@IMPORTE", importe)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            'eliminamos la relacion con las ordenes de compra
            sql = ""
            ' Links to purchase orders are rebuilt using the keys precomputed from funcion.Maximo.
            sql = "DELETE FROM COMPRASORDENCOMPRA " & _
                  "WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            For i = 0 To detOrdenCompra.Rows.Count - 1

                sql = ""
                sql = "INSERT INTO COMPRASORDENCOMPRA(" & _
                "CODDETORDEN, " & _
                "CODORDENCOMPRA, " & _
                "CODCOMPRA" & _
                ") VALUES(" & codigo & ", @CODORDENCOMPRA, " & "" & cod_compra & ")"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODORDENCOMPRA", detOrdenCompra.Rows(i).Item("CODORDENCOMPRA"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                ' Advancing the key keeps each inserted link distinct within this call.
                codigo += 1
            Next

            sql = ""
            ' Expense rows are replaced. The two exchange rates and the amount of each row go
            ' through the separator conversion, while CODGASTO and CODMONEDA are bound as raw
            ' cells.
            sql = "DELETE FROM COMPRASGASTOS " & _
            "WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            For i = 0 To detGastoCompra.Rows.Count - 1

                Dim cotizacion1Gasto As String = detGastoCompra.Rows(i).Item("COTIZACION1")
                cotizacion1Gasto = cotizacion1Gasto.Replace(".", "")
                cotizacion1Gasto = cotizacion1Gasto.Replace(",", ".")
                Dim cotizacion2Gasto As String = detGastoCompra.Rows(i).Item("COTIZACION2")
                cotizacion2Gasto = cotizacion2Gasto.Replace(".", "")
                cotizacion2Gasto = cotizacion2Gasto.Replace(",", ".")
                Dim importeGasto As String = detGastoCompra.Rows(i).Item("IMPORTE")
                importeGasto = importeGasto.Replace(".", "")
                importeGasto = importeGasto.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO COMPRASGASTOS(" & _
                                  "CODCOMPRA, " & _
                                  "CODGASTO, " & _
                                  "CODMONEDA, " & _
                                  "COTIZACION1, " & _
                                  "COTIZACION2, " & _
                                  "IMPORTE" & _
                                  ") VALUES(" & cod_compra & ", @CODGASTO, @CODMONEDA, @COTIZACION1, @COTIZACION2, @IMPORTE)"

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODGASTO", detGastoCompra.Rows(i).Item("CODGASTO"))
                cmd.Parameters.AddWithValue("@CODMONEDA", detGastoCompra.Rows(i).Item("CODMONEDA"))
                cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1Gasto)
                cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2Gasto)
                cmd.Parameters.AddWithValue("@IMPORTE", importeGasto)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

            Next

            sql = ""
            ' Markup percentages per customer type are stored for the purchase here. The same
            ' detPorcentajePrecio rows drive the price upsert that follows.
            sql = "DELETE FROM COMPRASPORCENPRECIO " & _
            "WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            For i = 0 To detPorcentajePrecio.Rows.Count - 1
                ' The percentage is normalized only for storage. The price calculation below reads
                ' the raw cell again.
                porcentaje = detPorcentajePrecio.Rows(i).Item("PORCENTAJE")
                porcentaje = porcentaje.Replace(".", "")
                porcentaje = porcentaje.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO COMPRASPORCENPRECIO(" & _
                      "CODCOMPRA, " & _
                      "CODTIPOCLIENTE, " & _
                      "PORCENTAJERECARGO, " & _
                      "CODUSUARIO, " & _
                      "CODEMPRESA, " & _
                      "FECGRA) " & _
                      "VALUES(" & cod_compra & ", @CODTIPOCLIENTE, @PORCENTAJERECARGO, " & codigo_usuario & ", " & "" & codigo_empresa & ", " & "GETDATE())"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODTIPOCLIENTE", detPorcentajePrecio.Rows(i).Item("CODTIPOCLIENTE"))
                cmd.Parameters.AddWithValue("@PORCENTAJERECARGO", porcentaje)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            'PARTE PARA HACER EL MANEJO DE LOS NUEVOS PRECIOS
            For c = 0 To detalles.Rows.Count - 1

                ' One price statement runs per detail line and customer-type percentage. With 3
                ' lines and 2 customer types, that is 6 upserts. An empty detPorcentajePrecio
                ' touches no prices.
                For i = 0 To detPorcentajePrecio.Rows.Count - 1

                    ' COSTO and PORCENTAJE are converted straight from the cells to Decimal using
                    ' the current culture, not from the normalized strings above.
                    Dim Costo1 As Decimal = detalles.Rows(c).Item("COSTO")
                    Dim porcentaje1 As Decimal = detPorcentajePrecio.Rows(i).Item("PORCENTAJE")
                    ' The price is the cost plus the markup rounded to 5 decimals. For example,
                    ' cost 10,5 with 10 gives a markup of 1,05 and a price of 11,55. CStr writes
                    ' it with the culture's decimal mark and no group separators.
                    Dim Precio As String = CStr(Costo1 + Math.Round(((Costo1 * porcentaje1) / 100), 5))
                    ' With a comma culture, "11,55" becomes "11.55", which can be written straight
                    ' into the SQL text as a numeric literal.
                    Precio = Precio.Replace(".", "")
                    Precio = Precio.Replace(",", ".")

                    sql = ""
                    ' Upsert keyed on customer type, branch, product, currency and company. An
                    ' existing price gets only PRECIOVENTA replaced. A new row takes CODPRIORIDAD
                    ' from the PRECIOPRIORIDAD entry with ORDEN '1' for the company; that value is
                    ' NULL when no such entry exists. PRECIOVENTA is declared NUMERIC(18,5),
                    ' matching the 5-decimal rounding of the markup.
                    sql = "DECLARE @CODTIPOCLIENTE AS NUMERIC(9), " & _
                    "	@CODSUCURSAL AS NUMERIC(9), " & _
                    "	@CODPRODUCTO AS NUMERIC(9), " & _
                    "	@CODMONEDA AS NUMERIC(9), " & _
                    "	@CODUSUARIO AS NUMERIC(9), " & _
                    "	@CODEMPRESA AS NUMERIC(9), " & _
                    "	@PRECIOVENTA AS NUMERIC(18,5) " & _
                    "SET	@CODTIPOCLIENTE = @PCODTIPOCLIENTE " & _
                    "SET	@CODSUCURSAL	= " & codigo_sucursal & " " & _
                    "SET	@CODPRODUCTO	= @PCODPRODUCTO " & _
                    "SET	@CODMONEDA	= " & codigo_moneda & "  " & _
                    "SET	@CODUSUARIO	= " & codigo_usuario & " " & _
                    "SET	@CODEMPRESA	= " & codigo_empresa & " " & _
                    "SET	@PRECIOVENTA	= " & Precio & " " & _
                    "IF EXISTS(SELECT PRECIOVENTA FROM PRECIO  " & _
                    "		WHERE CODTIPOCLIENTE = @CODTIPOCLIENTE " & _
                    "		AND CODSUCURSAL = @CODSUCURSAL " & _
                    "		AND CODPRODUCTO = @CODPRODUCTO " & _
                    "		AND CODMONEDA = @CODMONEDA " & _
                    "		AND CODEMPRESA = @CODEMPRESA) " & _
                    "	BEGIN " & _
                    "		UPDATE PRECIO SET PRECIOVENTA = @PRECIOVENTA " & _
                    "		WHERE CODTIPOCLIENTE = @CODTIPOCLIENTE " & _
                    "		AND CODSUCURSAL = @CODSUCURSAL " & _
                    "		AND CODPRODUCTO = @CODPRODUCTO " & _
                    "		AND CODMONEDA = @CODMONEDA " & _
                    "		AND CODEMPRESA = @CODEMPRESA " & _
                    "	END " & _
                    "ELSE " & _
                    "	BEGIN " & _
                    "		DECLARE @CODPRIORIDAD AS NUMERIC(9) " & _
                    "		SET @CODPRIORIDAD = (SELECT CODPRIORIDAD FROM PRECIOPRIORIDAD  " & _
                    "		WHERE ORDEN = '1' AND CODEMPRESA = @CODEMPRESA) " & _
                    " " & _
                    "		INSERT INTO PRECIO(CODTIPOCLIENTE, CODSUCURSAL, CODPRIORIDAD,  " & _
                    "		CODPRODUCTO, CODMONEDA, CODUSUARIO, CODEMPRESA, PRECIOVENTA, FECGRA) " & _
                    "		VALUES(@CODTIPOCLIENTE, @CODSUCURSAL, @CODPRIORIDAD, " & _
                    "		@CODPRODUCTO, @CODMONEDA, @CODUSUARIO, @CODEMPRESA, @PRECIOVENTA, GETDATE()) " & _
                    "	END"
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    ' Only the customer type and product are bound as parameters; the branch,
                    ' currency, user, company and price are already in the SQL text.
                    cmd.Parameters.AddWithValue("@PCODTIPOCLIENTE", detPorcentajePrecio.Rows(i).Item("CODTIPOCLIENTE"))
                    cmd.Parameters.AddWithValue("@PCODPRODUCTO", detalles.Rows(c).Item("CODPRODUCTO"))
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next
            Next
            ' PARA EL MANEJO DE LOS NUEVOS PRECIOS

            myTrans.Commit() 'Ejecutamos la transaccion en la BD
            ' Reached only after every statement and the commit have succeeded.
            Modificar = True

        Catch ex As Exception
            Try
                ' Undoes every delete, insert and update from this call, including a commit that
                ' failed partway.
                myTrans.Rollback("ModificarCompras")
            Catch ex1 As Exception
                ' If the rollback itself fails while the transaction still holds a connection, the
                ' function returns False without showing the error. The Finally still clears the
                ' parameters and closes the connection.
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            ' Reached after a successful rollback, or after a failed one whose transaction no
            ' longer holds a connection.
            MsgBox("Error" & vbCrLf & ex.Message)
            Modificar = False
        Finally
            ' Runs on every exit path, including the Exit Function above, so the shared command
            ' never carries parameters into the next call. ser.Cerrar then closes the connection.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function


#End Region


End Class
