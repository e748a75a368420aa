Imports System.Data.SqlClient
Partial Public Class Compras

    Public Function InsertarCopia(ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Int32, ByVal codigo_proveedor As Long, ByVal codigo_comprobante As Long, ByVal numero_compra As String, ByVal fecha_compra As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_compra As String, ByVal total_descuento As String, ByVal baseImponible As String, ByVal numresponsable As String, ByVal detalles As DataTable, ByVal detpaganza As DataTable, ByVal codigo_ip As String, ByVal codigo_tipogastodet As Long, ByVal codigo_centrocosto As Long, ByVal modalidadPago As Integer, ByVal detOrdenCompra As DataTable, ByVal detGastoCompra As DataTable, ByVal detPorcentajePrecio As DataTable, ByVal detFormaPago As DataTable, ByVal detCheque As DataTable, ByVal detTarjeta As DataTable, ByVal detNotaCredito As DataTable, ByVal canDecimales As Integer, ByVal nrotimbrado As String, ByVal detRetencion As DataTable, ByVal desResponsable As String, ByVal desUsuario As String, ByVal IPmaquina As String, ByVal porcentajeRet As String, ByVal importeRetencion As String, ByVal CodSucursalLogin As Long, Optional ByVal nroordenpago As String = "") As Long
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCompra")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DECLARE @CODCOMPRA NUMERIC(18,5) " & _
                  "SET @CODCOMPRA = (SELECT ISNULL(MAX(CODCOMPRA),0) + 1 FROM COMPRAS )INSERT INTO COMPRAS(CODCOMPRA, CODMONEDA, CODUSUARIO, " & _
                  "CODEMPRESA, CODSUCURSAL, CODPROVEEDOR, CODCOMPROBANTE, " & _
                  "NUMCOMPRA, FECHACOMPRA, NUMRESPONSABLE, RES_CODEMPRESA, COTIZACION1, COTIZACION2, " & _
                  "TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALCOMPRA,TOTALDESCUENTO, BASEIMPONIBLE, " & _
                  "FECGRA, CODTIPOGASTODET, CODCENTRO, MODALIDADPAGO, IMPORTACION,NROTIMBRADO,IMPORTERETENCION)  " & _
                  "VALUES (@CODCOMPRA," & codigo_moneda & ", " & codigo_usuario & ", " & codigo_empresa & ", " & codigo_sucursal & ", " & codigo_proveedor & ", " & codigo_comprobante & ", '" & Replace(numero_compra, "'", "''") & "', @P_FECHACOMPRA, '" & Replace(numresponsable, "'", "''") & "', " & codigo_empresa & ", @P_COTIZACION1, @P_COTIZACION2, @P_TOTALEXENTA, @P_TOTALGRAVADA, @P_TOTALIVA, @P_TOTALCOMPRA, @P_TOTALDESCUENTO, @P_BASEIMPONIBLE, GETDATE(), " & codigo_tipogastodet & ", " & codigo_centrocosto & ", " & modalidadPago & ", 0, @P_NROTIMBRADO, @P_IMPORTERETENCION) SELECT @CODCOMPRA AS CODCOMPRA "

            Dim codcompra As Long = 0

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)
            cmd.Parameters.AddWithValue("@P_NROTIMBRADO", nrotimbrado)
            cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacion1))
            cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacion2))
            cmd.Parameters.AddWithValue("@P_TOTALEXENTA", ValorDecimal(total_exenta))
            cmd.Parameters.AddWithValue("@P_TOTALGRAVADA", ValorDecimal(total_gravada))
            cmd.Parameters.AddWithValue("@P_TOTALIVA", ValorDecimal(total_iva))
            cmd.Parameters.AddWithValue("@P_TOTALCOMPRA", ValorDecimal(total_compra))
            cmd.Parameters.AddWithValue("@P_TOTALDESCUENTO", ValorDecimal(total_descuento))
            cmd.Parameters.AddWithValue("@P_BASEIMPONIBLE", ValorDecimal(baseImponible))
            cmd.Parameters.AddWithValue("@P_IMPORTERETENCION", ValorDecimal(importeRetencion))
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read()
                codcompra = dr("CODCOMPRA")
            End While
            dr.Close()

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)

            sql = ""
            sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & _
                  "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                  "DECLARE @FECHA VARCHAR(10) " & _
                  "DECLARE @CANTIDAD NUMERIC(18,5) " & vbNewLine

            For i = 0 To detalles.Rows.Count - 1

                cantidad = detalles.Rows(i)("cantidad")

                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = detalles.Rows(i)("costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costoBruto = detalles.Rows(i)("costoBruto")
                costoBruto = costoBruto.Replace(".", "")
                costoBruto = costoBruto.Replace(",", ".")

                ultimocosto = detalles.Rows(i)("UltimoCosto")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")

                poriva = detalles.Rows(i)("poriva")
                poriva = poriva.Replace(".", "")
                poriva = poriva.Replace(",", ".")

                costo_promedio = detalles.Rows(i)("FactorPromedio")
                costo_promedio = costo_promedio.Replace(".", "")
                costo_promedio = costo_promedio.Replace(",", ".")


                costoppmaestro = detalles.Rows(i)("CostoPPMaestro")
                costoppmaestro = costoppmaestro.Replace(".", "")
                costoppmaestro = costoppmaestro.Replace(",", ".")

                costopp1 = detalles.Rows(i)("Costopp")
                costopp1 = costopp1.Replace(".", "")
                costopp1 = costopp1.Replace(",", ".")

                mayorista = detalles.Rows(i)("sugemayo")
                mayorista = mayorista.Replace(".", "")
                mayorista = mayorista.Replace(",", ".")
                If mayorista = "" Then mayorista = "0"

                detalle = detalles.Rows(i)("sugedeta")
                detalle = detalle.Replace(".", "")
                detalle = detalle.Replace(",", ".")
                If detalle = "" Then detalle = "0"

                cmd.Parameters.AddWithValue("@P_FECHAVCTO" & i, detalles.Rows(i)("FechaVcto") & "")
                cmd.Parameters.AddWithValue("@P_CODPRODUCTO" & i, detalles.Rows(i)("Codproducto"))
                cmd.Parameters.AddWithValue("@P_COSTOBRUTO" & i, ValorDecimal(costoBruto))
                cmd.Parameters.AddWithValue("@P_COSTOPROMEDIO" & i, ValorDecimal(costo_promedio))
                cmd.Parameters.AddWithValue("@P_COSTOPPMAESTRO" & i, ValorDecimal(costoppmaestro))
                cmd.Parameters.AddWithValue("@P_CANTIDAD" & i, ValorDecimal(cantidad))
                cmd.Parameters.AddWithValue("@P_IVA" & i, ValorDecimal(poriva))
                cmd.Parameters.AddWithValue("@P_COSTO" & i, ValorDecimal(costo))
                cmd.Parameters.AddWithValue("@P_PRECIOMAY" & i, ValorDecimal(mayorista))
                cmd.Parameters.AddWithValue("@P_PRECIOMIN" & i, ValorDecimal(detalle))
                cmd.Parameters.AddWithValue("@P_ACTUALIZARSTOCK" & i, detalles.Rows(i)("ActualizarStock"))
                cmd.Parameters.AddWithValue("@P_ULTIMOCOSTO" & i, ValorDecimal(ultimocosto))
                cmd.Parameters.AddWithValue("@P_COSTOPP" & i, ValorDecimal(costopp1))

                sql = sql & " " & "INSERT INTO COMPRASDETALLE(" & _
                                "CODPRODUCTO, " & _
                                "CODCOMPRA, " & _
                                "COSTOBRUTO, " & _
                                "COSTOPROMEDIO, " & _
                                "COSTOPROMEDIOMAESTRO, " & _
                                "CANTIDADCOMPRA, " & _
                                "IVA, " & _
                                "COSTOUNITARIO, " & _
                                "FECGRA, " & _
                                "PRECIOMAY, " & _
                                "PRECIOMIN, " & _
                                "LINEANUMERO, " & _
                                "ACTUALIZARSTOCK, " & _
                                "FECHAVCTO) " & _
                                "VALUES (" & _
                                "@P_CODPRODUCTO" & i & ", " & _
                                codcompra & ", " & _
                                "@P_COSTOBRUTO" & i & ", " & _
                                "@P_COSTOPROMEDIO" & i & ", " & _
                                "@P_COSTOPPMAESTRO" & i & "," & _
                                "@P_CANTIDAD" & i & ", " & _
                                "@P_IVA" & i & ", " & _
                                "@P_COSTO" & i & ",GETDATE(), " & _
                                "@P_PRECIOMAY" & i & ", " & _
                                "@P_PRECIOMIN" & i & ", " & _
                                "" & i & ", " & _
                                "@P_ACTUALIZARSTOCK" & i & "," & _
                                "@P_FECHAVCTO" & i & ") " & vbNewLine

                'ACTUALIZAMOS ULTIMO COSTO Y COSTO PONDERADO
                sql = sql & " " & _
                        "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & _
                        "ULTIMOCOSTO = @P_ULTIMOCOSTO" & i & ", " & _
                        "COSTOPP = @P_COSTOPP" & i & " " & _
                        "WHERE CODPRODUCTO = @P_CODPRODUCTO" & i & " " & _
                        "" & vbNewLine

                If detalles.Rows(i)("ActualizarStock") = "1" Then
                    sql = sql & " " & _
                           "SET @CODPRODUCTO = @P_CODPRODUCTO" & i & " " & _
                           "SET @CODSUCURSAL = " & codigo_sucursal & " " & _
                           "SET @FECHA = @P_FECHACOMPRA " & _
                           "SET @CANTIDAD  = @P_CANTIDAD" & i & " " & _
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
                  "END " & vbNewLine
                End If

            Next

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detpaganza.Rows.Count - 1
                Dim importe As String = detpaganza.Rows(i)("importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO FACTURAPAGAR(CODCOMPRA, NUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, " & _
                      "IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                      "VALUES (" & codcompra & ", @P_CUOTA, " & codigo_usuario & ", " & codigo_empresa & ", @P_VENCIMIENTO, @P_IMPORTE, @P_IMPORTE,GETDATE())"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_VENCIMIENTO", detpaganza.Rows(i)("vencimiento") & "")
                cmd.Parameters.AddWithValue("@P_CUOTA", detpaganza.Rows(i)("cuota"))
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            sql = ""
            If nroordenpago.Trim <> "" Then
                sql = "UPDATE ORDENPAGO SET CODCOMPRA = " & codcompra & " WHERE NROORDEN = @P_NROORDEN AND CODEMPRESA = " & codigo_empresa & " "
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NROORDEN", nroordenpago)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Else
                sql = "DECLARE @NUMERO AS NUMERIC(18) " & _
                     " SET @NUMERO = (SELECT ISNULL(MAX(NROORDEN), 0) + 1 FROM ORDENPAGO WHERE CODEMPRESA = " & codigo_empresa & " ) " & _
                      "INSERT INTO ORDENPAGO (NROORDEN, CODMONEDA, CODPROVEEDOR, CODSUCURSAL, FECORDEN, CONCEPTO, " & _
                  " IMPORTE, CODUSUARIO, CODEMPRESA, FECGRA, COTIZACION1, COTIZACION2, ESTADO, CODCOMPRA)  " & _
                  "VALUES (@NUMERO, " & codigo_moneda & ", " & codigo_proveedor & ", " & codigo_sucursal & ",  @P_FECHACOMPRA, '', @P_TOTALCOMPRA, " & codigo_usuario & "," & codigo_empresa & ", GETDATE(), @P_COTIZACION1, @P_COTIZACION2, 0, " & codcompra & ") SELECT @NUMERO AS NUMERO "
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)
                cmd.Parameters.AddWithValue("@P_TOTALCOMPRA", ValorDecimal(total_compra))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacion1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacion2))
                cmd.CommandText = sql
                dr = cmd.ExecuteReader

                While dr.Read()
                    nroordenpago = dr("NUMERO")
                End While
                dr.Close()
            End If


            sql = ""

            For i = 0 To detFormaPago.Rows.Count - 1
                Dim cotizacionPago1 As String = detFormaPago.Rows(i)("cotizacion1")
                Dim cotizacionPago2 As String = detFormaPago.Rows(i)("cotizacion2")
                Dim importe As String = detFormaPago.Rows(i)("importe")


                cotizacionPago1 = cotizacionPago1.Replace(".", "")
                cotizacionPago1 = cotizacionPago1.Replace(",", ".")

                cotizacionPago2 = cotizacionPago2.Replace(".", "")
                cotizacionPago2 = cotizacionPago2.Replace(",", ".")

                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")


                sql = ""
                sql = "INSERT INTO COMPRASFORMAPAGO(CODPAGO, CODCOMPRA, CODTIPOPAGO, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE) " & _
                      "VALUES(@P_LIN, " & codcompra & ", @P_CODTIPOPAGO, @P_CODMONEDA, @P_COTIZACION1, @P_COTIZACION2, @P_IMPORTE) "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_LIN", detFormaPago.Rows(i)("LIN"))
                cmd.Parameters.AddWithValue("@P_CODTIPOPAGO", detFormaPago.Rows(i)("CODTIPOPAGO"))
                cmd.Parameters.AddWithValue("@P_CODMONEDA", detFormaPago.Rows(i)("CODMONEDA"))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacionPago1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacionPago2))
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            sql = ""

            'Para el caso de que el Cheque tenga mas de un item de Factura se debe unir esta misma boleta en un solo pago para evintar problemas de discrepancia entre TPC o beleria y la tabla cheques
            For i = 0 To detCheque.Rows.Count - 1
                Dim linea As Integer = detCheque.Rows(i)("linea")
                Dim result As DataRow

                result = detFormaPago.Rows.Find(linea)

                Dim cotizacionPago1 As String = result("cotizacion1")
                Dim cotizacionPago2 As String = result("cotizacion2")
                Dim importe As String = result("importe")

                cotizacionPago1 = cotizacionPago1.Replace(".", "")
                cotizacionPago1 = cotizacionPago1.Replace(",", ".")

                cotizacionPago2 = cotizacionPago2.Replace(".", "")
                cotizacionPago2 = cotizacionPago2.Replace(",", ".")

                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")

                Dim coddeb As Long = detCheque.Rows(i)("CodDebito")
                Dim codigoDebito As Long
                Dim adelantado As Byte

                If CDate(detCheque.Rows(i)("VENCIMIENTO")) > CDate(fecha_compra) Then
                    adelantado = 1
                Else
                    adelantado = 0
                End If

                Dim imprimir As Byte = funcion.Descripcion_Tabla("IMPRIMECHEQUE", "TIPODEBITO", "CODTIPODEBITO", detCheque.Rows(i)("CODTIPODEBITO"), codigo_empresa)
                'SI NO TIENE UN DEBITO RELACIONADO SE DEBE INSERTAR UN NUEVO DEBITO


                If coddeb = 0 Then
                    sql = " DECLARE @CODIGODEBITO AS NUMERIC(25), @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, @EXISTE NUMERIC(18) " & _
                    "SET @CODIGODEBITO = (SELECT ISNULL(MAX(CODDEBITO), 0) + 1 FROM DEBITOS) " & _
                          "SET @CONDICION = 10 SET @NUMORDEN = @P_NUMCHEQUE " & _
                    "WHILE @CONDICION = 10 " & _
                    "	BEGIN " & _
                    "		SELECT @EXISTE=ISNULL(MAX(CODDEBITO),0) FROM DEBITOS " & _
                    "       WHERE NUMBOLETA = @NUMORDEN " & _
                    "       AND CODTIPOCHEQUE = @P_CODTIPOCHEQUE  AND NUMCUENTA = @P_CUENTA " & _
                    "       AND CODBANCO = @P_CODBANCO  AND CODEMPRESA = " & codigo_empresa & " " & _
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
                    "INSERT INTO DEBITOS (CODDEBITO, NUMCUENTA, CODBANCO, CODTIPODEBITO, " & _
                    "NUMBOLETA, FECHA, IMPORTE, NUMCEDULA, NOMBRE, APELLIDO, AUTORIZADO, CIAUTORIZADO, " & _
                    " NOMBREBENE, COTIZACION1, COTIZACION2, CODUSUARIO, CODEMPRESA, FECGRA, CODTIPOCHEQUE, FECHAVENCIMIENTO, DEBITADO, ANULADO) " & _
                    " VALUES ( @CODIGODEBITO, @P_CUENTA, @P_CODBANCO , @P_CODTIPODEBITO , @NUMEROCOMPROBANTE, @P_FECHACOMPRA, @P_IMPORTE, '', " & _
                    "'', '', '', '', '" & Replace(detCheque.Rows(i)("BENEFICIARIO") & "", "'", "''") & "', " & " @P_COTIZACION1, @P_COTIZACION2, " & codigo_usuario & ", " & codigo_empresa & ", GETDATE (), @P_CODTIPOCHEQUE,  " & " @P_VENCIMIENTO, " & adelantado & ", 0)"
                    If imprimir = 1 Then
                        sql = sql & "UPDATE CHEQUERA SET ULTIMONUMERO =  @NUMEROCOMPROBANTE " & _
                        "WHERE CODTIPOCHEQUE = @P_CODTIPOCHEQUE AND CODEMPRESA = " & codigo_empresa & " " & _
                        "AND NUMCUENTA = @P_CUENTA AND CODBANCO = @P_CODBANCO"
                    End If

                    sql = sql & " SELECT @CODIGODEBITO AS CODIGODEBITO "

                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@P_NUMCHEQUE", detCheque.Rows(i)("NUMERO") & "")
                    cmd.Parameters.AddWithValue("@P_CUENTA", detCheque.Rows(i)("CUENTA") & "")
                    cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)
                    cmd.Parameters.AddWithValue("@P_VENCIMIENTO", detCheque.Rows(i)("VENCIMIENTO") & "")
                    cmd.Parameters.AddWithValue("@P_CODTIPOCHEQUE", detCheque.Rows(i)("CODTIPOCHEQUE"))
                    cmd.Parameters.AddWithValue("@P_CODBANCO", detCheque.Rows(i)("CODBANCO"))
                    cmd.Parameters.AddWithValue("@P_CODTIPODEBITO", detCheque.Rows(i)("CODTIPODEBITO"))
                    cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                    cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacionPago1))
                    cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacionPago2))
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader
                    While dr.Read()
                        codigoDebito = dr("CODIGODEBITO")
                    End While
                    dr.Close()

                Else
                    sql = " UPDATE DEBITOS SET IMPORTE = IMPORTE + @P_IMPORTE WHERE CODDEBITO = " & coddeb & "  "
                    codigoDebito = coddeb
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                End If


                sql = ""
                sql = "DECLARE @CODAFECTADA NUMERIC(18) " & _
                      "SET @CODAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA),0) + 1 FROM ORDENPAGOCHEQUE) " & _
                      "INSERT INTO ORDENPAGOCHEQUE(CODAFECTADA, CODDEBITO, NROORDEN, CODEMPRESA, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE, IMPORTEPAGO) " & _
                      "VALUES (@CODAFECTADA, " & codigoDebito & ", @P_NROORDEN, " & "" & codigo_empresa & ", @P_CODMONEDA, @P_COTIZACION1, @P_COTIZACION2, @P_IMPORTE, @P_IMPORTE)"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NROORDEN", nroordenpago)
                cmd.Parameters.AddWithValue("@P_CODMONEDA", result("CODMONEDA"))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacionPago1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacionPago2))
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "INSERT INTO COMPRASCHEQUESEMITIDOS(CODPAGO, CODCOMPRA, CODDEBITO, CODMONEDA, IMPORTE, COTIZACION1, COTIZACION2) " & _
                      "VALUES(" & linea & ", " & codcompra & ", " & codigoDebito & ", @P_CODMONEDA, @P_IMPORTE, @P_COTIZACION1, @P_COTIZACION2) "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next


            sql = ""

            For i = 0 To detTarjeta.Rows.Count - 1
                Dim linea As Integer = detTarjeta.Rows(i)("linea")
                Dim result As DataRow

                result = detFormaPago.Rows.Find(linea)


                Dim cotizacionPago1 As String = result("cotizacion1")
                Dim cotizacionPago2 As String = result("cotizacion2")
                Dim importe As String = result("importe")

                cotizacionPago1 = cotizacionPago1.Replace(".", "")
                cotizacionPago1 = cotizacionPago1.Replace(",", ".")

                cotizacionPago2 = cotizacionPago2.Replace(".", "")
                cotizacionPago2 = cotizacionPago2.Replace(",", ".")

                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")


                sql = " "
                sql = "INSERT COMPRASTARJETAS(CODPAGO, CODCOMPRA, CODTARJETA, NUMTARJETA, IMPORTE, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                      "VALUES(" & linea & ", " & codcompra & ", @P_CODTARJETA, @P_NUMTARJETA, @P_IMPORTE, @P_CODMONEDA, @P_COTIZACION1, @P_COTIZACION2) "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NUMTARJETA", detTarjeta.Rows(i)("NUMERO") & "")
                cmd.Parameters.AddWithValue("@P_CODTARJETA", detTarjeta.Rows(i)("CODTARJETA"))
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.Parameters.AddWithValue("@P_CODMONEDA", result("CODMONEDA"))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacionPago1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacionPago2))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            Dim codNCredito As Long = funcion.Validar_Tabla("CODCOMPROBANTE", "TIPOCOMPROBANTE", "NCREDITO", 1, codigo_empresa)
            sql = ""

            For i = 0 To detNotaCredito.Rows.Count - 1
                Dim linea As Integer = detNotaCredito.Rows(i)("linea")
                Dim result As DataRow

                result = detFormaPago.Rows.Find(linea)


                Dim cotizacionPago1 As String = result("cotizacion1")
                Dim cotizacionPago2 As String = result("cotizacion2")
                Dim importe As String = result("importe")

                cotizacionPago1 = cotizacionPago1.Replace(".", "")
                cotizacionPago1 = cotizacionPago1.Replace(",", ".")

                cotizacionPago2 = cotizacionPago2.Replace(".", "")
                cotizacionPago2 = cotizacionPago2.Replace(",", ".")

                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")

                sql = ""
                sql = "INSERT COMPRASNOTACREDITO(CODPAGO, CODCOMPRA, CODCOMPROBANTE, NUMNOTACREDITO, IMPORTE, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                      "VALUES(" & linea & ", " & codcompra & ", " & codNCredito & ", @P_NUMNOTA, @P_IMPORTE, @P_CODMONEDA, @P_COTIZACION1, @P_COTIZACION2) "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NUMNOTA", detNotaCredito.Rows(i)("NUMERO") & "")
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.Parameters.AddWithValue("@P_CODMONEDA", result("CODMONEDA"))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacionPago1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacionPago2))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


            Next

            Dim nid As Long = funcion.Maximo("CODDETORDEN", "COMPRASORDENCOMPRA")

            If nid = 0 Then
                nid = 1
            Else
                nid = nid + 1
            End If

            For i = 0 To detOrdenCompra.Rows.Count - 1
                sql = ""
                sql = "INSERT INTO COMPRASORDENCOMPRA(CODDETORDEN, CODORDENCOMPRA, CODCOMPRA) " & _
                      "VALUES(" & nid & ", @P_CODORDENCOMPRA, " & "" & codcompra & ")"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_CODORDENCOMPRA", detOrdenCompra.Rows(i)("CODORDENCOMPRA"))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                nid += 1
            Next


            For i = 0 To detGastoCompra.Rows.Count - 1


                Dim cotizacionGasto1 As String = detGastoCompra.Rows(i)("COTIZACION1")
                Dim cotizacionGasto2 As String = detGastoCompra.Rows(i)("COTIZACION2")
                Dim importe As String = detGastoCompra.Rows(i)("IMPORTE")

                cotizacionGasto1 = cotizacionGasto1.Replace(".", "")
                cotizacionGasto1 = cotizacionGasto1.Replace(",", ".")

                cotizacionGasto2 = cotizacionGasto2.Replace(".", "")
                cotizacionGasto2 = cotizacionGasto2.Replace(",", ".")

                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")


                sql = ""
                sql = "INSERT INTO COMPRASGASTOS(CODCOMPRA, CODGASTO, CODMONEDA, " & _
                      "COTIZACION1, COTIZACION2, IMPORTE) " & _
                      "VALUES(" & codcompra & ", @P_CODGASTO, @P_CODMONEDA, @P_COTIZACION1, @P_COTIZACION2, @P_IMPORTE)"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_CODGASTO", detGastoCompra.Rows(i)("CODGASTO"))
                cmd.Parameters.AddWithValue("@P_CODMONEDA", detGastoCompra.Rows(i)("CODMONEDA"))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacionGasto1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacionGasto2))
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


            Next

            For i = 0 To detPorcentajePrecio.Rows.Count - 1
                porcentaje = detPorcentajePrecio.Rows(i)("PORCENTAJE")

                porcentaje = porcentaje.Replace(".", "")
                porcentaje = porcentaje.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO COMPRASPORCENPRECIO(CODCOMPRA, CODTIPOCLIENTE, PORCENTAJERECARGO, " & _
                      "CODUSUARIO, CODEMPRESA, FECGRA) " & _
                      "VALUES(" & codcompra & ", @P_CODTIPOCLIENTE, @P_PORCENTAJE, " & codigo_usuario & ", " & "" & codigo_empresa & ", GETDATE())"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_CODTIPOCLIENTE", detPorcentajePrecio.Rows(i)("CODTIPOCLIENTE"))
                cmd.Parameters.AddWithValue("@P_PORCENTAJE", ValorDecimal(porcentaje))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            For i = 0 To detalles.Rows.Count - 1
                For cli = 0 To detPorcentajePrecio.Rows.Count - 1
                    Dim precioMayor As String = "0"

                    If detPorcentajePrecio.Rows(cli)("CODTIPOCLIENTE") = 1 Then
                        precioMayor = detalles.Rows(i)("sugemayo")

                        precioMayor = precioMayor.Replace(".", "")
                        precioMayor = precioMayor.Replace(",", ".")
                    End If

                    If detPorcentajePrecio.Rows(cli)("CODTIPOCLIENTE") = 2 Then
                        precioMayor = detalles.Rows(i)("sugedeta")

                        precioMayor = precioMayor.Replace(".", "")
                        precioMayor = precioMayor.Replace(",", ".")
                    End If

                    Dim cotizacion As String = detalles.Rows(i)("COTIZACION")
                    Dim coheficiente As String = detalles.Rows(i)("COHEFICIENTE")

                    cotizacion = cotizacion.Replace(".", "")
                    cotizacion = cotizacion.Replace(",", ".")

                    coheficiente = coheficiente.Replace(".", "")
                    coheficiente = coheficiente.Replace(",", ".")

                    If precioMayor <> "0" Then
                        sql = ""
                        sql = "DECLARE @CODTIPOCLIENTE AS NUMERIC(9), " & _
                                           "@CODSUCURSAL AS NUMERIC(9), " & _
                                           "@CODPRODUCTO AS NUMERIC(9), " & _
                                           "@CODUSUARIO AS NUMERIC(9), " & _
                                           "@CODEMPRESA AS NUMERIC(9), " & _
                                           "@MONEDAPRODUCTO AS NUMERIC(9), " & _
                                           "@PRECIOVENTA AS NUMERIC(18,5), " & _
                                           "@COTIZACION AS NUMERIC(18,5) " & _
                                   "SET @CODTIPOCLIENTE = @P_CODTIPOCLIENTE " & _
                                   "SET @CODSUCURSAL	= " & codigo_sucursal & " " & _
                                   "SET @CODPRODUCTO	= @P_CODPRODUCTO " & _
                                   "SET @CODUSUARIO	= " & codigo_usuario & " " & _
                                   "SET @CODEMPRESA	= " & codigo_empresa & " " & _
                                   "SET @MONEDAPRODUCTO	= (SELECT CODMONEDA FROM PRODUCTOS WHERE CODPRODUCTO = @P_CODPRODUCTO) " & _
                                   "SET @PRECIOVENTA	= (@P_PRECIOSUGERIDO / @P_COHEFICIENTE) " & _
                                   "SET @COTIZACION	= @P_COTIZACIONPRODUCTO " & _
                                   "IF EXISTS(SELECT PRECIOVENTA FROM PRECIO  " & _
                           "		WHERE CODTIPOCLIENTE = @CODTIPOCLIENTE " & _
                           "		AND CODSUCURSAL = @CODSUCURSAL " & _
                           "		AND CODPRODUCTO = @CODPRODUCTO " & _
                           "		AND CODEMPRESA = @CODEMPRESA) " & _
                           "	BEGIN " & _
                           "		UPDATE PRECIO SET PRECIOVENTA = ROUND(@PRECIOVENTA * @P_COTIZACION1 / @COTIZACION, 5) " & _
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
                           "		@CODPRODUCTO, @MONEDAPRODUCTO, @CODUSUARIO, @CODEMPRESA, ROUND(@PRECIOVENTA * @P_COTIZACION1 / @COTIZACION, " & canDecimales & "), GETDATE()) " & _
                           "	END"

                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@P_CODTIPOCLIENTE", detPorcentajePrecio.Rows(cli)("CODTIPOCLIENTE"))
                        cmd.Parameters.AddWithValue("@P_CODPRODUCTO", detalles.Rows(i)("CODPRODUCTO"))
                        cmd.Parameters.AddWithValue("@P_PRECIOSUGERIDO", ValorDecimal(precioMayor))
                        cmd.Parameters.AddWithValue("@P_COHEFICIENTE", ValorDecimal(coheficiente))
                        cmd.Parameters.AddWithValue("@P_COTIZACIONPRODUCTO", ValorDecimal(cotizacion))
                        cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacion1))
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()

                    End If
                Next cli


            Next


            sql = ""

            For i = 0 To detRetencion.Rows.Count - 1
                Dim linea As Integer = detRetencion.Rows(i)("LINEA")
                Dim resultFp As DataRow

                resultFp = detFormaPago.Rows.Find(linea)

                Dim cotizacionPago1 As String = resultFp("cotizacion1")
                Dim cotizacionPago2 As String = resultFp("cotizacion2")
                Dim importe As String = resultFp("importe")

                cotizacionPago1 = cotizacionPago1.Replace(".", "")
                cotizacionPago1 = cotizacionPago1.Replace(",", ".")

                cotizacionPago2 = cotizacionPago2.Replace(".", "")
                cotizacionPago2 = cotizacionPago2.Replace(",", ".")

                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")
                Dim CodPagoRetencion As Long

                sql = ""


                sql = sql & " DECLARE @CODIGO AS NUMERIC(25) " & vbNewLine & _
                "SET @CODIGO = (SELECT ISNULL(MAX(CODRETEN), 0) + 1 FROM PAGORETENCION) " & vbNewLine & _
                "INSERT INTO PAGORETENCION (CODRETEN, CODUSUARIO, CODEMPRESA, CODSUCURSAL, NUMRETEN, FECHA, " & vbNewLine & _
                " CONCEPTO, VALORRENTA, VALORRENTA2, EXENTA, VALORIVA, MONTO, BASE, IMPORTE, RESPONSABLE, RUCCI, FECGRA, " & vbNewLine & _
                " CODPROVEEDOR, CODMONEDA, COTIZACION1, COTIZACION2, FECHAEMISION, NUMEROEMISION, ESTADO, MONTORENTA, MONTOIVA, CODCOMPROBANTE) " & vbNewLine & _
                " VALUES (@CODIGO, " & codigo_usuario & ", " & codigo_empresa & ", " & codigo_sucursal & ", @P_NUMERORET, @P_FECHARET, " & vbNewLine & _
                " 'RETENCION GENERADA POR COMPRA STOCK', 0, 0, @P_TOTALEXENTA, @P_TOTALIVA, @P_TOTALCOMPRA, @P_TOTALGRAVADA, @P_IMPORTE, " & " '" & Replace(desResponsable, "'", "''") & "', '" & Replace(desUsuario, "'", "''") & "', GETDATE(), " & codigo_proveedor & " ," & codigo_moneda & ", @P_COTIZACIONPAGO1, @P_COTIZACIONPAGO2, " & vbNewLine & _
                " @P_FECHARET, SUBSTRING(@P_NUMERORET, 7,7), 0, 0, @P_IMPORTE, @P_CODCOMPROBANTERET )" & vbNewLine & _
                "UPDATE DETPC SET ULTIMO =  SUBSTRING(@P_NUMERORET, 7,7) " & vbNewLine & _
                "WHERE IP = @P_IP AND CODEMPRESA = " & codigo_empresa & "  " & vbNewLine & _
                "AND CODSUCURSAL = " & CodSucursalLogin & " AND CODCOMPROBANTE = @P_CODCOMPROBANTERET  " & vbNewLine & _
                "SELECT @CODIGO AS CODIGO "


                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NUMERORET", detRetencion.Rows(i)("NUMERORET") & "")
                cmd.Parameters.AddWithValue("@P_FECHARET", detRetencion.Rows(i)("FECHARET") & "")
                cmd.Parameters.AddWithValue("@P_IP", IPmaquina)
                cmd.Parameters.AddWithValue("@P_TOTALEXENTA", ValorDecimal(total_exenta))
                cmd.Parameters.AddWithValue("@P_TOTALIVA", ValorDecimal(total_iva))
                cmd.Parameters.AddWithValue("@P_TOTALCOMPRA", ValorDecimal(total_compra))
                cmd.Parameters.AddWithValue("@P_TOTALGRAVADA", ValorDecimal(total_gravada))
                cmd.Parameters.AddWithValue("@P_IMPORTE", ValorDecimal(importe))
                cmd.Parameters.AddWithValue("@P_COTIZACIONPAGO1", ValorDecimal(cotizacionPago1))
                cmd.Parameters.AddWithValue("@P_COTIZACIONPAGO2", ValorDecimal(cotizacionPago2))
                cmd.Parameters.AddWithValue("@P_CODCOMPROBANTERET", detRetencion.Rows(i)("CODCOMPROBANTERET"))
                cmd.Parameters.AddWithValue("@P_COTIZACION1", ValorDecimal(cotizacion1))
                cmd.Parameters.AddWithValue("@P_COTIZACION2", ValorDecimal(cotizacion2))
                cmd.Parameters.AddWithValue("@P_PORCENTAJERET", ValorDecimal(porcentajeRet))
                cmd.CommandText = sql
                dr = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    CodPagoRetencion = dr("CODIGO")
                    dr.Close()

                End If

                sql = ""

                sql = " INSERT INTO PAGORETENFACTURA (CODRETEN, CODTIPORETEN, CODCOMPRA, IMPMONEDACOMPRA, " & vbNewLine & _
                      " CODMONEDA, COTIZACION1, COTIZACION2, PORCENTAJEIVA, IMPORTEIVA, PORCENTAJERENTA, IMPORTERENTA, " & vbNewLine & _
                      " GRAVADAMR, IVAMR, EXENTAMR, TOTALMR, CUOTA)  " & vbNewLine & _
                      " VALUES(" & CodPagoRetencion & ", NULL, " & codcompra & ", @P_TOTALCOMPRA, " & vbNewLine & _
                      " " & codigo_moneda & ", @P_COTIZACION1, @P_COTIZACION2, " & vbNewLine & _
                      " @P_PORCENTAJERET, @P_IMPORTE, 0, 0, " & vbNewLine & _
                      " @P_TOTALGRAVADA,@P_TOTALIVA, @P_TOTALEXENTA, @P_TOTALCOMPRA, 0) "


                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "INSERT COMPRASRETENCION(CODPAGO, CODCOMPRA, CODRETEN, IMPORTE, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                      "VALUES(" & linea & ", " & codcompra & ", " & CodPagoRetencion & ", @P_IMPORTE, @P_CODMONEDA, @P_COTIZACIONPAGO1, @P_COTIZACIONPAGO2) "

                cmd.Parameters.AddWithValue("@P_CODMONEDA", resultFp("CODMONEDA"))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.Clear()

            'Insertar Auditoria
            auditoria.InsertarMovimiento("Compras", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & " ", numero_compra & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), cotizacion1, cotizacion2, fecha_compra, Now.ToShortDateString, "", total_compra, detalles.Rows.Count, 1, 0, 0, codigo_usuario, codigo_empresa, cmd)

            myTrans.Commit()

            Return codcompra

        Catch ex As Exception
            MsgBox(ex.ToString)

            Try
                myTrans.Rollback("InsertarCompra")
            Catch ex2 As SqlException
                MsgBox(ex2.ToString)
                If (myTrans.Connection Is Nothing) = False Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function

End Class
