' Saves, rewrites and deletes purchases in SQL Server and reads them back as DataTables or open
' readers. insertar and Modificar each open the shared connection, start a named snapshot
' transaction and write the COMPRAS header plus its detail, instalment, order-link, expense and
' markup rows, then add or update sale prices in PRECIO. Eliminar removes the rows kept under one
' CODCOMPRA. Every method works through the same SqlCommand, SqlConnection, transaction and reader
' held in fields, so parameters bound by one statement stay on the command for later ones and an
' instance must not run two methods at once. Numeric text read from the incoming tables uses dots
' for thousands and a comma for decimals, and is rewritten to SQL form before it is bound.
Imports System.Data.SqlClient
Imports Funcion
Imports BD

Public Class ComprasImportacion

#Region "Variables"
    Dim objFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Supplies only the two starting IDs used by the writers. Maximo is called without the
    ''' transaction, while MaximoBloqueado is passed myTrans.
    ''' </summary>
    Dim max As New Funcion.Funcion
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas

    Dim ser As New BD.ABD
    ''' <summary>
    ''' Backing tables of the three DataTable-returning readers. They are created once with the
    ''' instance and reused, so the first Fill on each one gives it its columns.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dt As New DataTable
    ''' <summary>
    ''' This single reader is shared by every method, and the dr* functions return it still open.
    ''' Unless the connection enables multiple active result sets, no other command can run on sqlc
    ''' while it is open, so callers must close it before using any other method here.
    ''' </summary>
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim sql As String
    ''' <summary>
    ''' One command is reused for every statement. Each method reassigns Connection and CommandText,
    ''' and the writers also set Transaction. Parameters pile up across statements until they are
    ''' cleared, which insertar and Modificar each do once before the header statement.
    ''' </summary>
    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    ''' <summary>
    ''' Holds the transaction of the current write. Each writer sets it right after opening sqlc and
    ''' attaches it to cmd, so all statements of that method commit or roll back together.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim codA As Long
    ''' <summary>
    ''' Written as COSTOPROMEDIO on every detail row. insertar sets it to 0 and nothing in this
    ''' class assigns another value, so Modificar also writes the Decimal default of 0.
    ''' </summary>
    Dim costo_promedio As Decimal
    Dim ds As DataSet
    ''' <summary>
    ''' Scratch strings for one converted value at a time. Each one is assigned from its row before
    ''' it is bound, so a value left over from an earlier call is never sent.
    ''' </summary>
    Dim porcentaje As String
    Dim cantidad As String
    Dim costo As String
    Dim poriva As String
    Dim ultimocosto As String
    Dim costoBruto As String

#End Region

    Private Sub AsignarParametro(ByVal nombre As String, ByVal valor As Object)
        If cmd.Parameters.Contains(nombre) Then
            cmd.Parameters.RemoveAt(nombre)
        End If
        cmd.Parameters.AddWithValue(nombre, valor)
    End Sub

#Region "Insertar"

    ''' <summary>
    ''' Saves a new purchase and returns its CODCOMPRA, or 0 on failure. Header totals and rates are
    ''' bound exactly as passed, so the caller must supply them in a form the server can convert.
    ''' Values read from the tables' cells go through the comma-to-point conversion first.
    ''' </summary>
    Public Function insertar( _
                    ByVal codigo_moneda As Long, _
                    ByVal codigo_usuario As Long, _
                    ByVal codigo_empresa As Long, _
                    ByVal codigo_sucursal As Integer, _
                    ByVal codigo_proveedor As Long, _
                    ByVal codigo_comprobante As Long, _
                    ByVal numero_compra As String, _
                    ByVal fecha_compra As String, _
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
                    ByVal codigo_ip As String, _
                    ByVal codigo_tipogastodet As Long, _
                    ByVal codigo_centrocosto As Long, _
                    ByVal modalidadPago As Integer, _
                    ByVal detOrdenCompra As DataTable, _
                    ByVal detGastoCompra As DataTable, _
                    ByVal detPorcentajePrecio As DataTable, _
                    ByVal canDecimales As Integer _
                    ) As Long

        Dim concepto As String
        Dim cod_ordenpago As Long

        ' BeginTransaction needs an open connection, so Abrir must run first. Snapshot isolation
        ' also requires the database to allow snapshot transactions. The same name,
        ' InsertarCompra, is passed again to Rollback.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.Snapshot, "InsertarCompra")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Dim cod_compra As Long
        Dim con As Long
        Dim total_Importe As String

        ''ULTIMO ID DE COMPRA
        cod_compra = max.Maximo("CODCOMPRA", "COMPRAS")
        costo_promedio = 0
        ' This is only a starting guess of the new ID: 0 means an empty table and gives 1,
        ' otherwise it is max + 1, so 41 gives 42. The header batch below computes its own ID, and
        ' cod_compra is replaced by the value it returns.
        If cod_compra = 0 Then
            cod_compra = 1
        Else
            cod_compra = cod_compra + 1
        End If

        ''ULTIMO ID DE ORDEN DE COMPRA
        Dim cod_ordencompra As Long
        ' Read inside the transaction because the link rows below number CODDETORDEN upward from
        ' here, one per order. With a current maximum of 10 and three orders, the rows get 11, 12
        ' and 13.
        cod_ordencompra = max.MaximoBloqueado("CODDETORDEN", "COMPRASORDENCOMPRA", myTrans)
        If cod_ordencompra = 0 Then
            cod_ordencompra = 1
        Else
            cod_ordencompra = cod_ordencompra + 1
        End If

        Try
            ''*****************************************************************************************************************
            Dim i As Integer
            Dim j As Integer
            Dim o As Integer
            Dim p As Integer
            Dim n As Integer
            Dim cotizacion1_orden As String
            Dim cotizacion2_orden As String
            Dim totalImporte As String


            sql = ""
            ' Clearing drops parameters left on the shared command by an earlier call. The header
            ' values added next stay on cmd for the rest of the method, and the ORDENPAGO insert
            ' depends on @FECHACOMPRA, @TOTALCOMPRA, @COTIZACION1 and @COTIZACION2 still being
            ' there.
            cmd.Parameters.Clear()
            ' If(x, "") turns a Nothing string into an empty one. A parameter whose value is
            ' Nothing would be sent without any value and make the statement fail.
            cmd.Parameters.AddWithValue("@NUMCOMPRA", If(numero_compra, ""))
            cmd.Parameters.AddWithValue("@FECHACOMPRA", If(fecha_compra, ""))
            cmd.Parameters.AddWithValue("@NUMRESPONSABLE", If(numresponsable, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.Parameters.AddWithValue("@TOTALEXENTA", total_exenta)
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", total_gravada)
            cmd.Parameters.AddWithValue("@TOTALIVA", total_iva)
            cmd.Parameters.AddWithValue("@TOTALCOMPRA", total_compra)
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", total_descuento)
            cmd.Parameters.AddWithValue("@BASEIMPONIBLE", baseImponible)
            ' The new ID is worked out inside this batch as MAX + 1, with ISNULL making an empty
            ' table give 1, and the trailing SELECT returns it, so this is the ID actually stored.
            ' Key codes are concatenated as numbers, RES_CODEMPRESA receives the same company code
            ' as CODEMPRESA, and FECGRA takes the server clock.
            sql = "DECLARE @CODCOMPRA NUMERIC(18,5) " & _
                    "SET @CODCOMPRA = (SELECT ISNULL(MAX(CODCOMPRA),0) + 1 FROM COMPRAS )" & _
                    "INSERT INTO COMPRAS(" & _
                    "CODCOMPRA, " & _
                    "CODMONEDA, " & _
                    "CODUSUARIO, " & _
                    "CODEMPRESA, " & _
                    "CODSUCURSAL, " & _
                    "CODPROVEEDOR, " & _
                    "CODCOMPROBANTE, " & _
                    "NUMCOMPRA, " & _
                    "FECHACOMPRA, " & _
                    "NUMRESPONSABLE, " & _
                    "RES_CODEMPRESA, " & _
                    "COTIZACION1, " & _
                    "COTIZACION2, " & _
                    "TOTALEXENTA, " & _
                    "TOTALGRAVADA, " & _
                    "TOTALIVA, " & _
                    "TOTALCOMPRA," & _
                    "TOTALDESCUENTO, " & _
                    "BASEIMPONIBLE, " & _
                    "FECGRA, " & _
                    "CODTIPOGASTODET, " & _
                    "CODCENTRO, " & _
                    "MODALIDADPAGO)  " & _
                "VALUES (" & _
                    "@CODCOMPRA," & _
                    codigo_moneda & ", " & _
                    codigo_usuario & ", " & _
                    codigo_empresa & ", " & _
                    codigo_sucursal & ", " & _
                    codigo_proveedor & ", " & _
                    codigo_comprobante & ", " & _
                    "@NUMCOMPRA, " & _
                    "@FECHACOMPRA, " & _
                    "@NUMRESPONSABLE, " & _
                    codigo_empresa & ", " & _
                    "@COTIZACION1, " & _
                    "@COTIZACION2, " & _
                    "@TOTALEXENTA, " & _
                    "@TOTALGRAVADA, " & _
                    "@TOTALIVA, " & _
                    "@TOTALCOMPRA, " & _
                    "@TOTALDESCUENTO, " & _
                    "@BASEIMPONIBLE, " & _
                    "GETDATE(), " & _
                    codigo_tipogastodet & ", " & _
                    codigo_centrocosto & ", " & _
                    modalidadPago & ") " & _
                    "SELECT @CODCOMPRA AS CODCOMPRA "

            cmd.CommandText = sql
            ' The batch yields one row, and it overwrites cod_compra; if no row came back, the
            ' guess from Maximo would remain. The reader must be closed before the next command
            ' runs on this connection.
            dr = cmd.ExecuteReader
            While dr.Read
                cod_compra = CLng(dr("CODCOMPRA"))
            End While
            dr.Close()

            ''*****************************************************************************************************
            For i = 0 To detalles.Rows.Count - 1

                ' Each numeric cell is read as text and rewritten from dotted thousands with a
                ' comma decimal into plain SQL text, so '1.234,56' becomes '1234,56' and then
                ' '1234.56'. A value already written with a point as its decimal loses that point,
                ' so '12.5' becomes '125'; the rows must therefore use the comma form.
                cantidad = detalles.Rows(i).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = detalles.Rows(i).Item("costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costoBruto = detalles.Rows(i).Item("costoBruto")
                costoBruto = costoBruto.Replace(".", "")
                costoBruto = costoBruto.Replace(",", ".")

                ultimocosto = detalles.Rows(i).Item("UltimoCosto")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")

                poriva = detalles.Rows(i).Item("poriva")
                poriva = poriva.Replace(".", "")
                poriva = poriva.Replace(",", ".")

                ' Bound once per row through AsignarParametro. @ULTIMOCOSTO is used only by the
                ' PRODUCTOS update below, while the other five feed the detail insert.
                AsignarParametro("@CODPROD", detalles.Rows(i).Item("Codproducto"))
                AsignarParametro("@COSTOBRUTO", costoBruto)
                AsignarParametro("@CANTIDAD", cantidad)
                AsignarParametro("@PORIVA", poriva)
                AsignarParametro("@COSTO", costo)
                AsignarParametro("@ULTIMOCOSTO", ultimocosto)

                sql = ""
                ' cod_compra is the ID returned by the header batch, so every detail row points at
                ' the purchase just written. COSTOPROMEDIO receives costo_promedio, which is 0,
                ' concatenated as a literal.
                sql = "INSERT INTO COMPRASDETALLE(" & _
                            "CODPRODUCTO, " & _
                            "CODCOMPRA, " & _
                            "COSTOBRUTO, " & _
                            "COSTOPROMEDIO, " & _
                            "CANTIDADCOMPRA, " & _
                            "IVA, " & _
                            "COSTOUNITARIO, " & _
                            "FECGRA)  " & _
                        "VALUES (" & _
                            "@CODPROD, " & _
                            cod_compra & ", " & _
                            "@COSTOBRUTO, " & _
                            costo_promedio & ", " & _
                            "@CANTIDAD, " & _
                            "@PORIVA, " & _
                            "@COSTO," & _
                            "GETDATE())"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


                sql = ""
                ' Shifts the product's cost history by one step: the stored ULTIMOCOSTO moves to
                ' COSTOANTERIOR and the row's UltimoCosto takes its place. For example, stored 100
                ' with a row value of 120 gives COSTOANTERIOR 100 and ULTIMOCOSTO 120, and running
                ' the update again with 120 leaves both at 120.
                sql = "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @ULTIMOCOSTO  " & _
                    "WHERE CODPRODUCTO = @CODPROD"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


            Next


            ' Writes one FACTURAPAGAR row per instalment, binding cuota and vencimiento as stored.
            ' SALDOCUOTA starts equal to IMPORTECUOTA because one parameter fills both, so each
            ' instalment begins with its whole amount as its balance. An empty detpaganza writes
            ' no rows.
            For j = 0 To detpaganza.Rows.Count - 1
                total_Importe = detpaganza.Rows(j).Item("importe")
                total_Importe = total_Importe.Replace(".", "")
                total_Importe = total_Importe.Replace(",", ".")

                sql = ""
                AsignarParametro("@CUOTA", detpaganza.Rows(j).Item("cuota"))
                AsignarParametro("@FECHAVCTO", detpaganza.Rows(j).Item("vencimiento"))
                AsignarParametro("@IMPORTECUOTA", total_Importe)
                sql = "INSERT INTO FACTURAPAGAR(CODCOMPRA, NUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                "VALUES (" & _
                cod_compra & ", " & _
                "@CUOTA, " & _
                codigo_usuario & ", " & _
                codigo_empresa & ", " & _
                "@FECHAVCTO, " & _
                "@IMPORTECUOTA, " & _
                "@IMPORTECUOTA,GETDATE())"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' con is used only as the ESTADO of the new payment order, and it is 0 on every path.
            con = 0

            ''COMPRABUSCARCODIGOORDENPAGO
            sql = "SELECT MAX(NROORDEN) AS MAXORDEN FROM ORDENPAGO WHERE CODEMPRESA = " & codigo_empresa & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' When the company has no order yet, MAX returns NULL and adding 1 to DBNull throws.
            ' The empty Catch swallows that, and the Finally turns the remaining 0 into 1. The
            ' reader is closed in the Finally on both paths, so the insert below can use the
            ' connection.
            Try
                dr.Read()

                cod_ordenpago = dr("MAXORDEN") + 1
            Catch
            Finally
                dr.Close()
                If cod_ordenpago = 0 Then
                    cod_ordenpago = 1
                End If
            End Try

            sql = ""
            ' The order reuses the header's parameters for its date, total and rates, so it must
            ' run after those parameters were added and before anything clears cmd.Parameters. Its
            ' CODCOMPRA column links it to the purchase, and Eliminar uses that column to find it.
            sql = "INSERT INTO ORDENPAGO (" & _
                        "NROORDEN, " & _
                        "CODMONEDA, " & _
                        "CODPROVEEDOR, " & _
                        "CODSUCURSAL, " & _
                        "FECORDEN, " & _
                        "CONCEPTO, " & _
                        " IMPORTE, " & _
                        "CODUSUARIO, " & _
                        "CODEMPRESA, " & _
                        "FECGRA, " & _
                        "COTIZACION1, " & _
                        "COTIZACION2, " & _
                        "ESTADO, " & _
                        "CODCOMPRA)  " & _
                        "VALUES (" & _
                        cod_ordenpago & ", " & _
                        codigo_moneda & ", " & _
                        codigo_proveedor & ", " & _
                        codigo_sucursal & ",  " & _
                        "@FECHACOMPRA, " & _
                        "'" & concepto & "', " & _
                        "@TOTALCOMPRA, " & _
                        codigo_usuario & "," & _
                        codigo_empresa & ", " & _
                        "GETDATE(), " & _
                        "@COTIZACION1, " & _
                        "@COTIZACION2, " & _
                        con & ", " & _
                        cod_compra & ")"


            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            ' Writes one link row per purchase order, numbered from cod_ordencompra. The number is
            ' incremented after each insert, so the numbers stay consecutive within this purchase.
            For o = 0 To detOrdenCompra.Rows.Count - 1


                sql = ""
                AsignarParametro("@CODORDENCOMPRA", detOrdenCompra.Rows(o).Item("CODORDENCOMPRA"))
                sql = "INSERT INTO COMPRASORDENCOMPRA(CODDETORDEN, CODORDENCOMPRA, CODCOMPRA) " & _
                    "VALUES(" & cod_ordencompra & ", @CODORDENCOMPRA, " & cod_compra & ")"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                cod_ordencompra = cod_ordencompra + 1
            Next

            ' Expense rows keep their own currency and rates. COTIZACION1, COTIZACION2 and IMPORTE
            ' get the same separator conversion as the detail values, while CODGASTO and CODMONEDA
            ' are bound as stored.
            For p = 0 To detGastoCompra.Rows.Count - 1
                cotizacion1_orden = detGastoCompra.Rows(p).Item("COTIZACION1")
                cotizacion1_orden = cotizacion1_orden.Replace(".", "")
                cotizacion1_orden = cotizacion1_orden.Replace(",", ".")

                cotizacion2_orden = detGastoCompra.Rows(p).Item("COTIZACION2")
                cotizacion2_orden = cotizacion2_orden.Replace(".", "")
                cotizacion2_orden = cotizacion2_orden.Replace(",", ".")

                totalImporte = detGastoCompra.Rows(p).Item("IMPORTE")
                totalImporte = totalImporte.Replace(".", "")
                totalImporte = totalImporte.Replace(",", ".")

                sql = ""
                AsignarParametro("@CODGASTO", detGastoCompra.Rows(p).Item("CODGASTO"))
                AsignarParametro("@CODMONEDAGASTO", detGastoCompra.Rows(p).Item("CODMONEDA"))
                AsignarParametro("@COTIZACION1GASTO", cotizacion1_orden)
                AsignarParametro("@COTIZACION2GASTO", cotizacion2_orden)
                AsignarParametro("@IMPORTEGASTO", totalImporte)
                sql = "INSERT INTO COMPRASGASTOS(CODCOMPRA, CODGASTO, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE) " & _
                    "VALUES(" & cod_compra & ", @CODGASTO, " & _
                                "@CODMONEDAGASTO, @COTIZACION1GASTO, " & _
                                "@COTIZACION2GASTO, @IMPORTEGASTO)"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' Stores the markup chosen for each customer type. For example, '12,5' is saved as
            ' 12.5 in PORCENTAJERECARGO.
            For n = 0 To detPorcentajePrecio.Rows.Count - 1
                porcentaje = detPorcentajePrecio.Rows(n).Item("PORCENTAJE")
                porcentaje = porcentaje.Replace(".", "")
                porcentaje = porcentaje.Replace(",", ".")

                sql = ""
                AsignarParametro("@TIPOCLIENTE", detPorcentajePrecio.Rows(n).Item("CODTIPOCLIENTE"))
                AsignarParametro("@PORCENTAJE", porcentaje)
                sql = "INSERT INTO COMPRASPORCENPRECIO(CODCOMPRA, CODTIPOCLIENTE, PORCENTAJERECARGO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                        "VALUES(" & cod_compra & ", @TIPOCLIENTE, " & _
                        "@PORCENTAJE, " & codigo_usuario & ", " & codigo_empresa & ", GETDATE())"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            Dim precioVentafinal As Decimal

            ' Pairs every product with every customer type, so n products and k types give up to n
            ' × k price writes. Type 1 takes its price from sugemayo and type 2 from sugedeta; any
            ' other type leaves precioVenta at "0" and is skipped.
            For i = 0 To detalles.Rows.Count - 1
                For o = 0 To detPorcentajePrecio.Rows.Count - 1
                    Dim precioVenta As String = "0"

                    If detPorcentajePrecio.Rows(o).Item("CODTIPOCLIENTE") = 1 Then
                        precioVenta = detalles.Rows(i).Item("sugemayo")
                        precioVenta = precioVenta.Replace(".", "")
                        precioVenta = precioVenta.Replace(",", ".")
                    End If

                    If detPorcentajePrecio.Rows(o).Item("CODTIPOCLIENTE") = 2 Then
                        precioVenta = detalles.Rows(i).Item("sugedeta")
                        precioVenta = precioVenta.Replace(".", "")
                        precioVenta = precioVenta.Replace(",", ".")
                    End If

                    ' Only the exact text "0" is skipped. A cell holding '0,00' becomes '0.00' and
                    ' is still written, as a price of zero.
                    If precioVenta <> "0" Then
                        AsignarParametro("@TIPOCLIENTE", detPorcentajePrecio.Rows(o).Item("CODTIPOCLIENTE"))
                        AsignarParametro("@CODPROD", detalles.Rows(i).Item("CODPRODUCTO"))
                        AsignarParametro("@VALORPRECIO", precioVenta)
                        sql = ""
                        ' Adds or updates a price keyed by customer type, branch, product,
                        ' currency and company. An existing PRECIO row gets the new price;
                        ' otherwise a row is added with the CODPRIORIDAD whose ORDEN is '1' for
                        ' the company. That lookup gives NULL when the company has no such row,
                        ' and fails the batch when it has more than one.
                        sql = "DECLARE @CODTIPOCLIENTE AS NUMERIC(9), " & _
                            "	@CODSUCURSAL AS NUMERIC(9), " & _
                            "	@CODPRODUCTO AS NUMERIC(9), " & _
                            "	@CODMONEDA AS NUMERIC(9), " & _
                            "	@CODUSUARIO AS NUMERIC(9), " & _
                            "	@CODEMPRESA AS NUMERIC(9), " & _
                            "	@PRECIOVENTA AS NUMERIC(18,5) " & _
                            "SET	@CODTIPOCLIENTE = @TIPOCLIENTE " & _
                            "SET	@CODSUCURSAL	= " & codigo_sucursal & " " & _
                            "SET	@CODPRODUCTO	= @CODPROD " & _
                            "SET	@CODMONEDA	= " & codigo_moneda & "  " & _
                            "SET	@CODUSUARIO	= " & codigo_usuario & " " & _
                            "SET	@CODEMPRESA	= " & codigo_empresa & " " & _
                            "SET	@PRECIOVENTA	= @VALORPRECIO " & _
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
                            "		WHERE ORDEN = '1' AND CODEMPRESA = @CODEMPRESA)  " & _
                            "		INSERT INTO PRECIO(CODTIPOCLIENTE, CODSUCURSAL, CODPRIORIDAD,  " & _
                            "		CODPRODUCTO, CODMONEDA, CODUSUARIO, CODEMPRESA, PRECIOVENTA, FECGRA) " & _
                            "		VALUES(@CODTIPOCLIENTE, @CODSUCURSAL, @CODPRIORIDAD, " & _
                            "		@CODPRODUCTO, @CODMONEDA, @CODUSUARIO, @CODEMPRESA, @PRECIOVENTA, GETDATE()) " & _
                            "	END"
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()
                    End If

                Next


            Next

            ' Commits only after every insert and price write has succeeded. The value returned is
            ' the ID produced by the header batch.
            myTrans.Commit()
            insertar = cod_compra

        Catch ex As Exception
            ' Any failure above lands here: the message is shown, the whole transaction is rolled
            ' back by its name, and vbEmpty, which converts to 0, is returned. If the rollback
            ' itself throws a SqlException, 0 is still returned. The Finally closes the connection
            ' on every path, including Exit Function.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarCompra")
            Catch ex2 As SqlException
                MsgBox(ex2.ToString)
                If Not myTrans.Connection Is Nothing Then
                    insertar = vbEmpty
                    Exit Function
                End If
            End Try
            insertar = vbEmpty
        Finally
            ser.Cerrar(sqlc)

        End Try
    End Function


#End Region

#Region "Modificar"
    ''' <summary>
    ''' Removes one purchase and every row insertar adds under its CODCOMPRA, returning True once
    ''' committed and False after a failure. Child tables are emptied before COMPRAS, so no row is
    ''' left pointing at a deleted header. Costs shifted in PRODUCTOS and prices written to PRECIO
    ''' are left as they are.
    ''' </summary>
    Public Function Eliminar(ByVal cod_compra As Long) As Boolean
        ser.Abrir(sqlc)
        ' A code with no purchase deletes nothing, still commits and returns True.
        myTrans = sqlc.BeginTransaction(IsolationLevel.Snapshot, "EliminarCompras")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod_compra & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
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
            sql = "DELETE FROM COMPRAS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Eliminar = True

        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarCompras")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Eliminar = False
                    Exit Function
                End If
            End Try
            Eliminar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites an existing purchase in one transaction. Detail, instalment, order-link, expense
    ''' and markup rows are deleted and inserted again from the tables, the header is updated in
    ''' place, and PRECIO gets cost plus markup. Returns True on commit and False on failure. The
    ''' UPDATE leaves CODEMPRESA, NUMRESPONSABLE and RES_CODEMPRESA as stored, and no ORDENPAGO row
    ''' is written or changed.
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
                ByVal canDecimales As Integer) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.Snapshot, "ModificarCompras")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ''ULTIMO ID DE ORDEN DE COMPRA
        Dim cod_ordencompra As Long
        ' Uses the same numbering as insertar. The link rows are deleted and rewritten further
        ' down, so the new ones take numbers above the current maximum rather than reusing the old
        ' ones.
        cod_ordencompra = max.MaximoBloqueado("CODDETORDEN", "COMPRASORDENCOMPRA", myTrans)
        If cod_ordencompra = 0 Then
            cod_ordencompra = 1
        Else
            cod_ordencompra = cod_ordencompra + 1
        End If

        Dim i As Integer
        Dim m As Integer
        Dim lin As Integer
        Dim total_Importe As String

        Try
            sql = ""
            ' The old detail lines are copied into dtanterior (line number, product and quantity)
            ' before they are deleted. A read error is only shown, and the update goes on.
            sql = "SELECT * FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Dim dtanterior As New DataTable("detanterior")
            Dim dcLinea As New DataColumn("Lin", GetType(System.Int64))
            Dim dcCodigo As New DataColumn("CodProducto", GetType(System.Int64))
            Dim dcCantidad As New DataColumn("Cantidad", GetType(System.String))
            dtanterior.Columns.Add(dcLinea)
            dtanterior.Columns.Add(dcCantidad)
            dtanterior.Columns.Add(dcCodigo)
            Try
                Dim row As DataRow
                While dr.Read
                    ' Lin counts from 1. The row is added first and then filled through index lin
                    ' - 1, which is the row just added.
                    lin = dtanterior.Rows.Count + 1
                    row = dtanterior.NewRow()
                    row.Item("Lin") = lin
                    dtanterior.Rows.Add(row)
                    dtanterior.Rows(lin - 1).Item("Codproducto") = dr.Item("Codproducto")
                    dtanterior.Rows(lin - 1).Item("Cantidad") = dr.Item("Cantidadcompra")
                End While
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                ' Closing in the Finally is required: without multiple active result sets, the
                ' DELETE that follows cannot run on this connection while the reader is still
                ' open.
                dr.Close()
            End Try

            sql = ""
            sql = "DELETE FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            sql = ""
            ' This is the first reset of the shared command's parameters in this method. Here
            ' FECHACOMPRA is bound as a Date, whereas insertar binds it as text.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMCOMPRA", If(numero_compra, ""))
            cmd.Parameters.AddWithValue("@FECHACOMPRA", fecha_compra)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.Parameters.AddWithValue("@TOTALEXENTA", total_exenta)
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", total_gravada)
            cmd.Parameters.AddWithValue("@TOTALIVA", total_iva)
            cmd.Parameters.AddWithValue("@TOTALCOMPRA", total_compra)
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", total_descuento)
            cmd.Parameters.AddWithValue("@BASEIMPONIBLE", baseImponible)
            ' Changes only the header row for cod_compra. If that row does not exist, the UPDATE
            ' touches nothing, but the detail and other rows below are still inserted under that
            ' code.
            sql = "UPDATE COMPRAS SET " & _
                    "CODMONEDA = " & codigo_moneda & ", " & _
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
            cmd.ExecuteNonQuery()

            ''''''****************************************************************

            For i = 0 To detalles.Rows.Count - 1

                cantidad = detalles.Rows(i).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = detalles.Rows(i).Item("costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costoBruto = detalles.Rows(i).Item("costoBruto")
                costoBruto = costoBruto.Replace(".", "")
                costoBruto = costoBruto.Replace(",", ".")

                poriva = detalles.Rows(i).Item("poriva")
                poriva = poriva.Replace(".", "")
                poriva = poriva.Replace(",", ".")

                AsignarParametro("@CODPROD", detalles.Rows(i).Item("Codproducto"))
                AsignarParametro("@COSTOBRUTO", costoBruto)
                AsignarParametro("@CANTIDAD", cantidad)
                AsignarParametro("@PORIVA", poriva)
                AsignarParametro("@COSTO", costo)

                sql = ""
                sql = "INSERT INTO COMPRASDETALLE(" & _
                            "CODPRODUCTO, " & _
                            "CODCOMPRA, " & _
                            "COSTOBRUTO, " & _
                            "COSTOPROMEDIO, " & _
                            "CANTIDADCOMPRA, " & _
                            "IVA, " & _
                            "COSTOUNITARIO, " & _
                            "FECGRA)  " & _
                        "VALUES (" & _
                            "@CODPROD, " & _
                            cod_compra & ", " & _
                            "@COSTOBRUTO, " & _
                            costo_promedio & ", " & _
                            "@CANTIDAD, " & _
                            "@PORIVA, " & _
                            "@COSTO, " & _
                            "GETDATE())"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' Costs are shifted in a second pass, with one update per detail row. A product listed
            ' twice is shifted twice: stored 100 with rows 110 then 120 ends with COSTOANTERIOR
            ' 110 and ULTIMOCOSTO 120.
            For i = 0 To detalles.Rows.Count - 1

                ultimocosto = detalles.Rows(i).Item("UltimoCosto")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")
                AsignarParametro("@ULTIMOCOSTO", ultimocosto)
                AsignarParametro("@CODPROD", detalles.Rows(i).Item("Codproducto"))
                sql = ""
                sql = "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @ULTIMOCOSTO " & _
                "WHERE CODPRODUCTO = @CODPROD"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            sql = ""
            ' Instalments are replaced as a whole. Every old FACTURAPAGAR row goes, and each row
            ' of detpaganza is inserted with SALDOCUOTA set back to its full amount, so a balance
            ' stored earlier is not carried over.
            sql = "DELETE FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detpaganza.Rows.Count - 1
                total_Importe = detpaganza.Rows(i).Item("importe")
                total_Importe = total_Importe.Replace(".", "")
                total_Importe = total_Importe.Replace(",", ".")

                sql = ""

                AsignarParametro("@CUOTA", detpaganza.Rows(i).Item("cuota"))
                AsignarParametro("@FECHAVCTO", detpaganza.Rows(i).Item("vencimiento"))
                AsignarParametro("@IMPORTECUOTA", total_Importe)
                sql = "INSERT INTO FACTURAPAGAR(CODCOMPRA, NUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                    "VALUES (" & _
                    cod_compra & ", " & _
                    "@CUOTA, " & _
                    codigo_usuario & ", " & _
                    codigo_empresa & ", " & _
                    "@FECHAVCTO, " & _
                    "@IMPORTECUOTA, " & _
                    "@IMPORTECUOTA,GETDATE())"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            '****************************************************

            sql = ""
            ' Order links are deleted and rebuilt from detOrdenCompra; an empty table leaves the
            ' purchase with no linked orders.
            sql = "DELETE FROM COMPRASORDENCOMPRA WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detOrdenCompra.Rows.Count - 1
                sql = ""
                AsignarParametro("@CODORDENCOMPRA", detOrdenCompra.Rows(i).Item("CODORDENCOMPRA"))
                sql = "INSERT INTO COMPRASORDENCOMPRA(CODDETORDEN, CODORDENCOMPRA, CODCOMPRA) " & _
                    "VALUES(" & cod_ordencompra & ", @CODORDENCOMPRA, " & cod_compra & ")"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                cod_ordencompra = cod_ordencompra + 1
            Next

            sql = ""
            ' Expenses are replaced the same way, with their rates and amount converted as in
            ' insertar.
            sql = "DELETE FROM COMPRASGASTOS WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Dim cotizacion1_orden As String
            Dim cotizacion2_orden As String
            Dim totalImporte As String

            For i = 0 To detGastoCompra.Rows.Count - 1
                cotizacion1_orden = detGastoCompra.Rows(i).Item("COTIZACION1")
                cotizacion1_orden = cotizacion1_orden.Replace(".", "")
                cotizacion1_orden = cotizacion1_orden.Replace(",", ".")

                cotizacion2_orden = detGastoCompra.Rows(i).Item("COTIZACION2")
                cotizacion2_orden = cotizacion2_orden.Replace(".", "")
                cotizacion2_orden = cotizacion2_orden.Replace(",", ".")

                totalImporte = detGastoCompra.Rows(i).Item("IMPORTE")
                totalImporte = totalImporte.Replace(".", "")
                totalImporte = totalImporte.Replace(",", ".")

                sql = ""
                AsignarParametro("@CODGASTO", detGastoCompra.Rows(i).Item("CODGASTO"))
                AsignarParametro("@CODMONEDAGASTO", detGastoCompra.Rows(i).Item("CODMONEDA"))
                AsignarParametro("@COTIZACION1GASTO", cotizacion1_orden)
                AsignarParametro("@COTIZACION2GASTO", cotizacion2_orden)
                AsignarParametro("@IMPORTEGASTO", totalImporte)
                sql = "INSERT INTO COMPRASGASTOS(CODCOMPRA, CODGASTO, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE) " & _
                    "VALUES(" & cod_compra & ", @CODGASTO, " & _
                                "@CODMONEDAGASTO, @COTIZACION1GASTO, " & _
                                "@COTIZACION2GASTO, @IMPORTEGASTO)"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            sql = ""
            ' Markups are replaced. The price loop below reads the same detPorcentajePrecio rows
            ' again rather than what was stored here.
            sql = "DELETE FROM COMPRASPORCENPRECIO WHERE CODCOMPRA = " & cod_compra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detPorcentajePrecio.Rows.Count - 1
                porcentaje = detPorcentajePrecio.Rows(i).Item("PORCENTAJE")
                porcentaje = porcentaje.Replace(".", "")
                porcentaje = porcentaje.Replace(",", ".")

                sql = ""
                AsignarParametro("@TIPOCLIENTE", detPorcentajePrecio.Rows(i).Item("CODTIPOCLIENTE"))
                AsignarParametro("@PORCENTAJE", porcentaje)
                sql = "INSERT INTO COMPRASPORCENPRECIO(CODCOMPRA, CODTIPOCLIENTE, PORCENTAJERECARGO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                        "VALUES(" & cod_compra & ", @TIPOCLIENTE, " & _
                        "@PORCENTAJE, " & codigo_usuario & ", " & codigo_empresa & ", GETDATE())"

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ''Modificar PrecioVenta en Productos

            Dim costoBaseImponible1 As Decimal
            Dim porcentajePrecio As Decimal
            Dim costoToString As String

            ' Here the sale price is computed as cost plus markup for every product and every
            ' customer type, instead of being taken from the sugemayo or sugedeta columns as
            ' insertar does.
            For i = 0 To detalles.Rows.Count - 1
                For m = 0 To detPorcentajePrecio.Rows.Count - 1

                    ''********************************************************************************************************
                    costoBaseImponible1 = detalles.Rows(i).Item("COSTO")
                    porcentajePrecio = detPorcentajePrecio.Rows(m).Item("PORCENTAJE")

                    ' Price = COSTO + round(COSTO × PORCENTAJE / 100, 5). COSTO and PORCENTAJE go
                    ' straight from the cells into Decimal, not through the text conversion. The
                    ' sum becomes text in the current culture and then goes through the separator
                    ' conversion. For example, cost 100 with markup 25.5 gives 125.5; under a
                    ' comma culture, '125,5' becomes '125.5'.
                    costoToString = costoBaseImponible1 + Math.Round(((costoBaseImponible1 * porcentajePrecio) / 100), 5)
                    costoToString = costoToString.Replace(".", "")
                    costoToString = costoToString.Replace(",", ".")

                    AsignarParametro("@TIPOCLIENTE", detPorcentajePrecio.Rows(m).Item("CODTIPOCLIENTE"))
                    AsignarParametro("@CODPROD", detalles.Rows(i).Item("CODPRODUCTO"))

                    ''********************************************************************************************************

                    sql = ""
                    ' Uses the same add-or-update batch as insertar, but the price is concatenated
                    ' into the batch as a literal rather than bound. It must therefore end up as
                    ' plain digits with a point.
                    sql = "DECLARE @CODTIPOCLIENTE AS NUMERIC(9), " & _
                        "	@CODSUCURSAL AS NUMERIC(9), " & _
                        "	@CODPRODUCTO AS NUMERIC(9), " & _
                        "	@CODMONEDA AS NUMERIC(9), " & _
                        "	@CODUSUARIO AS NUMERIC(9), " & _
                        "	@CODEMPRESA AS NUMERIC(9), " & _
                        "	@PRECIOVENTA AS NUMERIC(18,5) " & _
                        "SET	@CODTIPOCLIENTE = @TIPOCLIENTE " & _
                        "SET	@CODSUCURSAL	= " & codigo_sucursal & " " & _
                        "SET	@CODPRODUCTO	= @CODPROD " & _
                        "SET	@CODMONEDA	= " & codigo_moneda & "  " & _
                        "SET	@CODUSUARIO	= " & codigo_usuario & " " & _
                        "SET	@CODEMPRESA	= " & codigo_empresa & " " & _
                        "SET	@PRECIOVENTA	= " & costoToString & " " & _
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
                        "		WHERE ORDEN = '1' AND CODEMPRESA = @CODEMPRESA)  " & _
                        "		INSERT INTO PRECIO(CODTIPOCLIENTE, CODSUCURSAL, CODPRIORIDAD,  " & _
                        "		CODPRODUCTO, CODMONEDA, CODUSUARIO, CODEMPRESA, PRECIOVENTA, FECGRA) " & _
                        "		VALUES(@CODTIPOCLIENTE, @CODSUCURSAL, @CODPRIORIDAD, " & _
                        "		@CODPRODUCTO, @CODMONEDA, @CODUSUARIO, @CODEMPRESA, @PRECIOVENTA, GETDATE()) " & _
                        "	END"
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                Next
            Next
            ''Modificar PrecioVenta en Productos

            myTrans.Commit()
            Modificar = True

        Catch ex As Exception
            ' Rolls back before showing the message, and only ex.Message is displayed. False is
            ' returned on every failure path, including a failed rollback.
            Try
                myTrans.Rollback("ModificarCompras")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            MsgBox("Error" & vbCrLf & ex.Message)
            Modificar = False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function
#End Region

#Region "Funciones y Procedimientos de Datos"

    ''' <summary>
    ''' Returns the open purchases (ESTADO NULL) of one company. The same DataTable field is cleared
    ''' and refilled on each call, so a table returned earlier changes too. Errors are shown and
    ''' leave it empty.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ' Rows are cleared but the columns are kept, so Fill adds the CODCOMPRA rows into the
        ' schema created by the first call.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODCOMPRA FROM COMPRAS WHERE CODEMPRESA = " & codigo_empresa & " AND ESTADO IS NULL"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' A new adapter wraps the shared command. Fill leaves sqlc in the open or closed state
            ' it found, and Cerrar then runs in the Finally.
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
    ''' Loads one purchase header with the codes and descriptions from PROVEEDOR, MONEDA, SUCURSAL,
    ''' TIPOCOMPROBANTE, RESPONSABLE, CENTROCOSTO and TIPOGASTODET. The comma joins act as inner
    ''' joins, so a purchase lacking a match in any of them returns no row. FECHACOMPRA comes back
    ''' as dd/mm/yyyy text (style 103), and a NULL MODALIDADPAGO comes back as 0. dtDescripcion is
    ''' cleared and refilled on each call.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataTable

        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT C.CODCOMPRA, C.CODPROVEEDOR, C.CODMONEDA, C.CODCOMPROBANTE, C.CODSUCURSAL, CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHACOMPRA, " & _
                " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, C.TOTALDESCUENTO, C.TOTALCOMPRA, C.COTIZACION1, C.BASEIMPONIBLE, " & _
                " C.COTIZACION2, C.NUMCOMPRA, C.FECGRA,C.CODCENTRO ,C.CODTIPOGASTODET,RTRIM (CC.NUMCENTRO)AS NUMCENTRO, " & _
                " RTRIM(CC.DESCENTRO) AS DESCENTRO,RTRIM (TG.NUMTIPOGASTODET) AS TIPOGASTODET,RTRIM (TG.DESTIPOGASTODET) AS DESTIPOGASTO, " & _
                " RTRIM(R.NUMRESPONSABLE) AS NUMRESPONSABLE, RTRIM(R.DESRESPONSABLE) AS DESRESPONSABLE, " & _
                " RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR, " & _
                "  RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
                " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
                " RTRIM(TC.DESCOMPROBANTE)AS DESCOMPROBANTE, ISNULL(C.MODALIDADPAGO, 0) AS MODALIDADPAGO " & _
                " FROM COMPRAS C, PROVEEDOR P, MONEDA M, SUCURSAL S, TIPOCOMPROBANTE TC, RESPONSABLE R ,CENTROCOSTO CC,TIPOGASTODET TG " & _
                " WHERE C.CODCOMPRA = " & codigo_de_busqueda & " And C.CODEMPRESA = " & codigo_empresa & "" & _
                " And C.CODPROVEEDOR = P.CODPROVEEDOR  " & _
                " AND C.CODMONEDA = M.CODMONEDA AND C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                " AND C.NUMRESPONSABLE = R.NUMRESPONSABLE AND C.RES_CODEMPRESA = R.CODEMPRESA AND " & _
                " C.CODSUCURSAL = S.CODSUCURSAL And C.CODCENTRO = CC.CODCENTRO And C.CODTIPOGASTODET = TG.CODTIPOGASTODET "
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

    ''' <summary>
    ''' Returns an open reader over detail lines. With tipo 0 it reads those of purchase codigo, in
    ''' LINEANUMERO order; with any other tipo it reads those of purchase order codigo. Both
    ''' branches alias their columns to the same names, so one caller can read either shape. On
    ''' error the message is shown and Nothing is returned, and the connection is left open for the
    ''' reader.
    ''' </summary>
    Public Function drDetalle(ByVal codigo As Long, Optional ByVal tipo As Integer = 0) As SqlDataReader
        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""

        If tipo = 0 Then
            sql = "SELECT C.CODCOMPRA, C.CODPRODUCTO, C.CANTIDADCOMPRA, ISNULL(C.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " & _
                        "C.IVA, C.FECGRA, C.COSTOUNITARIO, C.COSTOBRUTO, I.COHEFICIENTE, " & _
                        " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA " & _
                    "FROM COMPRASDETALLE C, PRODUCTOS P, IVA I " & _
                    "WHERE C.CODCOMPRA = " & codigo & " AND C.CODPRODUCTO = P.CODPRODUCTO AND I.CODIVA = P.CODIVA " & _
                    " order by C.LINEANUMERO "
        Else
            ' For an order line, COSTOBRUTO is cost plus VAT: 200 at 10 gives 200 + 200 × 10 / 100
            ' = 220. COSTOPROMEDIO comes from the product's COSTOPP, and the order's currency and
            ' first rate are added as MONEDAORDEN and COTIZACION.
            sql = "SELECT D.CODPRODUCTO, D.CANTIDAD AS CANTIDADCOMPRA, ISNULL(P.COSTOPP,0) AS COSTOPROMEDIO, " & _
                    "D.PORCENTAJEIVA AS IVA, D.COSTO AS COSTOUNITARIO, O.COTIZACION1 AS COTIZACION, " & _
                    "O.CODMONEDA AS MONEDAORDEN, (D.COSTO + (D.COSTO * D.PORCENTAJEIVA / 100)) AS COSTOBRUTO, I.COHEFICIENTE, " & _
                    " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA " & _
                    "FROM ORDENCOMPRA O, ORDENCOMPRADETALLE D, PRODUCTOS P, IVA I " & _
                    "WHERE O.CODORDENCOMPRA = D.CODORDENCOMPRA AND D.CODPRODUCTO = P.CODPRODUCTO AND I.CODIVA = P.CODIVA " & _
                    "AND O.CODORDENCOMPRA = " & codigo & "  "
        End If
        Try
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            drDetalle = dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Lists the purchase orders linked to a purchase through COMPRASORDENCOMPRA, with their number
    ''' and voucher type. Its CODORDENCOMPRA column matches the name the writers read from
    ''' detOrdenCompra. The inner joins drop any link whose order or voucher type has no matching
    ''' row.
    ''' </summary>
    Public Function drOrdenCompra(ByVal codigoCompra As Long) As SqlDataReader

        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""
        sql = "SELECT C.CODORDENCOMPRA, T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS COMPROBANTE, " & _
            "O.NUMORDENCOMPRA FROM COMPRASORDENCOMPRA C " & _
            "INNER JOIN ORDENCOMPRA O ON C.CODORDENCOMPRA = O.CODORDENCOMPRA " & _
            "INNER JOIN TIPOCOMPROBANTE T ON O.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            "WHERE C.CODCOMPRA = " & codigoCompra & ""
        Try
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            drOrdenCompra = dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads a purchase's expenses with their names and currency. The CODGASTO, CODMONEDA,
    ''' COTIZACION1, COTIZACION2 and IMPORTE columns carry the names the writers read from
    ''' detGastoCompra, so the rows can be shown and saved back.
    ''' </summary>
    Public Function drGastoCompra(ByVal codigoCompra As Long) As SqlDataReader

        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""
        sql = "SELECT G.CODGASTO, RTRIM(G.NUMGASTO) AS NUMGASTO, RTRIM(G.DESGASTO) AS DESGASTO, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
            "RTRIM(M.DESMONEDA) AS DESMONEDA, COTIZACION1, COTIZACION2, IMPORTE " & _
            "FROM COMPRASGASTOS C " & _
            "INNER JOIN GASTOCOMPRA G ON C.CODGASTO = G.CODGASTO " & _
            "INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
            "WHERE C.CODCOMPRA = " & codigoCompra & ""
        Try
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            drGastoCompra = dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the markups of a purchase, with PORCENTAJERECARGO renamed to PORCENTAJE so it
    ''' matches the column the writers read from detPorcentajePrecio.
    ''' </summary>
    Public Function drPorcentajePrecio(ByVal codigoCompra As Long) As SqlDataReader
        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""
        sql = "SELECT T.CODTIPOCLIENTE, RTRIM(T.NUMTIPOCLIENTE) AS NUMTIPOCLIENTE, RTRIM(T.DESTIPOCLIENTE) AS DESTIPOCLIENTE, " & _
            "C.PORCENTAJERECARGO AS PORCENTAJE FROM COMPRASPORCENPRECIO C " & _
            "INNER JOIN TIPOCLIENTE T ON C.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
            "WHERE C.CODCOMPRA = " & codigoCompra & ""

        Try
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            drPorcentajePrecio = dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns a purchase's instalments with NUMEROCUOTA, IMPORTECUOTA and FECHAVCTO aliased as
    ''' CUOTA, IMPORTE and VENCIMIENTO, the names the writers read from detpaganza. There is no
    ''' Catch, so a query error reaches the caller, and without ORDER BY the rows come back in no
    ''' set order.
    ''' </summary>
    Public Function drfacpag(ByVal codigo_compra As Long) As SqlDataReader
        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""
        sql = "SELECT F.CODCOMPRA, F.NUMEROCUOTA AS CUOTA, F.IMPORTECUOTA AS IMPORTE, F.FECHAVCTO AS VENCIMIENTO " & _
              "FROM FACTURAPAGAR F " & _
              "WHERE F.CODCOMPRA = " & codigo_compra & " "
        Try
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            drfacpag = dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads one product with its descriptions looked up per company. Each subquery yields '' or 0
    ''' when nothing matches, but more than one match makes SQL Server fail the whole query. The
    ''' shared dt field is refilled on each call, and errors are shown and leave it empty.
    ''' </summary>
    Public Function Productos_Datos(ByVal codigo_de_producto As Long, ByVal codigo_empresa As Long) As DataTable
        ' Only the rows are cleared; the schema from the first call is kept. Fill then adds the
        ' matching rows, and none when the product is not registered under that company.
        dt.Rows.Clear()

        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        sql = ""
        ' @EMPRE is set once, so every lookup subquery filters by the same company. CAST to
        ' VARCHAR(40) cuts longer codes and descriptions to 40 characters before RTRIM and ISNULL
        ' are applied.
        sql = "DECLARE @EMPRE NUMERIC(9) " & _
                    "SET @EMPRE = " & codigo_empresa & " " & _
                    "SELECT P.CODPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, P.CODIVA, P.CODMEDIDA, " & _
                    "P.CODMONEDA, P.CODESTADOPRODUCTO, ISNULL(P.CUENTAMERCADERIA,0)AS CODCUENTAMERCADERIA , ISNULL(P.CUENTAVENTA,0) AS CODCUENTAVENTA, " & _
                    "ISNULL(P.CUENTACOSTO,0) AS CODCUENTACOSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, P.COSTOANTERIOR, " & _
                    "ISNULL(P.STOCKMINIMO,0) AS STOCKMINIMO, ISNULL(P.STOCKMAXIMO,0) AS STOCKMAXIMO , P.FECHAINGRESO, " & _
                    "ISNULL(RTRIM(P.CODIGOORIGINAL),'') AS CODIGOORIGINAL, ISNULL(P.PORCENCOMI,0) AS PORCENCOMI,P.ULTIMOCOSTO," & _
                    " P.PRODUCTOACTIVO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(F.NUMFAMILIA) AS NUMFAMILIA FROM FAMILIA F WHERE P.CODFAMILIA = F.CODFAMILIA AND " & _
                    "F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMFAMILIA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(F.DESFAMILIA) AS DESFAMILIA FROM FAMILIA F WHERE P.CODFAMILIA = F.CODFAMILIA AND " & _
                    "F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESFAMILIA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(L.NUMLINEA) AS NUMLINEA FROM LINEA L WHERE P.CODLINEA = L.CODLINEA AND " & _
                    "L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMLINEA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(L.DESLINEA) AS DESLINEA FROM LINEA L WHERE P.CODLINEA = L.CODLINEA AND " & _
                    "L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESLINEA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(R.NUMRUBRO) AS NUMRUBRO FROM RUBRO R WHERE P.CODRUBRO = R.CODRUBRO AND " & _
                    "R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMRUBRO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(R.DESRUBRO) AS DESRUBRO FROM RUBRO R WHERE P.CODRUBRO = R.CODRUBRO AND " & _
                    "R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESRUBRO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(I.NUMIVA) AS NUMIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') " & _
                    "AS NUMIVA, ISNULL(RTRIM(CAST((SELECT RTRIM(I.DESIVA) AS DESIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESIVA, " & _
                    "ISNULL((SELECT ISNULL(I.PORCENTAJEIVA,0) AS PORCENTAJEIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND " & _
                    "I.CODEMPRESA = @EMPRE),0) AS PORCENTAJEIVA, " & _
                    "ISNULL((SELECT ISNULL(I.COHEFICIENTE,0) AS COHEFICIENTEIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND " & _
                    "I.CODEMPRESA = @EMPRE),0) AS COHEFICIENTEIVA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE P.CODMONEDA = M.CODMONEDA AND " & _
                    "M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE P.CODMONEDA = M.CODMONEDA AND " & _
                    "M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(U.NUMMEDIDA) AS NUMMEDIDA FROM UNIDADMEDIDA U WHERE P.CODMEDIDA = U.CODMEDIDA " & _
                    "AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMEDIDA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(U.DESMEDIDA) AS DESMEDIDA FROM UNIDADMEDIDA U WHERE P.CODMEDIDA = U.CODMEDIDA AND " & _
                    "U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMEDIDA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADPRODUCTO FROM ESTADOPRODUCTO E WHERE " & _
                    "P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMESTADOPRODUCTO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(E.DESESTADOPRODUCTO) AS DESESTADPRODUCTO FROM ESTADOPRODUCTO E WHERE " & _
                    "P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESESTADOPRODUCTO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO FROM DESCUENTOPRODUCTO D WHERE " & _
                    "P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMDESCUENTO, " & _
                    "ISNULL((SELECT ISNULL(D.PORCENTAJEDESCUENTO,0) AS PORCENTAJEDESCUENTO FROM DESCUENTOPRODUCTO D WHERE " & _
                    "P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE),0) AS PORCENTAJEDESCUENTO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA1 FROM PLANCUENTAS PLA " & _
                    "WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTAMER, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA1 FROM PLANCUENTAS PLA " & _
                    "WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTAMER, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA2 FROM PLANCUENTAS PLA " & _
                    "WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTAVTA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA2 FROM PLANCUENTAS PLA " & _
                    "WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTAVTA, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA3 FROM PLANCUENTAS PLA " & _
                    "WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTACOSTO, " & _
                    "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA3 FROM PLANCUENTAS PLA " & _
                    "WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTACOSTO " & _
                    "FROM PRODUCTOS AS P " & _
                    "WHERE P.CODPRODUCTO = " & codigo_de_producto & " AND P.CODEMPRESA = " & codigo_empresa & ""
        Try
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

#End Region

End Class
