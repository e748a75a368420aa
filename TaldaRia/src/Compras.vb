' Records a purchase and everything that hangs off it in one SQL Server transaction, then returns
' the new purchase code, or 0 if any step fails. Insertar first writes the COMPRAS header and
' keeps its generated code, then uses that code in every later insert: product lines (with cost
' and stock updates), installments, the payment order, payment forms, cheques, cards, credit
' notes, purchase orders, expenses, price percentages and recalculated sale prices. The
' payment-order number is fixed before the cheque loop, which needs it. Decimal strings from the
' DataTables are turned into invariant form and then parsed by ValorDecimal.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class Compras

#Region "Insertar"
    ''' <summary>
    ''' Every DataTable is read by fixed column names. detCheque, detTarjeta and detNotaCredito rows
    ''' point through their "linea" value to a detFormaPago row, and their amounts and rates come
    ''' from that row. Quantities and amounts in DataTable rows are expected as text with "."
    ''' thousands separators and "," decimals. The header strings cotizacion1, cotizacion2 and the
    ''' totals go straight to ValorDecimal, so they must already use "." as the decimal point.
    ''' </summary>
    Public Function Insertar(ByVal codigo_moneda As Long, _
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
                                            ByVal detFormaPago As DataTable, _
                                            ByVal detCheque As DataTable, _
                                            ByVal detTarjeta As DataTable, _
                                            ByVal detNotaCredito As DataTable, _
                                            ByVal canDecimales As Integer, _
                                            Optional ByVal nroordenpago As String = "") As Long

        ' Every later command runs through cmd on this connection and this transaction. All the
        ' inserts and updates below therefore either commit together or roll back together. The
        ' name "InsertarCompra" is the one Rollback uses in the Catch.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCompra")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' oid holds the new COMPRAS code and goes into every child row; CodigoDebitoNuevo holds
        ' the DEBITOS row a cheque ends up on.
        Dim oid As Long
        Dim CodigoDebitoNuevo As Long
        Dim importe As String
        Dim CotizacionComprobante, Cotizacion2Comprobante, ImporteComprobante As String
        Dim PosicionRow As Integer
        Dim cotizacionGasto1, cotizacionGasto2, importeGasto As String
        Dim PrecioVenta, CotizacionProducto, CoheficienteProducto As String

        Try

            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Insertar la cabecera de la Compra
            sql = ""

            ' The new code is one above the current maximum, or 1 on an empty table because ISNULL
            ' turns the missing maximum into 0 (e.g. max 41 gives 42). The batch returns that code
            ' with a final SELECT so the caller can read it. IMPORTACION is always written as 0,
            ' and RES_CODEMPRESA repeats codigo_empresa.
            sql = "DECLARE @CODCOMPRA NUMERIC(18,5) " & _
                "SET @CODCOMPRA = (SELECT ISNULL(MAX(CODCOMPRA),0) + 1 FROM COMPRAS )" & _
                "INSERT INTO COMPRAS(CODCOMPRA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & _
                "CODPROVEEDOR, CODCOMPROBANTE, NUMCOMPRA, FECHACOMPRA, NUMRESPONSABLE, RES_CODEMPRESA, " & _
                "COTIZACION1, COTIZACION2, TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALCOMPRA," & _
                "TOTALDESCUENTO, BASEIMPONIBLE, FECGRA, CODTIPOGASTODET, CODCENTRO, MODALIDADPAGO, IMPORTACION) " & _
                " VALUES (@CODCOMPRA," & _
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
                    modalidadPago & ", " & _
                    "0) " & _
                    "SELECT @CODCOMPRA AS CODCOMPRA "

            cmd.Parameters.Clear()
            ' Nothing is replaced by an empty string so these three parameters always carry a
            ' value.
            cmd.Parameters.AddWithValue("@NUMCOMPRA", If(numero_compra, ""))
            cmd.Parameters.AddWithValue("@NUMRESPONSABLE", If(numresponsable, ""))
            cmd.Parameters.AddWithValue("@FECHACOMPRA", If(fecha_compra, ""))
            ' These header strings are parsed without the dot/comma swap used for row values, so a
            ' value such as "7.000" is read as 7, not 7000.
            cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(cotizacion2))
            cmd.Parameters.AddWithValue("@TOTALEXENTA", ValorDecimal(total_exenta))
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", ValorDecimal(total_gravada))
            cmd.Parameters.AddWithValue("@TOTALIVA", ValorDecimal(total_iva))
            cmd.Parameters.AddWithValue("@TOTALCOMPRA", ValorDecimal(total_compra))
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", ValorDecimal(total_descuento))
            cmd.Parameters.AddWithValue("@BASEIMPONIBLE", ValorDecimal(baseImponible))
            cmd.CommandText = sql
            ' The batch returns a single row; the loop leaves its CODCOMPRA in oid.
            dr = cmd.ExecuteReader
            While dr.Read
                oid = dr("CODCOMPRA")
            End While
            ' The reader has to be closed before cmd runs again on the same connection.
            dr.Close()
            cmd.Parameters.Clear()
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'INsertar detalles de la compra
            sql = ""
            ' One command per product line: insert the detail, shift the product's costs and, when
            ' asked, add to branch stock.
            For i As Integer = 0 To detalles.Rows.Count - 1
                ' Each numeric field is converted from "1.234,5" style to "1234.5" by first
                ' dropping every "." and then turning "," into ".". ValorDecimal can then parse it
                ' with the invariant culture.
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

                costo_promedio = detalles.Rows(i).Item("FactorPromedio")
                costo_promedio = costo_promedio.Replace(".", "")
                costo_promedio = costo_promedio.Replace(",", ".")
                costoppmaestro = detalles.Rows(i).Item("CostoPPMaestro")
                costoppmaestro = costoppmaestro.Replace(".", "")
                costoppmaestro = costoppmaestro.Replace(",", ".")
                costopp1 = detalles.Rows(i).Item("Costopp")
                costopp1 = costopp1.Replace(".", "")
                costopp1 = costopp1.Replace(",", ".")

                mayorista = detalles.Rows(i).Item("sugemayo")
                mayorista = mayorista.Replace(".", "")
                mayorista = mayorista.Replace(",", ".")
                ' An empty suggested wholesale price becomes "0" so ValorDecimal does not throw on
                ' it.
                If mayorista = "" Then
                    mayorista = "0"
                End If

                detalle = detalles.Rows(i).Item("sugedeta")
                detalle = detalle.Replace(".", "")
                detalle = detalle.Replace(",", ".")

                ' The same applies to the suggested retail price.
                If detalle = "" Then
                    detalle = "0"
                End If


                ' These variables are declared in every batch, but only the stock block appended
                ' further down sets and uses them.
                sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & _
                        "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                        "DECLARE @FECHA VARCHAR(10) " & _
                        "DECLARE @CANTIDAD NUMERIC(18,5) " & vbCrLf
                ' LINEANUMERO is the 0-based row index, so the first line is stored as 0.
                sql = sql & " " & _
                            "INSERT INTO COMPRASDETALLE(CODPRODUCTO, CODCOMPRA, COSTOBRUTO, COSTOPROMEDIO, " & _
                            "COSTOPROMEDIOMAESTRO, CANTIDADCOMPRA, IVA, COSTOUNITARIO, FECGRA, " & _
                            "PRECIOMAY, PRECIOMIN, LINEANUMERO, ACTUALIZARSTOCK) " & _
                            "VALUES (" & _
                            "@DETPRODUCTO, " & _
                            oid & ", " & _
                            "@COSTOBRUTO, " & _
                            "@COSTOPROMEDIO, " & _
                            "@COSTOPROMEDIOMAESTRO," & _
                            "@CANTIDADCOMPRA, " & _
                            "@IVA, " & _
                            "@COSTOUNITARIO,GETDATE(), " & _
                            "@PRECIOMAY, " & _
                            "@PRECIOMIN, " & _
                            i & ", " & _
                            "@ACTUALIZARSTOCK) " & vbCrLf
                ' In a SQL UPDATE the right-hand side reads the old values, so COSTOANTERIOR
                ' receives the ULTIMOCOSTO that was there before this purchase.
                sql = sql & " " & _
                          "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & _
                          "ULTIMOCOSTO = @ULTIMOCOSTO, " & _
                          "COSTOPP = @COSTOPP " & _
                          "WHERE CODPRODUCTO = @DETPRODUCTO " & vbCrLf

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@DETPRODUCTO", detalles.Rows(i).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@COSTOBRUTO", ValorDecimal(costoBruto))
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", ValorDecimal(costo_promedio))
                cmd.Parameters.AddWithValue("@COSTOPROMEDIOMAESTRO", ValorDecimal(costoppmaestro))
                cmd.Parameters.AddWithValue("@CANTIDADCOMPRA", ValorDecimal(cantidad))
                cmd.Parameters.AddWithValue("@IVA", ValorDecimal(poriva))
                cmd.Parameters.AddWithValue("@COSTOUNITARIO", ValorDecimal(costo))
                cmd.Parameters.AddWithValue("@PRECIOMAY", ValorDecimal(mayorista))
                cmd.Parameters.AddWithValue("@PRECIOMIN", ValorDecimal(detalle))
                cmd.Parameters.AddWithValue("@ACTUALIZARSTOCK", detalles.Rows(i).Item("ActualizarStock"))
                cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ValorDecimal(ultimocosto))
                cmd.Parameters.AddWithValue("@COSTOPP", ValorDecimal(costopp1))
                ' @FECHACOMPRA is bound on every row but is referenced only by the stock block.
                cmd.Parameters.AddWithValue("@FECHACOMPRA", If(fecha_compra, ""))


                'Si actualiza el stock, actualizo productosucursal
                If detalles.Rows(i).Item("ActualizarStock") = "1" Then
                    ' This is an upsert on the product and branch pair. An existing row has the
                    ' purchased quantity added to CANTIDAD. Otherwise a new row starts with that
                    ' quantity, STOCKINICIAL 0 and ULTIMOINVENTARIO set to the purchase date.
                    sql = sql & " " & _
                    "SET @CODPRODUCTO = @DETPRODUCTO " & _
                    "SET @CODSUCURSAL = " & codigo_sucursal & " " & _
                    "SET @FECHA = @FECHACOMPRA " & _
                    "SET @CANTIDAD  = @CANTIDADCOMPRA " & _
                    "IF EXISTS(SELECT CODPRODUCTO " & _
                            "         FROM PRODUCTOSUCURSAL " & _
                            "         WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & _
                            "BEGIN " & _
                            "	        UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                            "	        WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                            "END " & _
                            "ELSE " & _
                            "BEGIN " & _
                            "	        INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, " & _
                            "           ULTIMOINVENTARIO,UBICACION,FECGRA,COSTOPPALCIERRE,CANTIDADLIMITE) " & _
                            "	        VALUES(@CODPRODUCTO,@CODSUCURSAL,@CANTIDAD,0,@FECHA,NULL,GETDATE(),0,NULL)  " & _
                            "END " & vbCrLf
                End If
                ' The detail insert, the cost update and the optional stock block run as one
                ' batch, so they share one parameter set.
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Antes de insertar detallepaganza debe insertar en facturapagar
            For i As Integer = 0 To detpaganza.Rows.Count - 1
                ' One FACTURAPAGAR row per installment. SALDOCUOTA starts equal to IMPORTECUOTA,
                ' so each installment begins fully outstanding.
                importe = detpaganza.Rows(i).Item("importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO FACTURAPAGAR(CODCOMPRA, NUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                        "VALUES (" & oid & ", " & _
                        "@NUMEROCUOTA, " & _
                        "" & codigo_usuario & ", " & _
                        "" & codigo_empresa & ", " & _
                        "@FECHAVCTO, " & _
                        "@IMPORTECUOTA, " & _
                        "@IMPORTECUOTA,GETDATE())"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@NUMEROCUOTA", detpaganza.Rows(i).Item("cuota"))
                cmd.Parameters.AddWithValue("@FECHAVCTO", detpaganza.Rows(i).Item("vencimiento"))
                cmd.Parameters.AddWithValue("@IMPORTECUOTA", ValorDecimal(importe))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Insertar la Orden de Pago, si existe el nro de ordenPago, sino , lo cargo tambien en Orden de Pago
            sql = ""
            ' If a payment order number was passed, that existing order of this company is linked
            ' to the purchase. Otherwise a new one is created. A Nothing argument makes Trim
            ' throw, and the Catch then rolls everything back.
            If nroordenpago.Trim <> "" Then
                sql = "UPDATE ORDENPAGO SET CODCOMPRA = " & oid & " WHERE NROORDEN = @NROORDEN " & _
                        "AND CODEMPRESA = " & codigo_empresa & " "
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@NROORDEN", nroordenpago)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Else
                ' The new order number is one above the company's current maximum (1 if it has
                ' none). The order is created for the full purchase total with ESTADO 0 and an
                ' empty CONCEPTO.
                sql = "DECLARE @NUMERO AS NUMERIC(18)  " & _
                    "SET @NUMERO = (SELECT ISNULL(MAX(NROORDEN), 0) + 1 FROM ORDENPAGO WHERE CODEMPRESA = " & codigo_empresa & " ) " & _
                    "INSERT INTO ORDENPAGO (NROORDEN, CODMONEDA, CODPROVEEDOR, CODSUCURSAL, FECORDEN, CONCEPTO, " & _
                            " IMPORTE, CODUSUARIO, CODEMPRESA, FECGRA, COTIZACION1, COTIZACION2, ESTADO, CODCOMPRA) " & _
                            " VALUES (@NUMERO, " & _
                            "" & codigo_moneda & ", " & _
                            "" & codigo_proveedor & ", " & _
                            "" & codigo_sucursal & ", " & _
                            " @FECHAORDEN, " & _
                            "'', " & _
                            "@IMPORTEORDEN, " & _
                            "" & codigo_usuario & "," & _
                            "" & codigo_empresa & ", GETDATE(), " & _
                            "@COTIZACION1, " & _
                            "@COTIZACION2, 0, " & oid & ") SELECT @NUMERO AS NUMERO "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@FECHAORDEN", If(fecha_compra, ""))
                cmd.Parameters.AddWithValue("@IMPORTEORDEN", ValorDecimal(total_compra))
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(cotizacion1))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(cotizacion2))
                cmd.CommandText = sql
                dr = cmd.ExecuteReader
                While dr.Read
                    ' The generated number replaces nroordenpago, so the cheque loop below links
                    ' its ORDENPAGOCHEQUE rows to this new order.
                    nroordenpago = dr("NUMERO")
                End While
                dr.Close()
                cmd.Parameters.Clear()
            End If

            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Ahora el detFormaPago que lo insertare en compras formapago
            sql = ""
            ' Each payment-form row is stored with its "LIN" value as CODPAGO. This is the same
            ' key that cheque, card and credit-note rows later look up through "linea".
            For i As Integer = 0 To detFormaPago.Rows.Count - 1
                CotizacionComprobante = detFormaPago.Rows(i).Item("cotizacion1")
                Cotizacion2Comprobante = detFormaPago.Rows(i).Item("cotizacion2")
                ImporteComprobante = detFormaPago.Rows(i).Item("importe")


                CotizacionComprobante = CotizacionComprobante.Replace(".", "")
                CotizacionComprobante = CotizacionComprobante.Replace(",", ".")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(".", "")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(",", ".")
                ImporteComprobante = ImporteComprobante.Replace(".", "")
                ImporteComprobante = ImporteComprobante.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO COMPRASFORMAPAGO(CODPAGO, CODCOMPRA, CODTIPOPAGO, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE) " & _
                                     "VALUES(@CODPAGO, " & _
                                     "" & oid & ", " & _
                                     "@CODTIPOPAGO, " & _
                                     "@CODMONEDA, " & _
                                     "@COTIZACION1, " & _
                                     "@COTIZACION2, " & _
                                     "@IMPORTE) "
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPAGO", detFormaPago.Rows(i).Item("LIN"))
                cmd.Parameters.AddWithValue("@CODTIPOPAGO", detFormaPago.Rows(i).Item("CODTIPOPAGO"))
                cmd.Parameters.AddWithValue("@CODMONEDA", detFormaPago.Rows(i).Item("CODMONEDA"))
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(CotizacionComprobante))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(Cotizacion2Comprobante))
                cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(ImporteComprobante))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            '***********************************************************************************************
            '***********************************************************************************************
            'AQUI PROCESO EL DETCHEQUE
            sql = ""
            For i As Integer = 0 To detCheque.Rows.Count - 1
                PosicionRow = detCheque.Rows(i).Item("linea")
                ' Rows.Find searches by primary key, so detFormaPago must have one
                ' (MissingPrimaryKeyException otherwise). A "linea" with no match leaves row as
                ' Nothing, the next line throws, and the purchase is rolled back.
                Dim row As DataRow = detFormaPago.Rows.Find(PosicionRow)
                CotizacionComprobante = row("cotizacion1")
                Cotizacion2Comprobante = row("cotizacion2")
                ImporteComprobante = row("importe")

                CotizacionComprobante = CotizacionComprobante.Replace(".", "")
                CotizacionComprobante = CotizacionComprobante.Replace(",", ".")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(".", "")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(",", ".")
                ImporteComprobante = ImporteComprobante.Replace(".", "")
                ImporteComprobante = ImporteComprobante.Replace(",", ".")

                'CHEQUE DIFERIDO
                Dim CodigoDebito As Long = detCheque.Rows(i).Item("CodDebito")
                Dim ChequeDiferido As Byte
                ' A cheque is flagged as deferred (1) only when its due date is strictly after the
                ' purchase date. For example, purchase 10/03 and due 15/04 gives 1, while equal
                ' dates give 0. Both values go through CDate, so they are read with the current
                ' culture.
                If CDate(detCheque.Rows(i).Item("VENCIMIENTO")) > CDate(fecha_compra) Then
                    ChequeDiferido = 1
                Else
                    ChequeDiferido = 0
                End If

                ' The IMPRIMECHEQUE value of this cheque's debit type decides below whether the
                ' chequebook's last number is advanced.
                Dim ChequeImpreso As Byte = funcion.Descripcion_Tabla("IMPRIMECHEQUE", "TIPODEBITO", "CODTIPODEBITO", detCheque.Rows(i).Item("CODTIPODEBITO"), codigo_empresa)

                ' A CodDebito of 0 means a new DEBITOS row. Any other value adds this payment's
                ' amount to that existing debit, so several payment lines can share one cheque.
                If CodigoDebito = 0 Then
                    ' The cheque number starts at the requested number and goes up by one until no
                    ' debit for the same number, cheque type, account, bank and company exists.
                    ' For example, asking for 100 when 100 and 101 are taken yields 102. The debit
                    ' code is one above the global DEBITOS maximum.
                    sql = " DECLARE @CODIGODEBITO AS NUMERIC(25), @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, " & _
                            "@NUMORDEN INTEGER, @EXISTE NUMERIC(18) " & _
                            "SET @CODIGODEBITO = (SELECT ISNULL(MAX(CODDEBITO), 0) + 1 " & _
                            "FROM DEBITOS) " & _
                            "SET @CONDICION = 10 " & _
                            "SET @NUMORDEN = @NUMEROCHEQUE " & _
                            "WHILE @CONDICION = 10 " & _
                            "	BEGIN " & _
                            "		SELECT @EXISTE=ISNULL(MAX(CODDEBITO),0) FROM DEBITOS " & _
                            "       WHERE NUMBOLETA = @NUMORDEN " & _
                            "       AND CODTIPOCHEQUE = @CODTIPOCHEQUE  AND NUMCUENTA = @NUMCUENTA " & _
                            "       AND CODBANCO = @CODBANCO  AND CODEMPRESA = " & codigo_empresa & " " & _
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
                            "INSERT INTO DEBITOS (CODDEBITO, NUMCUENTA, CODBANCO, CODTIPODEBITO, NUMBOLETA, " & _
                            "FECHA, IMPORTE, NUMCEDULA, NOMBRE, APELLIDO, AUTORIZADO, CIAUTORIZADO, " & _
                            " NOMBREBENE, COTIZACION1, COTIZACION2, CODUSUARIO, CODEMPRESA, FECGRA, CODTIPOCHEQUE, " & _
                            "FECHAVENCIMIENTO, DEBITADO, ANULADO) " & _
                            " VALUES ( @CODIGODEBITO, @NUMCUENTA, " & _
                                    "@CODBANCO , " & _
                                    "@CODTIPODEBITO , " & _
                                    "@NUMEROCOMPROBANTE, @FECHACOMPRA, " & _
                                    "@IMPORTE, '', " & _
                                    "'', '', '', '', @BENEFICIARIO, " & _
                                    " @COTIZACION1, " & _
                                    "@COTIZACION2, " & _
                                    "" & codigo_usuario & ", " & _
                                    "" & codigo_empresa & ", GETDATE (), " & _
                                    "@CODTIPOCHEQUE,  " & _
                                    " @VENCIMIENTO, " & _
                                    "" & ChequeDiferido & ", 0)"

                    ' Only for debit types that return 1 is CHEQUERA's ULTIMONUMERO set to the
                    ' number actually used, which may be higher than the requested one.
                    If ChequeImpreso = 1 Then
                        sql = sql + "UPDATE CHEQUERA SET ULTIMONUMERO =  @NUMEROCOMPROBANTE " & _
                                "WHERE CODTIPOCHEQUE = @CODTIPOCHEQUE " & _
                                "AND CODEMPRESA = " & codigo_empresa & " " & _
                                "AND NUMCUENTA = @NUMCUENTA " & _
                                "AND CODBANCO = @CODBANCO"
                    End If
                    ' The final SELECT returns the new debit code, which the loop below reads into
                    ' CodigoDebitoNuevo.
                    sql = sql + " SELECT @CODIGODEBITO AS CODIGODEBITO "

                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@NUMCUENTA", detCheque.Rows(i).Item("CUENTA").ToString())
                    cmd.Parameters.AddWithValue("@BENEFICIARIO", detCheque.Rows(i).Item("BENEFICIARIO").ToString())
                    cmd.Parameters.AddWithValue("@NUMEROCHEQUE", detCheque.Rows(i).Item("NUMERO"))
                    cmd.Parameters.AddWithValue("@CODTIPOCHEQUE", detCheque.Rows(i).Item("CODTIPOCHEQUE"))
                    cmd.Parameters.AddWithValue("@CODBANCO", detCheque.Rows(i).Item("CODBANCO"))
                    cmd.Parameters.AddWithValue("@CODTIPODEBITO", detCheque.Rows(i).Item("CODTIPODEBITO"))
                    cmd.Parameters.AddWithValue("@FECHACOMPRA", If(fecha_compra, ""))
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(ImporteComprobante))
                    cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(CotizacionComprobante))
                    cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(Cotizacion2Comprobante))
                    cmd.Parameters.AddWithValue("@VENCIMIENTO", detCheque.Rows(i).Item("VENCIMIENTO"))
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader
                    While dr.Read
                        CodigoDebitoNuevo = dr("CODIGODEBITO")
                    End While
                    dr.Close()
                    cmd.Parameters.Clear()
                Else
                    sql = " UPDATE DEBITOS SET IMPORTE = IMPORTE + @IMPORTE " & _
                           "WHERE CODDEBITO = " & CodigoDebito & "  "
                    ' The existing debit code is reused, so the order and cheque links below point
                    ' to it.
                    CodigoDebitoNuevo = CodigoDebito
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(ImporteComprobante))
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                End If

                sql = ""
                ' CODAFECTADA is one above the table-wide maximum. IMPORTE and IMPORTEPAGO both
                ' receive this payment line's amount, and NROORDEN is the order linked or created
                ' above.
                sql = "DECLARE @CODAFECTADA NUMERIC(18) " & _
                "SET @CODAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA),0) + 1 " & _
                "FROM ORDENPAGOCHEQUE) " & _
                "INSERT INTO ORDENPAGOCHEQUE(CODAFECTADA, CODDEBITO, NROORDEN, CODEMPRESA, " & _
            "CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE, IMPORTEPAGO) " & _
            "VALUES (@CODAFECTADA, " & CodigoDebitoNuevo & ", @NROORDEN, " & "" & _
            "" & codigo_empresa & ", @CODMONEDA, " & _
            "@COTIZACION1, " & _
            "@COTIZACION2, " & _
            "@IMPORTE, @IMPORTE)"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@NROORDEN", nroordenpago)
                cmd.Parameters.AddWithValue("@CODMONEDA", row("CODMONEDA"))
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(CotizacionComprobante))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(Cotizacion2Comprobante))
                cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(ImporteComprobante))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                ' The parameters are not cleared after the previous insert, so @CODMONEDA,
                ' @IMPORTE, @COTIZACION1 and @COTIZACION2 are still bound from it; clearing them
                ' first would make this insert fail. CODPAGO is the payment-form line this cheque
                ' belongs to.
                sql = "INSERT INTO COMPRASCHEQUESEMITIDOS(CODPAGO, CODCOMPRA, CODDEBITO, CODMONEDA, " & _
            "IMPORTE, COTIZACION1, COTIZACION2) " & _
            "VALUES(" & PosicionRow & ", " & oid & ", " & CodigoDebitoNuevo & ", @CODMONEDA, " & _
            "@IMPORTE, " & _
            "@COTIZACION1, " & _
            "@COTIZACION2) "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            '***********************************************************************************************
            '***********************************************************************************************
            'AQUI PROCESO EL DETTARJETA
            sql = ""
            ' Card payments take amount, currency and rates from the matching payment-form row,
            ' and the card code and number from the card row.
            For i As Integer = 0 To detTarjeta.Rows.Count - 1
                PosicionRow = detTarjeta.Rows(i).Item("linea")
                Dim row As DataRow = detFormaPago.Rows.Find(PosicionRow)
                CotizacionComprobante = row("cotizacion1")
                Cotizacion2Comprobante = row("cotizacion2")
                ImporteComprobante = row("importe")

                CotizacionComprobante = CotizacionComprobante.Replace(".", "")
                CotizacionComprobante = CotizacionComprobante.Replace(",", ".")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(".", "")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(",", ".")
                ImporteComprobante = ImporteComprobante.Replace(".", "")
                ImporteComprobante = ImporteComprobante.Replace(",", ".")

                sql = " "
                sql = "INSERT COMPRASTARJETAS(CODPAGO, CODCOMPRA, CODTARJETA, NUMTARJETA, IMPORTE, " & _
                "CODMONEDA, COTIZACION1, COTIZACION2) " & _
                "VALUES(" & PosicionRow & ", " & oid & ", @CODTARJETA, " & _
                "@NUMTARJETA, " & _
                "@IMPORTE, " & _
                "@CODMONEDA, " & _
                "@COTIZACION1, " & _
                "@COTIZACION2) "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODTARJETA", detTarjeta.Rows(i).Item("CODTARJETA"))
                cmd.Parameters.AddWithValue("@NUMTARJETA", detTarjeta.Rows(i).Item("NUMERO"))
                cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(ImporteComprobante))
                cmd.Parameters.AddWithValue("@CODMONEDA", row("CODMONEDA"))
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(CotizacionComprobante))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(Cotizacion2Comprobante))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            '***********************************************************************************************
            '***********************************************************************************************
            'AQUI PROCESO LA DETNOTACREDITO
            Dim valornc As Long = funcion.Validar_Tabla("CODCOMPROBANTE", "TIPOCOMPROBANTE", "NCREDITO", 1, codigo_empresa)
            sql = ""
            For i As Integer = 0 To detNotaCredito.Rows.Count - 1
                PosicionRow = detNotaCredito.Rows(i).Item("linea")
                Dim row As DataRow = detFormaPago.Rows.Find(PosicionRow)
                CotizacionComprobante = row("cotizacion1")
                Cotizacion2Comprobante = row("cotizacion2")
                ImporteComprobante = row("importe")

                CotizacionComprobante = CotizacionComprobante.Replace(".", "")
                CotizacionComprobante = CotizacionComprobante.Replace(",", ".")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(".", "")
                Cotizacion2Comprobante = Cotizacion2Comprobante.Replace(",", ".")
                ImporteComprobante = ImporteComprobante.Replace(".", "")
                ImporteComprobante = ImporteComprobante.Replace(",", ".")

                sql = ""
                sql = "INSERT COMPRASNOTACREDITO(CODPAGO, CODCOMPRA, CODCOMPROBANTE, NUMNOTACREDITO, " & _
                "IMPORTE, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                "VALUES(" & PosicionRow & ", " & oid & ", " & valornc & ", " & _
                "@NUMNOTACREDITO, " & _
                "@IMPORTE, " & _
                "@CODMONEDA, " & _
                "@COTIZACION1, " & _
                "@COTIZACION2) "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@NUMNOTACREDITO", detNotaCredito.Rows(i).Item("NUMERO"))
                cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(ImporteComprobante))
                cmd.Parameters.AddWithValue("@CODMONEDA", row("CODMONEDA"))
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(CotizacionComprobante))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(Cotizacion2Comprobante))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Ahora detalle de Ordencompra
            Dim maximo As Long = funcion.Maximo("CODDETORDEN", "COMPRASORDENCOMPRA")
            If maximo = 0 Then
                maximo = 1
            Else
                maximo = maximo + 1
            End If
            For i As Integer = 0 To detOrdenCompra.Rows.Count - 1
                sql = ""
                sql = "INSERT INTO COMPRASORDENCOMPRA(CODDETORDEN, CODORDENCOMPRA, CODCOMPRA) " & _
                            "VALUES(" & maximo & ", " & _
                            "@CODORDENCOMPRA, " & _
                            "" & oid & _
                            ")"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODORDENCOMPRA", detOrdenCompra.Rows(i).Item("CODORDENCOMPRA"))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                maximo = maximo + 1
            Next
            cmd.Parameters.Clear()
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Ahora DETGASTOCOMPRA,
            For i As Integer = 0 To detGastoCompra.Rows.Count - 1
                cotizacionGasto1 = detGastoCompra.Rows(i).Item("COTIZACION1")
                cotizacionGasto1 = cotizacionGasto1.Replace(".", "")
                cotizacionGasto1 = cotizacionGasto1.Replace(",", ".")
                cotizacionGasto2 = detGastoCompra.Rows(i).Item("COTIZACION2")
                cotizacionGasto2 = cotizacionGasto2.Replace(".", "")
                cotizacionGasto2 = cotizacionGasto2.Replace(",", ".")
                importeGasto = detGastoCompra.Rows(i).Item("IMPORTE")
                importeGasto = importeGasto.Replace(".", "")
                importeGasto = importeGasto.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO COMPRASGASTOS(CODCOMPRA, CODGASTO, CODMONEDA, COTIZACION1, COTIZACION2, " & _
                            "IMPORTE) " & _
                            "VALUES(" & oid & ", " & _
                            "@CODGASTO, " & _
                            "@CODMONEDA, " & _
                            "@COTIZACION1, " & _
                            "@COTIZACION2, " & _
                            "@IMPORTE)"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODGASTO", detGastoCompra.Rows(i).Item("CODGASTO"))
                cmd.Parameters.AddWithValue("@CODMONEDA", detGastoCompra.Rows(i).Item("CODMONEDA"))
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorDecimal(cotizacionGasto1))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorDecimal(cotizacionGasto2))
                cmd.Parameters.AddWithValue("@IMPORTE", ValorDecimal(importeGasto))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()
            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            'Ahora detpoporcentajeprecio

            For i As Integer = 0 To detPorcentajePrecio.Rows.Count - 1

                ' Each percentage is converted like the other row values before being stored per
                ' client type.
                porcentaje = detPorcentajePrecio.Rows(i).Item("PORCENTAJE")
                porcentaje = porcentaje.Replace(".", "")
                porcentaje = porcentaje.Replace(",", ".")

                sql = ""

                sql = "INSERT INTO COMPRASPORCENPRECIO(CODCOMPRA, CODTIPOCLIENTE, PORCENTAJERECARGO, " & _
                            "CODUSUARIO, CODEMPRESA, FECGRA) " & _
                            "VALUES(" & oid & ", " & _
                            "@CODTIPOCLIENTEPORCENTAJE, " & _
                            "@PORCENTAJERECARGO, " & _
                            "" & codigo_usuario & ", " & _
                            "" & codigo_empresa & ", GETDATE())"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODTIPOCLIENTEPORCENTAJE", detPorcentajePrecio.Rows(i).Item("CODTIPOCLIENTE"))
                cmd.Parameters.AddWithValue("@PORCENTAJERECARGO", ValorDecimal(porcentaje))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' Every product line is combined with every client type in detPorcentajePrecio. Type 1
            ' takes the suggested wholesale price, type 2 the suggested retail price, and any
            ' other type keeps "0".
            For i As Integer = 0 To detalles.Rows.Count - 1
                For a As Integer = 0 To detPorcentajePrecio.Rows.Count - 1
                    PrecioVenta = "0"
                    If detPorcentajePrecio.Rows(a).Item("CODTIPOCLIENTE") = 1 Then
                        PrecioVenta = detalles.Rows(i).Item("sugemayo")
                        PrecioVenta = PrecioVenta.Replace(".", "")
                        PrecioVenta = PrecioVenta.Replace(",", ".")
                    End If
                    If detPorcentajePrecio.Rows(a).Item("CODTIPOCLIENTE") = 2 Then
                        PrecioVenta = detalles.Rows(i).Item("sugedeta")
                        PrecioVenta = PrecioVenta.Replace(".", "")
                        PrecioVenta = PrecioVenta.Replace(",", ".")
                    End If
                    CotizacionProducto = detalles.Rows(i).Item("COTIZACION")
                    CotizacionProducto = CotizacionProducto.Replace(".", "")
                    CotizacionProducto = CotizacionProducto.Replace(",", ".")
                    CoheficienteProducto = detalles.Rows(i).Item("COHEFICIENTE")
                    CoheficienteProducto = CoheficienteProducto.Replace(".", "")
                    CoheficienteProducto = CoheficienteProducto.Replace(",", ".")

                    ' A price of exactly "0" is skipped, so types other than 1 and 2 never touch
                    ' PRECIO.
                    If PrecioVenta <> "0" Then
                        sql = ""
                        ' The stored sale price is suggested price divided by the coefficient,
                        ' times the purchase rate, divided by the product rate. For example, 2200
                        ' / 1.1 = 2000, and with rates 5 and 1 that gives 10000. An existing
                        ' PRECIO row is rounded to 5 decimals, while a new row is rounded to
                        ' canDecimales. A new row takes its currency from PRODUCTOS and its
                        ' priority from the ORDEN '1' entry of PRECIOPRIORIDAD.
                        sql = "DECLARE @CODTIPOCLIENTE AS NUMERIC(9), @CODSUCURSAL AS NUMERIC(9), @CODPRODUCTO AS NUMERIC(9), @CODUSUARIO AS NUMERIC(9), @CODEMPRESA AS NUMERIC(9), @MONEDAPRODUCTO AS NUMERIC(9), @PRECIOVENTA AS NUMERIC(18,5), @COTIZACION AS NUMERIC(18,5) " & _
                                "SET @CODTIPOCLIENTE = @TIPOCLIENTEPRECIO " & _
                                "SET @CODSUCURSAL	= " & codigo_sucursal & " " & _
                                "SET @CODPRODUCTO	= @PRODUCTOPRECIO " & _
                                "SET @CODUSUARIO	= " & codigo_usuario & " " & _
                                "SET @CODEMPRESA	= " & codigo_empresa & " " & _
                                "SET @MONEDAPRODUCTO	= (SELECT CODMONEDA FROM PRODUCTOS WHERE CODPRODUCTO = @PRODUCTOPRECIO) " & _
                                "SET @PRECIOVENTA	= (@PRECIOSUGERIDO / @COHEFICIENTE) " & _
                                "SET @COTIZACION	= @COTIZACIONPRODUCTO " & _
                                "IF EXISTS(SELECT PRECIOVENTA FROM PRECIO  " & _
                                "		WHERE CODTIPOCLIENTE = @CODTIPOCLIENTE " & _
                                "		AND CODSUCURSAL = @CODSUCURSAL " & _
                                "		AND CODPRODUCTO = @CODPRODUCTO " & _
                                "		AND CODEMPRESA = @CODEMPRESA) " & _
                                "	BEGIN " & _
                                "		UPDATE PRECIO SET PRECIOVENTA = ROUND(@PRECIOVENTA * @COTIZACIONCOMPRA / @COTIZACION, 5) " & _
                                "		WHERE CODTIPOCLIENTE = @CODTIPOCLIENTE " & _
                                "		AND CODSUCURSAL = @CODSUCURSAL " & _
                                "		AND CODPRODUCTO = @CODPRODUCTO " & _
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
                                "		@CODPRODUCTO, @MONEDAPRODUCTO, @CODUSUARIO, @CODEMPRESA, ROUND(@PRECIOVENTA * @COTIZACIONCOMPRA / @COTIZACION, " & canDecimales & "), GETDATE()) " & _
                                "	END"

                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@TIPOCLIENTEPRECIO", detPorcentajePrecio.Rows(a).Item("CODTIPOCLIENTE"))
                        cmd.Parameters.AddWithValue("@PRODUCTOPRECIO", detalles.Rows(i).Item("CODPRODUCTO"))
                        cmd.Parameters.AddWithValue("@PRECIOSUGERIDO", ValorDecimal(PrecioVenta))
                        cmd.Parameters.AddWithValue("@COHEFICIENTE", ValorDecimal(CoheficienteProducto))
                        cmd.Parameters.AddWithValue("@COTIZACIONPRODUCTO", ValorDecimal(CotizacionProducto))
                        ' @COTIZACIONCOMPRA is the header's cotizacion1, parsed as given.
                        cmd.Parameters.AddWithValue("@COTIZACIONCOMPRA", ValorDecimal(cotizacion1))
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()
                    End If
                Next
            Next
            cmd.Parameters.Clear()

            '----------------------------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------------------------
            auditoria.InsertarMovimiento("Compras", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa), _
            funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & " ", numero_compra & " ", _
            funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), cotizacion1, cotizacion2, fecha_compra, Now.ToShortDateString(), "", total_compra, detalles.Rows.Count, 1, 0, 0, codigo_usuario, codigo_empresa, cmd)

            ' Only here do all the writes above become permanent; the new purchase code is
            ' returned.
            myTrans.Commit()
            Return oid
        Catch ex As Exception
            ' Any exception is shown in a message box, the named transaction is rolled back, and
            ' the function returns 0. A rollback failure other than SqlException is not caught
            ' here and leaves the function after Finally runs.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarCompra")
            Catch ex2 As SqlException
                MsgBox(ex2.ToString)
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Cerrar runs on every path, whether the function commits, rolls back or throws.
            ser.Cerrar(sqlc)
        End Try


    End Function

    ''' <summary>
    ''' Parses with the invariant culture, so "." is the decimal point. For example, "1234.5" gives
    ''' 1234.5 and "-3" gives -3. An empty or Nothing string throws, which the caller's Catch turns
    ''' into a rollback.
    ''' </summary>
    Private Shared Function ValorDecimal(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, NumberStyles.Number, CultureInfo.InvariantCulture)
    End Function
#End Region

End Class
