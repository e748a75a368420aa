Public Class ComprasTests

    ' One purchase line: 10% VAT, the cost as gross, net and last cost, and the suggested wholesale
    ' price; the product and purchase rates are 1 and the VAT coefficient 1,1.
    Private Function Linea(ByVal producto As Integer, ByVal cantidad As String, ByVal costo As String, ByVal costopp As String, ByVal sugemayo As String, ByVal stock As String) As Object()
        Return {CStr(producto), cantidad, costo, costo, costo, "10", "1,5", costopp, costopp, sugemayo, "0", stock, "1", "1,1", "31/12/2027"}
    End Function

    Private Function Renglones(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("Codproducto,cantidad,costo,costoBruto,UltimoCosto,poriva,FactorPromedio,CostoPPMaestro,Costopp,sugemayo,sugedeta,ActualizarStock,COTIZACION,COHEFICIENTE,FechaVcto", filas)
    End Function

    Private Function FormasPago(ByVal ParamArray filas()() As Object) As DataTable
        Dim dt As DataTable = Tabla("LIN,CODTIPOPAGO,CODMONEDA,cotizacion1,cotizacion2,importe", filas)
        dt.PrimaryKey = {dt.Columns("LIN")}
        Return dt
    End Function

    Private ReadOnly cuotas As DataTable = Tabla("cuota,importe,vencimiento", {"1", "1.500", "20/12/2026"}, {"2", "1.250", "20/01/2027"})

    Private Function Insertar(ByVal c As TaldaRia.Compras, ByVal emp As Integer, ByVal lineas As DataTable, ByVal total As String, Optional ByVal modalidad As Integer = 1,
                              Optional ByVal moneda As Integer = 0, Optional ByVal fecha As String = "20/11/2026", Optional ByVal cotizacion As String = "1",
                              Optional ByVal pagos As DataTable = Nothing, Optional ByVal cheques As DataTable = Nothing, Optional ByVal tarjetas As DataTable = Nothing, Optional ByVal notas As DataTable = Nothing,
                              Optional ByVal ordenes As DataTable = Nothing, Optional ByVal gastos As DataTable = Nothing, Optional ByVal porcentajes As DataTable = Nothing) As Long
        Return c.Insertar(If(moneda = 0, emp, moneda), 1, emp, emp, emp, emp, "001-001-0000001", fecha, cotizacion, "1", "0", total, "0", total, "0", total, "R1", lineas,
                          If(modalidad = 1, cuotas, New DataTable), IP, emp, emp, modalidad, If(ordenes, New DataTable), If(gastos, New DataTable), If(porcentajes, New DataTable),
                          If(pagos, New DataTable), If(cheques, New DataTable), If(tarjetas, New DataTable), If(notas, New DataTable), 0)
    End Function

    <Fact>
    Public Sub Insertar_suma_stock_costos_y_precios_y_Eliminar_devuelve_el_stock()
        Preparar(3400)
        Leer("INSERT INTO ORDENCOMPRA(CODORDENCOMPRA, CODCOMPROBANTE, NUMORDENCOMPRA, CODEMPRESA) VALUES(3400, 3400, 9, 3400) " &
             "INSERT INTO ORDENCOMPRADETALLE(CODORDENCOMPRA, CODPRODUCTO, CANTIDAD, COSTO, PORCENTAJEIVA, LINEANUMERO) VALUES(3400, 3401, 4, 98, 10, 0) " &
             "INSERT INTO GASTOCOMPRA(CODGASTO, NUMGASTO, DESGASTO) VALUES(3400, 'FL', 'Flete')")
        Dim c As New TaldaRia.Compras
        Dim lineas As DataTable = Renglones(Linea(3401, "5", "100", "95", "1.100", "1"), Linea(3402, "2,5", "1.000", "1.000", "0", "1"))
        Dim oid As Long = Insertar(c, 3400, lineas, "2750", ordenes:=Tabla("CODORDENCOMPRA", {3400}),
                                   gastos:=Tabla("CODGASTO,CODMONEDA,COTIZACION1,COTIZACION2,IMPORTE", {3400, 3400, "1", "1", "80"}), porcentajes:=Tabla("CODTIPOCLIENTE,PORCENTAJE", {1, "30"}))
        Assert.True(oid > 0)
        Assert.Equal(15D, c.ProductoSucursal(3401, 3400))
        Assert.Equal(2.5D, CDec(Stock(3402, 3400)))
        Dim producto As DataRow = c.ProductoDatos(3401).Rows(0)
        Assert.Equal(90D, CDec(producto("COSTOANTERIOR")))
        Assert.Equal(100D, CDec(producto("ULTIMOCOSTO")))
        Assert.Equal(95D, CDec(producto("COSTOPP")))
        ' The suggested 1.100 without its VAT; the line with no suggested price keeps none.
        Assert.Equal(1000D, Numero("SELECT PRECIOVENTA FROM PRECIO WHERE CODPRODUCTO = 3401 AND CODTIPOCLIENTE = 1 AND CODEMPRESA = 3400"))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM PRECIO WHERE CODPRODUCTO = 3402"))

        Dim fila As DataRow = c.DsRecorrerDescripcion(oid).Rows(0)
        Assert.Equal("001-001-0000001", fila("NUMCOMPRA"))
        Assert.Equal(2750D, CDec(fila("IMPORTE")))
        Assert.Equal(1D, CDec(fila("NROORDEN")))
        Dim detalle As DataTable = c.DsRecorrerDetalle(oid)
        Assert.Equal(2, detalle.Rows.Count)
        Assert.Equal(2.5D, CDec(detalle.Rows(1)("CANTIDADCOMPRA")))
        Assert.Equal(1.5D, CDec(detalle.Rows(0)("COSTOPROMEDIO")))
        Assert.Equal("20/01/2027", c.DsRecorrerCuotas(oid).Rows(1)("VENCIMIENTO"))
        Assert.Equal(2750D, Numero("SELECT SUM(SALDOCUOTA) FROM FACTURAPAGAR WHERE CODCOMPRA = " & oid))
        Assert.Equal(9D, CDec(c.DsRecorrerOrdenCompra(oid).Rows(0)("NUMORDENCOMPRA")))
        Assert.Equal("Flete", c.DsRecorrerGastoCompra(oid).Rows(0)("DESGASTO"))
        Assert.Equal(30D, CDec(c.DsRecorrerPorcentajePrecio(oid).Rows(0)("PORCENTAJE")))
        Assert.Equal(1, c.DsRecorrerCodigo(3400).Rows.Count)
        ' The lines of an order, read as purchase lines.
        Dim pedido As DataRow = c.DsRecorrerDetalle(3400, 1).Rows(0)
        Assert.Equal(98D, CDec(pedido("COSTOBRUTO")))
        Assert.Equal(95D, CDec(pedido("COSTOPROMEDIO")))

        Assert.True(c.Eliminar(oid, lineas, 3400, 3400, 3400, 1, 3400, "2750", "1", "1", "20/11/2026", "001-001-0000001"))
        Assert.Equal(10D, CDec(Stock(3401, 3400)))
        Assert.Equal(0D, CDec(Stock(3402, 3400)))
        For Each tabla As String In {"COMPRAS", "COMPRASDETALLE", "FACTURAPAGAR", "ORDENPAGO", "COMPRASORDENCOMPRA", "COMPRASGASTOS", "COMPRASPORCENPRECIO"}
            Assert.Equal(0D, Numero("SELECT COUNT(*) FROM " & tabla & " WHERE CODCOMPRA = " & oid))
        Next
        Assert.Equal(2D, Numero("SELECT COUNT(*) FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Compras' AND CODEMPRESA = 3400"))
    End Sub

    <Fact>
    Public Sub Insertar_paga_con_cheque_tarjeta_y_nota_de_credito_y_Eliminar_anula_el_cheque()
        Preparar(3410)
        ' Cheque 100 of the account is issued already, so the new one takes 101. The cheque type's
        ' code (3419) differs from the debit type's.
        Leer("INSERT INTO BANCO(CODBANCO, NUMBANCO, DESBANCO) VALUES(3410, 'IT', 'Itaú') " &
             "INSERT INTO TIPODEBITO(CODTIPODEBITO, NUMTIPODEBITO, DESTIPODEBITO, IMPRIMECHEQUE, CODEMPRESA) VALUES(3410, 'CH', 'Cheque', 1, 3410) " &
             "INSERT INTO TIPOCHEQUE(CODTIPOCHEQUE, NUMTIPOCHEQUE, DESTIPOCHEQUE) VALUES(3419, 'DIF', 'Diferido') " &
             "INSERT INTO CHEQUERA(CODTIPOCHEQUE, NUMCUENTA, CODBANCO, CODEMPRESA, ULTIMONUMERO) VALUES(3419, '111', 3410, 3410, 100) " &
             "INSERT INTO TIPOPAGO(CODTIPOPAGO, NUMTIPOPAGO) VALUES(3410, 'CH') " &
             "INSERT INTO TIPOTARJETA(CODTARJETA, NUMTIPOTARJE, DESTARJETA) VALUES(3410, 'V', 'Visa') " &
             "INSERT INTO DEBITOS(CODDEBITO, NUMCUENTA, CODBANCO, CODTIPOCHEQUE, NUMBOLETA, IMPORTE, CODEMPRESA) VALUES(3410, '111', 3410, 3419, '100', 5, 3410)")
        Dim c As New TaldaRia.Compras
        Dim pagos As DataTable = FormasPago({1, 3410, 3410, "1", "1", "1.000"}, {2, 3410, 3410, "1", "1", "500"}, {3, 3410, 3410, "1", "1", "250"})
        Dim oid As Long = Insertar(c, 3410, Renglones(Linea(3411, "1", "1.750", "1.750", "0", "0")), "1750", pagos:=pagos,
                                   cheques:=Tabla("linea,CodDebito,VENCIMIENTO,CODTIPODEBITO,CUENTA,BENEFICIARIO,NUMERO,CODTIPOCHEQUE,CODBANCO", {1, 0, "20/12/2026", 3410, "111", "Juan Pérez", "100", 3419, 3410}),
                                   tarjetas:=Tabla("linea,CODTARJETA,NUMERO", {2, 3410, "4111"}), notas:=Tabla("linea,NUMERO", {3, "NC-9"}))
        Assert.True(oid > 0)
        Assert.Equal(10D, CDec(Stock(3411, 3410)))
        Dim cheque As DataRow = Leer("SELECT NUMBOLETA, IMPORTE, DEBITADO FROM DEBITOS WHERE CODEMPRESA = 3410 AND CODDEBITO <> 3410").Rows(0)
        Assert.Equal("101", cheque("NUMBOLETA"))
        Assert.Equal(1000D, CDec(cheque("IMPORTE")))
        Assert.Equal(1, CInt(cheque("DEBITADO")))
        Assert.Equal(101D, Numero("SELECT ULTIMONUMERO FROM CHEQUERA WHERE CODEMPRESA = 3410"))
        Assert.Equal(1000D, Numero("SELECT OC.IMPORTEPAGO FROM ORDENPAGOCHEQUE OC, ORDENPAGO O WHERE OC.NROORDEN = O.NROORDEN AND OC.CODEMPRESA = O.CODEMPRESA AND O.CODCOMPRA = " & oid))

        Assert.Equal(3, c.DsRecorrerFormasPago(oid).Rows.Count)
        Assert.Equal("CH", c.DsRecorrerFormasPagoORIGINAL(oid).Rows(0)("NUMTIPOPAGO"))
        Assert.Equal("101", c.DsRecorrerCheque(oid).Rows(0)("NUMCHEQUE"))
        Assert.Equal("4111", c.DsRecorrerTarjeta(oid).Rows(0)("NUMTARJETA"))
        Assert.Equal("NC-9", c.DsRecorrerNotaCredito(oid).Rows(0)("NUMNOTACREDITO"))
        Assert.Equal(3411D, Numero("SELECT CODCOMPROBANTE FROM COMPRASNOTACREDITO WHERE CODCOMPRA = " & oid))

        Assert.True(c.Eliminar(oid, New DataTable, 3410, 3410, 3410, 1, 3410, "1750", "1", "1", "20/11/2026", "1"))
        Assert.Equal(1D, Numero("SELECT COUNT(*) FROM DEBITOS WHERE CODEMPRESA = 3410"))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM ORDENPAGOCHEQUE WHERE CODEMPRESA = 3410"))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM COMPRASFORMAPAGO WHERE CODCOMPRA = " & oid))
    End Sub

    <Fact>
    Public Sub Insertar_con_un_costo_invalido_no_deja_nada()
        Preparar(3420)
        Dim c As New TaldaRia.Compras
        Try
            Insertar(c, 3420, Renglones(Linea(3421, "5", "100", "95", "0", "1"), Linea(3422, "1", "cien", "0", "0", "1")), "600")
        Catch
            ' Without a display the error message box throws.
        End Try
        Assert.Equal(0, c.DsRecorrerCodigo(3420).Rows.Count)
        Assert.Equal(10D, CDec(Stock(3421, 3420)))
        Assert.Equal(90D, Numero("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 3421"))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM ORDENPAGO WHERE CODEMPRESA = 3420"))
    End Sub

    <Fact>
    Public Sub Modificar_rehace_lineas_y_precios_y_ModificarCOPIASOLOTIMBRADO_cambia_el_timbrado()
        Preparar(3430)
        Dim c As New TaldaRia.Compras
        Dim porcentajes As DataTable = Tabla("CODTIPOCLIENTE,PORCENTAJE", {1, "30"})
        Dim oid As Long = Insertar(c, 3430, Renglones(Linea(3431, "5", "100", "95", "1.100", "1"), Linea(3432, "1", "900", "900", "0", "1")), "1400", porcentajes:=porcentajes)
        Dim lineas As DataTable = Renglones(Linea(3431, "4", "120", "100", "0", "1"))
        lineas.Rows(0)("FactorPromedio") = "2,25"
        Assert.True(c.Modificar(oid, 3430, 1, 3430, 3430, 3430, 3430, "001-001-0000001", #11/21/2026#, "1", "1", "0", "480", "0", "480", "0", "480", "R1",
                                lineas, Tabla("cuota,importe,vencimiento", {"1", "480", "21/12/2026"}), False, 3430, 3430, 1, New DataTable, New DataTable, porcentajes, 0,
                                Tabla("Cantidad,CodProducto,NumTpy", {"1", 3431, "TPY-1"})))
        Dim detalle As DataTable = c.DsRecorrerDetalle(oid)
        Assert.Equal(1, detalle.Rows.Count)
        Assert.Equal(2.25D, CDec(detalle.Rows(0)("COSTOPROMEDIO")))
        Assert.Equal(120D, Numero("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 3431"))
        ' The price is now the cost plus the markup.
        Assert.Equal(156D, Numero("SELECT PRECIOVENTA FROM PRECIO WHERE CODPRODUCTO = 3431 AND CODTIPOCLIENTE = 1"))
        Assert.Equal(480D, Numero("SELECT SUM(SALDOCUOTA) FROM FACTURAPAGAR WHERE CODCOMPRA = " & oid))
        Assert.Equal("TPY-1", Valor("SELECT NUMTPY FROM TPY WHERE CODCOMPRA = " & oid))
        Assert.Equal("21/11/2026", c.DsRecorrerDescripcion(oid).Rows(0)("FECHACOMPRA"))

        Assert.True(c.ModificarCOPIASOLOTIMBRADO(oid, 3430, 1, 3430, 3430, 3430, 3430, "", #11/21/2026#, "1", "1", "0", "0", "0", "0", "0", "0", "R1", lineas, New DataTable,
                                                 False, 3430, 3430, 1, New DataTable, New DataTable, porcentajes, 0, New DataTable, "4444"))
        Assert.Equal("4444", c.DsRecorrerDescripcion(oid).Rows(0)("NROTIMBRADO"))
    End Sub

    <Fact>
    Public Sub InsertarCopia_guarda_la_retencion_y_Eliminarcopia_la_borra_con_el_stock()
        Preparar(3440)
        Leer("INSERT INTO TIPOCOMPROBANTE(CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, CODEMPRESA) VALUES(3442, 'RET', 'Retención', 3440) " &
             "INSERT INTO DETPC(IP, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, ULTIMO) VALUES('" & IP & "', 3440, 3440, 3442, 44) " &
             "INSERT INTO TIPODEBITO(CODTIPODEBITO, NUMTIPODEBITO, DESTIPODEBITO, IMPRIMECHEQUE, CODEMPRESA) VALUES(3440, 'CH', 'Cheque', 1, 3440) " &
             "INSERT INTO CHEQUERA(CODTIPOCHEQUE, NUMCUENTA, CODBANCO, CODEMPRESA, ULTIMONUMERO) VALUES(3449, '111', 3440, 3440, 6)")
        Dim c As New TaldaRia.Compras
        Dim lineas As DataTable = Renglones(Linea(3441, "5", "100", "95", "0", "1"), Linea(3442, "2", "1.000", "1.000", "0", "0"))
        Dim oid As Long = c.InsertarCopia(3440, 1, 3440, 3440, 3440, 3440, "001-001-0000002", "20/11/2026", "1", "1", "0", "2272.73", "227.27", "2500", "0", "2272.73", "R1",
                                          lineas, cuotas, IP, 3440, 3440, 1, New DataTable, New DataTable, New DataTable, FormasPago({1, 3440, 3440, "1", "1", "68,18"}),
                                          Tabla("linea,CodDebito,VENCIMIENTO,CODTIPODEBITO,CUENTA,BENEFICIARIO,NUMERO,CODTIPOCHEQUE,CODBANCO", {1, 0, "20/12/2026", 3440, "111", "Juan", "7", 3449, 3440}), New DataTable, New DataTable, 0, "12345678", Tabla("LINEA,CODCOMPROBANTERET,NUMERORET,FECHARET", {1, 3442, "0010010000045", "20/11/2026"}),
                                          "Compras", "ADMIN", IP, "30", "68.18", 3440)
        Assert.True(oid > 0)
        Assert.Equal(15D, CDec(Stock(3441, 3440)))
        Assert.Null(Stock(3442, 3440))
        Assert.Equal(45D, Numero("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = 3440 AND CODCOMPROBANTE = 3442"))
        Assert.Equal(7D, Numero("SELECT ULTIMONUMERO FROM CHEQUERA WHERE CODEMPRESA = 3440"))
        Dim retencion As DataRow = c.DsRecorrerRetencion(oid).Rows(0)
        Assert.Equal("0010010000045", retencion("NUMERORET"))
        Assert.Equal("20/11/2026", retencion("FECHARET"))
        Assert.Equal(68.18D, Numero("SELECT IMPORTEIVA FROM PAGORETENFACTURA WHERE CODCOMPRA = " & oid))
        Assert.Equal("12345678", c.DsRecorrerDescripcion(oid).Rows(0)("NROTIMBRADO"))
        Assert.Equal(68.18D, CDec(c.DsRecorrerDescripcion(oid).Rows(0)("IMPORTERETENCION")))

        Assert.True(c.Eliminarcopia(oid, lineas, 3440, 3440, 3440, 1, 3440, "2500", "1", "1", "20/11/2026", "001-001-0000002"))
        Assert.Equal(10D, CDec(Stock(3441, 3440)))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM PAGORETENCION WHERE CODEMPRESA = 3440"))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM PAGORETENFACTURA WHERE CODCOMPRA = " & oid))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM COMPRAS WHERE CODCOMPRA = " & oid))
    End Sub

    <Fact>
    Public Sub Produccion_inicia_un_lote_con_el_costo_medio_y_lo_actualiza_con_otra_compra()
        Preparar(3450)
        Dim c As New TaldaRia.Compras
        Dim pollitos As DataTable = Tabla("CodProducto,Cantidad,Costo", {3451, 100D, 10D}, {3452, 7D, 1D}, {3451, 50D, 14D})
        Assert.True(c.Produccion(3451, 3450, 1, 3450, 3450, "20/11/2026", "1", "1", pollitos, True, False, 3451))
        ' Another company's lot with the same number, which the second purchase leaves alone.
        Leer("INSERT INTO PRODUCCIONPOLLO(CODPRODUCCION, CODEMPRESA, COSTOACTUAL) SELECT CODPRODUCCION, 3459, 50 FROM PRODUCCIONPOLLO WHERE CODEMPRESA = 3450")
        Dim lote As DataRow = Leer("SELECT CANTIDADCOMPRADA, CANTIDADACTUAL, COSTOACTUAL FROM PRODUCCIONPOLLO WHERE CODEMPRESA = 3450").Rows(0)
        Assert.Equal(150D, CDec(lote("CANTIDADACTUAL")))
        Assert.Equal(12D, CDec(lote("COSTOACTUAL")))
        Assert.Equal(12D, Numero("SELECT COSTOPPALCIERRE FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = 3451 AND CODSUCURSAL = 3450"))

        ' 30 of feed at 5 spread over the 150 chicks adds 1 to the cost of each.
        Assert.True(c.Produccion(3452, 3450, 1, 3450, 3450, "27/11/2026", "1", "1", Tabla("CodProducto,Cantidad,Costo", {3452, 30D, 5D}), False, True, 3451))
        Assert.Equal(13D, Numero("SELECT COSTOACTUAL FROM PRODUCCIONPOLLO WHERE CODEMPRESA = 3450"))
        Assert.Equal(50D, Numero("SELECT COSTOACTUAL FROM PRODUCCIONPOLLO WHERE CODEMPRESA = 3459"))
        Assert.Equal(2D, Numero("SELECT LINEANUMERO FROM PRODUCCIONPOLLODETALLE WHERE CODCOMPRA = 3452"))
    End Sub

    <Fact>
    Public Sub DsAcumuladoFacturasContado_suma_las_compras_al_contado_del_mes()
        Preparar(3460)
        Leer("INSERT INTO MONEDA(CODMONEDA, NUMMONEDA, DESMONEDA, CODEMPRESA) VALUES(3461, 'US', 'Dólares', 3460) " &
             "INSERT INTO PEDIDONOCUBIERTO(CODPRODUCTO, CANTIDADPEN) VALUES(3461, 5) INSERT INTO PEDIDONOCUBIERTO(CODPRODUCTO, CANTIDADPEN) VALUES(3461, 7)")
        Dim c As New TaldaRia.Compras
        Dim sinLineas As DataTable = Renglones()
        Dim editada As Long = Insertar(c, 3460, sinLineas, "1000", modalidad:=0)
        Insertar(c, 3460, sinLineas, "300", modalidad:=0, fecha:="02/11/2026")
        Insertar(c, 3460, sinLineas, "10", modalidad:=0, moneda:=3461, cotizacion:="7000")
        Insertar(c, 3460, sinLineas, "50", modalidad:=0, fecha:="31/10/2026")
        Insertar(c, 3460, sinLineas, "70", modalidad:=1)
        Dim acumulado As DataRow = c.DsAcumuladoFacturasContado(3460, "25/11/2026", 3460, editada).Rows(0)
        Assert.Equal(300D, CDec(acumulado("TOTALGRAVADAMONEDACOMPRA")))
        Assert.Equal(70000D, CDec(acumulado("TOTALGRAVADAOTRAMONEDA")))

        Dim pedidos As DataRow() = c.DsRecorrerPedidosNoCubiertos(3460).Select("CODPRODUCTO = 3461")
        Assert.Equal(12D, CDec(pedidos(0)("CANTPENDIENTE")))
    End Sub

End Class
