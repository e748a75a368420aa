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
                  "VALUES (@CODCOMPRA," & codigo_moneda & ", " & codigo_usuario & ", " & codigo_empresa & ", " & codigo_sucursal & ", " & codigo_proveedor & ", " & codigo_comprobante & ", '" & Replace(numero_compra, "'", "''") & "', @P_FECHACOMPRA, '" & Replace(numresponsable, "'", "''") & "', " & codigo_empresa & ", " & cotizacion1 & ", " & cotizacion2 & ", " & total_exenta & ", " & total_gravada & ", " & total_iva & ", " & total_compra & ", " & total_descuento & ", " & baseImponible & ", GETDATE(), " & codigo_tipogastodet & ", " & codigo_centrocosto & ", " & modalidadPago & ", 0, @P_NROTIMBRADO, " & importeRetencion & ") SELECT @CODCOMPRA AS CODCOMPRA "

            Dim codcompra As Long = 0

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)
            cmd.Parameters.AddWithValue("@P_NROTIMBRADO", nrotimbrado)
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
                                detalles.Rows(i)("Codproducto") & ", " & _
                                codcompra & ", " & _
                                "" & costoBruto & ", " & _
                                costo_promedio & ", " & _
                                costoppmaestro & "," & _
                                "" & cantidad & ", " & _
                                "" & poriva & ", " & _
                                "" & costo & ",GETDATE(), " & _
                                "" & mayorista & ", " & _
                                "" & detalle & ", " & _
                                "" & i & ", " & _
                                detalles.Rows(i)("ActualizarStock") & "," & _
                                "@P_FECHAVCTO" & i & ") " & vbNewLine

                'ACTUALIZAMOS ULTIMO COSTO Y COSTO PONDERADO
                sql = sql & " " & _
                        "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & _
                        "ULTIMOCOSTO = " & ultimocosto & ", " & _
                        "COSTOPP = " & costopp1 & " " & _
                        "WHERE CODPRODUCTO = " & detalles.Rows(i)("Codproducto") & " " & _
                        "" & vbNewLine

                If detalles.Rows(i)("ActualizarStock") = "1" Then
                    sql = sql & " " & _
                           "SET @CODPRODUCTO = " & detalles.Rows(i)("Codproducto") & " " & _
                           "SET @CODSUCURSAL = " & codigo_sucursal & " " & _
                           "SET @FECHA = @P_FECHACOMPRA " & _
                           "SET @CANTIDAD  = " & cantidad & " " & _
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
                      "VALUES (" & codcompra & ", " & detpaganza.Rows(i)("cuota") & ", " & codigo_usuario & ", " & codigo_empresa & ", @P_VENCIMIENTO, " & importe & ", " & importe & ",GETDATE())"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_VENCIMIENTO", detpaganza.Rows(i)("vencimiento") & "")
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
                  "VALUES (@NUMERO, " & codigo_moneda & ", " & codigo_proveedor & ", " & codigo_sucursal & ",  @P_FECHACOMPRA, '', " & total_compra & ", " & codigo_usuario & "," & codigo_empresa & ", GETDATE(), " & cotizacion1 & ", " & cotizacion2 & ", 0, " & codcompra & ") SELECT @NUMERO AS NUMERO "
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)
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
                      "VALUES(" & detFormaPago.Rows(i)("LIN") & ", " & codcompra & ", " & detFormaPago.Rows(i)("CODTIPOPAGO") & ", " & "" & detFormaPago.Rows(i)("CODMONEDA") & ", " & cotizacionPago1 & ", " & cotizacionPago2 & ", " & "" & importe & ") "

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
                    "       AND CODTIPOCHEQUE = " & detCheque.Rows(i)("CODTIPOCHEQUE") & "  AND NUMCUENTA = @P_CUENTA " & _
                    "       AND CODBANCO = " & detCheque.Rows(i)("CODBANCO") & "  AND CODEMPRESA = " & codigo_empresa & " " & _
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
                    " VALUES ( @CODIGODEBITO, @P_CUENTA, " & detCheque.Rows(i)("CODBANCO") & " , " & detCheque.Rows(i)("CODTIPODEBITO") & " , @NUMEROCOMPROBANTE, @P_FECHACOMPRA, " & importe & ", '', " & _
                    "'', '', '', '', '" & Replace(detCheque.Rows(i)("BENEFICIARIO") & "", "'", "''") & "', " & " " & cotizacionPago1 & ", " & cotizacionPago2 & ", " & codigo_usuario & ", " & codigo_empresa & ", GETDATE (), " & detCheque.Rows(i)("CODTIPOCHEQUE") & ",  " & " @P_VENCIMIENTO, " & adelantado & ", 0)"
                    If imprimir = 1 Then
                        sql = sql & "UPDATE CHEQUERA SET ULTIMONUMERO =  @NUMEROCOMPROBANTE " & _
                        "WHERE CODTIPOCHEQUE = " & detCheque.Rows(i)("CODTIPOCHEQUE") & " AND CODEMPRESA = " & codigo_empresa & " " & _
                        "AND NUMCUENTA = @P_CUENTA AND CODBANCO = " & detCheque.Rows(i)("CODBANCO") & ""
                    End If

                    sql = sql & " SELECT @CODIGODEBITO AS CODIGODEBITO "

                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@P_NUMCHEQUE", detCheque.Rows(i)("NUMERO") & "")
                    cmd.Parameters.AddWithValue("@P_CUENTA", detCheque.Rows(i)("CUENTA") & "")
                    cmd.Parameters.AddWithValue("@P_FECHACOMPRA", fecha_compra)
                    cmd.Parameters.AddWithValue("@P_VENCIMIENTO", detCheque.Rows(i)("VENCIMIENTO") & "")
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader
                    While dr.Read()
                        codigoDebito = dr("CODIGODEBITO")
                    End While
                    dr.Close()

                Else
                    sql = " UPDATE DEBITOS SET IMPORTE = IMPORTE + " & importe & " WHERE CODDEBITO = " & coddeb & "  "
                    codigoDebito = coddeb
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                End If


                sql = ""
                sql = "DECLARE @CODAFECTADA NUMERIC(18) " & _
                      "SET @CODAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA),0) + 1 FROM ORDENPAGOCHEQUE) " & _
                      "INSERT INTO ORDENPAGOCHEQUE(CODAFECTADA, CODDEBITO, NROORDEN, CODEMPRESA, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE, IMPORTEPAGO) " & _
                      "VALUES (@CODAFECTADA, " & codigoDebito & ", @P_NROORDEN, " & "" & codigo_empresa & ", " & result("CODMONEDA") & ", " & "" & cotizacionPago1 & ", " & cotizacionPago2 & ", " & "" & importe & ", " & importe & ")"

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NROORDEN", nroordenpago)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "INSERT INTO COMPRASCHEQUESEMITIDOS(CODPAGO, CODCOMPRA, CODDEBITO, CODMONEDA, IMPORTE, COTIZACION1, COTIZACION2) " & _
                      "VALUES(" & linea & ", " & codcompra & ", " & codigoDebito & ", " & "" & result("CODMONEDA") & ", " & "" & importe & ", " & cotizacionPago1 & ", " & cotizacionPago2 & ") "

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
                      "VALUES(" & linea & ", " & codcompra & ", " & detTarjeta.Rows(i)("CODTARJETA") & ", @P_NUMTARJETA, " & importe & ", " & result("CODMONEDA") & ", " & "" & cotizacionPago1 & ", " & cotizacionPago2 & ") "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NUMTARJETA", detTarjeta.Rows(i)("NUMERO") & "")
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
                      "VALUES(" & linea & ", " & codcompra & ", " & codNCredito & ", @P_NUMNOTA, " & importe & ", " & result("CODMONEDA") & ", " & "" & cotizacionPago1 & ", " & cotizacionPago2 & ") "

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NUMNOTA", detNotaCredito.Rows(i)("NUMERO") & "")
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
                      "VALUES(" & nid & ", " & detOrdenCompra.Rows(i)("CODORDENCOMPRA") & ", " & "" & codcompra & ")"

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
                      "VALUES(" & codcompra & ", " & detGastoCompra.Rows(i)("CODGASTO") & ", " & "" & detGastoCompra.Rows(i)("CODMONEDA") & ", " & "" & cotizacionGasto1 & ", " & cotizacionGasto2 & ", " & importe & ")"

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
                      "VALUES(" & codcompra & ", " & detPorcentajePrecio.Rows(i)("CODTIPOCLIENTE") & ", " & "" & porcentaje & ", " & codigo_usuario & ", " & "" & codigo_empresa & ", GETDATE())"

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
                                   "SET @CODTIPOCLIENTE = " & detPorcentajePrecio.Rows(cli)("CODTIPOCLIENTE") & " " & _
                                   "SET @CODSUCURSAL	= " & codigo_sucursal & " " & _
                                   "SET @CODPRODUCTO	= " & detalles.Rows(i)("CODPRODUCTO") & " " & _
                                   "SET @CODUSUARIO	= " & codigo_usuario & " " & _
                                   "SET @CODEMPRESA	= " & codigo_empresa & " " & _
                                   "SET @MONEDAPRODUCTO	= (SELECT CODMONEDA FROM PRODUCTOS WHERE CODPRODUCTO = " & detalles.Rows(i)("CODPRODUCTO") & ") " & _
                                   "SET @PRECIOVENTA	= (" & precioMayor & " / " & coheficiente & ") " & _
                                   "SET @COTIZACION	= " & cotizacion & " " & _
                                   "IF EXISTS(SELECT PRECIOVENTA FROM PRECIO  " & _
                           "		WHERE CODTIPOCLIENTE = @CODTIPOCLIENTE " & _
                           "		AND CODSUCURSAL = @CODSUCURSAL " & _
                           "		AND CODPRODUCTO = @CODPRODUCTO " & _
                           "		AND CODEMPRESA = @CODEMPRESA) " & _
                           "	BEGIN " & _
                           "		UPDATE PRECIO SET PRECIOVENTA = ROUND(@PRECIOVENTA * " & cotizacion1 & " / @COTIZACION, 5) " & _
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
                           "		@CODPRODUCTO, @MONEDAPRODUCTO, @CODUSUARIO, @CODEMPRESA, ROUND(@PRECIOVENTA * " & cotizacion1 & " / @COTIZACION, " & canDecimales & "), GETDATE()) " & _
                           "	END"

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
                " 'RETENCION GENERADA POR COMPRA STOCK', 0, 0, " & total_exenta & ", " & total_iva & ", " & total_compra & ", " & total_gravada & ", " & importe & ", " & " '" & Replace(desResponsable, "'", "''") & "', '" & Replace(desUsuario, "'", "''") & "', GETDATE(), " & codigo_proveedor & " ," & codigo_moneda & ", " & cotizacionPago1 & ", " & cotizacionPago2 & ", " & vbNewLine & _
                " @P_FECHARET, SUBSTRING(@P_NUMERORET, 7,7), 0, 0, " & importe & ", " & detRetencion.Rows(i)("CODCOMPROBANTERET") & " )" & vbNewLine & _
                "UPDATE DETPC SET ULTIMO =  SUBSTRING(@P_NUMERORET, 7,7) " & vbNewLine & _
                "WHERE IP = @P_IP AND CODEMPRESA = " & codigo_empresa & "  " & vbNewLine & _
                "AND CODSUCURSAL = " & CodSucursalLogin & " AND CODCOMPROBANTE = " & detRetencion.Rows(i)("CODCOMPROBANTERET") & "  " & vbNewLine & _
                "SELECT @CODIGO AS CODIGO "


                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@P_NUMERORET", detRetencion.Rows(i)("NUMERORET") & "")
                cmd.Parameters.AddWithValue("@P_FECHARET", detRetencion.Rows(i)("FECHARET") & "")
                cmd.Parameters.AddWithValue("@P_IP", IPmaquina)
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
                      " VALUES(" & CodPagoRetencion & ", NULL, " & codcompra & ", " & total_compra & ", " & vbNewLine & _
                      " " & codigo_moneda & ", " & cotizacion1 & ", " & cotizacion2 & ", " & vbNewLine & _
                      " " & porcentajeRet & ", " & importe & ", 0, 0, " & vbNewLine & _
                      " " & total_gravada & "," & total_iva & ", " & total_exenta & ", " & total_compra & ", 0) "


                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "INSERT COMPRASRETENCION(CODPAGO, CODCOMPRA, CODRETEN, IMPORTE, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                      "VALUES(" & linea & ", " & codcompra & ", " & CodPagoRetencion & ", " & "" & importe & ", " & resultFp("CODMONEDA") & ", " & "" & cotizacionPago1 & ", " & cotizacionPago2 & ") "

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
