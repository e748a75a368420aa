Imports Venta = MineNex.Ventas

Public Class VentasTests

    Private Shared ReadOnly Fecha As Date = #12/15/2026#

    ' A sale of the detail lines through insertar as the sale screen calls it, on credit in two
    ' instalments, paid with the given forms (cash, cheque, card, credit note), on the company's
    ' route and driver or, without reparto, on none ("0").
    Friend Shared Function Vender(ByVal e As Long, ByVal detalles As DataTable, ByVal stocknegativo As String, Optional ByVal cobro As Boolean = False, Optional ByVal reparto As Boolean = True) As Long
        Dim formas As DataTable = Tabla("Linea CodForCobro CodMoneda Cotizacion1 Cotizacion2 Importe")
        If cobro Then
            formas = Tabla("Linea CodForCobro CodMoneda Cotizacion1 Cotizacion2 Importe",
                           New Object() {1L, e * 10 + 1, e, "1", "1", "1.000"}, New Object() {2L, e * 10 + 2, e, "1", "1", "1.300"},
                           New Object() {3L, e * 10 + 3, e, "1", "1", "1.000"}, New Object() {4L, e * 10 + 4, e, "1", "1", "300"})
        End If
        formas.PrimaryKey = {formas.Columns("Linea")}
        Dim cheques As DataTable = Tabla("Linea CodBanco CodEstado Vencimiento Numero Librador", New Object() {2L, e, 1L, "20/12/2026", "123", "Juan"})
        Dim tarjetas As DataTable = Tabla("Linea CodTarjeta Numero", New Object() {3L, e, "4444"})
        Dim notas As DataTable = Tabla("Linea Numero", New Object() {4L, "NC-9"})
        If Not cobro Then cheques.Clear() : tarjetas.Clear() : notas.Clear()
        Dim cuotas As DataTable = Tabla("cuota vencimiento importe", New Object() {1L, "15/01/2027", "1.650"}, New Object() {2L, "15/02/2027", "1.650"})
        Return New Venta().insertar(e, 1, e, e, e, e, "", Fecha, "1", "1", "0", "3000", "300", "0", "0", e, 0, "1", detalles, cuotas, "1", "PC1", 1, "Calle 1", "PC1", e,
                                     "0", "0", If(reparto, e.ToString, "0"), e, e, If(reparto, e.ToString, "0"), "001", "2,5", "001", "002", 1, "0", formas, cheques, tarjetas, notas, "0", stocknegativo, "T1")
    End Function

    <Fact>
    Public Sub Insertar_guarda_venta_lineas_cuotas_cobro_y_baja_el_stock()
        Empresa(2001)
        Leer("INSERT INTO TIPOFORMACOBRO(CODFORCOBRO, NUMFORCOBRO) SELECT 20011, 'EF' UNION ALL SELECT 20012, 'CH' UNION ALL SELECT 20013, 'TJ' UNION ALL SELECT 20014, 'NC' " &
             "INSERT INTO BANCO(CODBANCO, NUMBANCO, DESBANCO) VALUES(2001, 'B1', 'Banco') INSERT INTO TIPOTARJETA(CODTARJETA, NUMTIPOTARJE, DESTARJETA) VALUES(2001, 'T1', 'Tarjeta')")
        Dim cod As Long = Vender(2001, Lineas(2001, "3", "2,5"), "1", True)
        Assert.NotEqual(0L, cod)

        Dim venta As DataRow = Leer("SELECT NUMVENTA, NUMVENTATIMBRADO, ESTADO, TOTALGRAVADA FROM VENTAS WHERE CODVENTA = " & cod).Rows(0)
        Assert.Equal("0010020000042", venta("NUMVENTA"))
        Assert.Equal(42D, CDec(venta("NUMVENTATIMBRADO")))
        Assert.Equal(3000D, CDec(venta("TOTALGRAVADA")))
        Assert.Equal(42D, Ultimo(2001))
        Dim renglones As DataTable = Leer("SELECT CODPRODUCTO, CANTIDADVENTA, LINEANUMERO FROM VENTASDETALLE WHERE CODVENTA = " & cod & " ORDER BY LINEANUMERO")
        Assert.Equal(2, renglones.Rows.Count)
        Assert.Equal(2.5D, CDec(renglones.Rows(1)("CANTIDADVENTA")))
        ' The product with stock goes down; the one with no row at the branch starts negative.
        Assert.Equal(7D, Stock(200101, 2001))
        Assert.Equal(-2.5D, Stock(200102, 2001))

        Dim cuotas As DataTable = New Venta().DsRecorrerCuotas(cod)
        Assert.Equal(2, cuotas.Rows.Count)
        Assert.Equal(1650D, CDec(Valor("SELECT SALDOCUOTA FROM FACTURACOBRAR WHERE CODNUMEROCUOTA = 2 AND CODVENTA = " & cod)))
        Dim ingreso As Long = CLng(Valor("SELECT CODINGRESO FROM CAJAFACTURASCOBRADAS WHERE CODVENTA = " & cod))
        Assert.Equal(4, New Venta().DsRecorrerFormasCobro(ingreso).Rows.Count)
        ' A second lookup on the same instance gives the cheque once.
        Dim v As New Venta
        v.DsRecorrerCheque(ingreso)
        Dim cheques As DataTable = v.DsRecorrerCheque(ingreso)
        Assert.Equal(1, cheques.Rows.Count)
        Dim cheque As DataRow = cheques.Rows(0)
        Assert.Equal("123", cheque("NUMERO"))
        Assert.Equal("20/12/2026", cheque("VENCIMIENTO"))
        Assert.Equal(1300D, CDec(Valor("SELECT IMPORTE FROM CAJACHEQUESRECIBIDOS WHERE CODINGRESO = " & ingreso)))
        Assert.Equal("4444", New Venta().DsRecorrerTarjeta(ingreso).Rows(0)("NUMERO"))
        Assert.Equal("NC-9", New Venta().DsRecorrerNotaCredito(ingreso).Rows(0)("NUMERO"))
        Assert.Equal(1, Leer("SELECT * FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Ventas' AND CODEMPRESA = 2001 AND NUMERO = '0010020000042'").Rows.Count)

        Dim cabecera As DataRow = New Venta().DsRecorrerDescripcion(cod, 2001).Tables(0).Rows(0)
        Assert.Equal("Benítez, Ana", cabecera("NOMBRECLIENTE"))
        Assert.Equal("15/12/2026", cabecera("FECHAVENTA"))
        Dim detalle As DataTable = New Venta().DsRecorrerDetalle(cod)
        Assert.Equal(200101D, CDec(detalle.Rows(0)("CODPRODUCTO")))
    End Sub

    <Fact>
    Public Sub Una_venta_sin_ruta_ni_chofer_se_lee_de_vuelta()
        Empresa(2014)
        Dim cod As Long = Vender(2014, Lineas(2014, "1"), "1", reparto:=False)
        Dim cabecera As DataTable = New Venta().DsRecorrerDescripcion(cod, 2014).Tables(0)
        Assert.Equal(1, cabecera.Rows.Count)
        Assert.True(IsDBNull(cabecera.Rows(0)("CODCHOFER")))
    End Sub

    <Fact>
    Public Sub El_numero_de_factura_ocupado_no_se_da_dos_veces()
        Empresa(2002)
        Leer("INSERT INTO VENTAS(CODVENTA, NUMVENTA, CODSUCURSAL, CODCOMPROBANTE, NROTIMBRADO, CODEMPRESA, ESTADO) " &
             "SELECT ISNULL(MAX(CODVENTA), 0) + 1, '0010020000042', 2002, 2002, 'T1', 2002, 0 FROM VENTAS")
        Dim primera As Long = Vender(2002, Lineas(2002, "1"), "1")
        Dim segunda As Long = Vender(2002, Lineas(2002, "1"), "1")
        Assert.Equal("0010020000043", Valor("SELECT NUMVENTA FROM VENTAS WHERE CODVENTA = " & primera))
        Assert.Equal("0010020000044", Valor("SELECT NUMVENTA FROM VENTAS WHERE CODVENTA = " & segunda))
        Assert.Equal(44D, Ultimo(2002))
        Assert.Equal(8D, Stock(200201, 2002))
    End Sub

    <Fact>
    Public Sub Sin_contador_de_la_terminal_la_venta_se_numera_desde_1()
        Empresa(2018)
        Leer("DELETE FROM DETPC WHERE CODEMPRESA = 2018")
        Dim cod As Long = Vender(2018, Lineas(2018, "1"), "1")
        Assert.Equal("0010020000001", Valor("SELECT NUMVENTA FROM VENTAS WHERE CODVENTA = " & cod))
    End Sub

    <Fact>
    Public Sub Sin_stock_suficiente_la_venta_no_deja_nada()
        Empresa(2003)
        ' The second line asks for more than the branch holds and overselling is not allowed; the
        ' screen's warning (a message box) ends the call, and the whole sale is undone.
        Try
            Assert.Equal(0L, Vender(2003, Lineas(2003, "2", "1"), "0"))
        Catch ex As Exception
        End Try
        Assert.Equal(0, Leer("SELECT * FROM VENTAS WHERE CODEMPRESA = 2003").Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM FACTURACOBRAR WHERE CODEMPRESA = 2003").Rows.Count)
        Assert.Equal(10D, Stock(200301, 2003))
        Assert.Equal(41D, Ultimo(2003))
    End Sub

    <Fact>
    Public Sub Eliminar_guarda_la_copia_con_paVentasEli_y_devuelve_el_stock()
        Empresa(2004)
        Dim detalles As DataTable = Lineas(2004, "3", "1")
        Dim cod As Long = Vender(2004, detalles, "1")
        Dim v As New Venta
        Assert.True(v.InsertarAuditoria(cod, 1, 2))
        Assert.Equal(2D, CDec(Valor("SELECT ACCION FROM VENTAS_ELI WHERE CODVENTA = " & cod)))
        Assert.Equal(2, Leer("SELECT * FROM VENTASDETALLE_ELI WHERE CODVENTA = " & cod).Rows.Count)
        Assert.True(v.eliminar(cod, 2004, detalles, New Venta().DsRecorrerCuotas(cod), 1, 2004, "0010020000042", 2004, 2004, 2004, "3.300", "1", "1", 0, "15/12/2026"))
        Assert.Equal(0, Leer("SELECT * FROM VENTAS WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM VENTASDETALLE WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM FACTURACOBRAR WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(10D, Stock(200401, 2004))
        Assert.Equal(0D, Stock(200402, 2004))
        ' paVentasEli answers 10 for a sale that does not exist, and nothing is copied.
        Assert.False(v.InsertarAuditoria(cod, 1, 2))
        Assert.Equal(1, Leer("SELECT * FROM VENTAS_ELI WHERE CODVENTA = " & cod).Rows.Count)
    End Sub

    <Fact>
    Public Sub Anular_deja_la_venta_en_estado_1_sin_cobro_ni_cuotas_y_devuelve_el_stock()
        Empresa(2005)
        Dim detalles As DataTable = Lineas(2005, "4")
        Dim cod As Long = Vender(2005, detalles, "0", True)
        Assert.Equal(6D, Stock(200501, 2005))
        Dim ingreso As Long = CLng(Valor("SELECT CODINGRESO FROM CAJAFACTURASCOBRADAS WHERE CODVENTA = " & cod))
        Assert.True(New Venta().Anular(cod, 2005, detalles, New Venta().DsRecorrerCuotas(cod), 2005, 2005, "0010020000042", 2005, "1", "1", "15/12/2026", 2005, "Benítez, Ana", "3300", 1))
        Assert.Equal(1, CInt(Valor("SELECT ESTADO FROM VENTAS WHERE CODVENTA = " & cod)))
        Assert.Equal(10D, Stock(200501, 2005))
        Assert.Equal(0, Leer("SELECT * FROM FACTURACOBRAR WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM CAJAINGRESOS WHERE CODINGRESO = " & ingreso).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM CAJACHEQUESRECIBIDOS WHERE CODINGRESO = " & ingreso).Rows.Count)
    End Sub

    <Fact>
    Public Sub Anular_una_venta_deja_el_cobro_de_las_otras_facturas_del_mismo_recibo()
        Empresa(2020)
        Dim detalles As DataTable = Lineas(2020, "1")
        Dim cod As Long = Vender(2020, detalles, "1", True)
        Dim otra As Long = Vender(2020, Lineas(2020, "1"), "1")
        ' The same receipt also paid the other invoice.
        Dim ingreso As Long = CLng(Valor("SELECT CODINGRESO FROM CAJAFACTURASCOBRADAS WHERE CODVENTA = " & cod))
        Leer("INSERT INTO CAJAFACTURASCOBRADAS(CODINGRESO, CODVENTA) VALUES(" & ingreso & ", " & otra & ")")
        Assert.True(New Venta().Anular(cod, 2020, detalles, New Venta().DsRecorrerCuotas(cod), 2020, 2020, "0010020000042", 2020, "1", "1", "15/12/2026", 2020, "Benítez, Ana", "3300", 1))
        Assert.Equal(1, CInt(Valor("SELECT ESTADO FROM VENTAS WHERE CODVENTA = " & cod)))
        Assert.Equal(0, Leer("SELECT * FROM CAJAFACTURASCOBRADAS WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(ingreso, CLng(Valor("SELECT CODINGRESO FROM CAJAFACTURASCOBRADAS WHERE CODVENTA = " & otra)))
        Assert.Equal(1, Leer("SELECT * FROM CAJAINGRESOS WHERE CODINGRESO = " & ingreso).Rows.Count)
        Assert.Equal(4, Leer("SELECT * FROM CAJAFORMACOBRO WHERE CODINGRESO = " & ingreso).Rows.Count)
        Assert.Equal(1, Leer("SELECT * FROM CAJACHEQUESRECIBIDOS WHERE CODINGRESO = " & ingreso).Rows.Count)
    End Sub

    <Fact>
    Public Sub Anular_una_venta_sin_lineas_la_deja_en_estado_1()
        Empresa(2015)
        Dim cod As Long = Vender(2015, Lineas(2015), "1")
        Assert.True(New Venta().Anular(cod, 2015, Lineas(2015), New Venta().DsRecorrerCuotas(cod), 2015, 2015, "0010020000042", 2015, "1", "1", "15/12/2026", 2015, "Benítez, Ana", "0", 1))
        Assert.Equal(1, CInt(Valor("SELECT ESTADO FROM VENTAS WHERE CODVENTA = " & cod)))
    End Sub

    <Fact>
    Public Sub Modificar_devuelve_el_stock_anterior_y_descuenta_el_nuevo()
        Empresa(2006)
        Dim cod As Long = Vender(2006, Lineas(2006, "3"), "1")
        Dim cuotas As DataTable = Tabla("cuota vencimiento importe", New Object() {0L, "15/01/2027", "5.500"})
        Assert.True(New Venta().Modificar(cod, 2006, 1, 2006, 2006, 2006, 2006, "0010020000042", Fecha, "1", "1", "0", "5000", "500", "0", "0", 2006, 0, "1",
                                           Lineas(2006, "1", "4"), cuotas, "1", "PC1", 1, "", "PC1", 2006, "0", "0", 2006, 2006, 2006, 2006, 1, "3", "001"))
        Assert.Equal(9D, Stock(200601, 2006))
        Assert.Equal(-4D, Stock(200602, 2006))
        Assert.Equal(2, Leer("SELECT * FROM VENTASDETALLE WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(5500D, CDec(Valor("SELECT IMPORTECUOTA FROM FACTURACOBRAR WHERE CODVENTA = " & cod)))
        Assert.Equal(5000D, CDec(Valor("SELECT TOTALGRAVADA FROM VENTAS WHERE CODVENTA = " & cod)))
    End Sub

    <Fact>
    Public Sub Modificar_a_otra_sucursal_devuelve_el_stock_a_la_sucursal_de_la_venta()
        Empresa(2016)
        Leer("INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(2017, '002', 'Sucursal 2017', 2016) " &
             "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL) VALUES(201601, 2017, 10, 10)")
        Dim cod As Long = Vender(2016, Lineas(2016, "3"), "1")
        Dim cuotas As DataTable = Tabla("cuota vencimiento importe", New Object() {0L, "15/01/2027", "3.300"})
        Assert.True(New Venta().Modificar(cod, 2016, 1, 2016, 2017, 2016, 2016, "0010020000042", Fecha, "1", "1", "0", "3000", "300", "0", "0", 2016, 0, "1",
                                           Lineas(2016, "3"), cuotas, "1", "PC1", 1, "", "PC1", 2016, "0", "0", 2016, 2016, 2016, 2016, 1, "3", "001"))
        Assert.Equal(10D, Stock(201601, 2016))
        Assert.Equal(7D, Stock(201601, 2017))
    End Sub

    <Fact>
    Public Sub ModificaEstado_autoriza_y_reparte_el_total_en_cuotas_que_suman_el_total()
        Empresa(2007)
        Dim cod As Long = Vender(2007, Lineas(2007, "1"), "1")
        Leer("UPDATE VENTAS SET ESTADO = 9 WHERE CODVENTA = " & cod & " DELETE FROM FACTURACOBRAR WHERE CODVENTA = " & cod)
        Dim generar As DataTable = Tabla("autorizado codventa NumeroCuotas DiasVencimiento CantDecimales PrimerVencimiento TotalFactura",
                                         New Object() {True, cod, 3, 30, 0, #12/15/2026#, 100D})
        Assert.True(New Venta().ModificaEstado(generar, 1, 2007))
        Assert.Equal(0, CInt(Valor("SELECT ESTADO FROM VENTAS WHERE CODVENTA = " & cod)))
        Dim cuotas As DataTable = Leer("SELECT CODNUMEROCUOTA, IMPORTECUOTA, CONVERT(VARCHAR(10), FECHAVCTO, 103) AS VENCE FROM FACTURACOBRAR WHERE CODVENTA = " & cod & " ORDER BY CODNUMEROCUOTA")
        Assert.Equal(3, cuotas.Rows.Count)
        Assert.Equal(33D, CDec(cuotas.Rows(0)("IMPORTECUOTA")))
        Assert.Equal(34D, CDec(cuotas.Rows(2)("IMPORTECUOTA")))
        Assert.Equal("14/01/2027", cuotas.Rows(0)("VENCE"))
    End Sub

    <Fact>
    Public Sub Comision_promedio_y_de_lineas_y_garantia_quedan_en_la_venta()
        Empresa(2008)
        Dim detalles As DataTable = Lineas(2008, "1", "1")
        Dim cod As Long = Vender(2008, detalles, "1")
        Dim v As New Venta
        Assert.True(v.ActualizaPromedioComision(cod, 2008, detalles, detalles, 2008, 2008, "1", 2008, "1", "1", "15/12/2026", 2008, "", "7,5", 1))
        Assert.Equal(7.5D, CDec(Valor("SELECT PROMEDIOCOMISION FROM VENTAS WHERE CODVENTA = " & cod)))
        detalles.Rows(1)("porcencomi") = "4"
        Assert.True(v.ModificarComision(cod, 2008, 1, 2008, 2008, 2008, 2008, "1", Fecha, "1", "1", "0", "0", "0", "0", "0", 2008, 0, "1", detalles, detalles, "1", "PC1", 1, "", "PC1", 2008, "0", "0", 0, 0, 0, 0, 1, "0", "001"))
        Assert.Equal(4D, CDec(Valor("SELECT PORCENCOMI FROM VENTASDETALLE WHERE CODPRODUCTO = 200802 AND CODVENTA = " & cod)))
        Assert.Equal(2.5D, CDec(Valor("SELECT PORCENCOMI FROM VENTASDETALLE WHERE CODPRODUCTO = 200801 AND CODVENTA = " & cod)))
        Dim garantia As DataTable = Tabla("CODPRODUCTO SERIE GARANTIA TIPOGARANTIA FECINIGARANTIA FECFINGARANTIA", New Object() {200801L, "S-1", 12, "1", "15/12/2026", ""})
        Assert.True(v.GenerarGarantia(cod, "0", "2008", 2008, 1, garantia))
        Assert.True(v.GenerarGarantia(cod, "0", "2008", 2008, 1, garantia))
        Dim fila As DataRow = Leer("SELECT SERIE, FECFINGARANTIA, CODCLIENTEFINAL FROM VENTASGARANTIA WHERE CODVENTA = " & cod).Rows(0)
        Assert.Equal("S-1", fila("SERIE"))
        Assert.True(IsDBNull(fila("FECFINGARANTIA")) AndAlso IsDBNull(fila("CODCLIENTEFINAL")))
        Assert.Equal(1, Leer("SELECT * FROM VENTASGARANTIA WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(1, CInt(Valor("SELECT ENTREGADO FROM VENTAS WHERE CODVENTA = " & cod)))
    End Sub

    <Fact>
    Public Sub Las_versiones_anteriores_de_insertar_numeran_y_bajan_el_stock()
        Empresa(2010)
        Dim cuotas As DataTable = Tabla("cuota vencimiento importe", New Object() {1L, "15/01/2027", "1.100"})
        Dim formas As DataTable = Tabla("Linea")
        formas.PrimaryKey = {formas.Columns(0)}
        Dim antes As Long = New Venta().insertar_ANTES(2010, 1, 2010, 2010, 2010, 2010, "", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2010, 0, "1", Lineas(2010, "1"), cuotas, "1", "PC1", 1, "", "PC1", 2010,
                                                       "0", "0", 2010, 2010, 2010, 2010, "001", "0", "001", "003")
        Dim otra As Long = New Venta().insertar_15022013(2010, 1, 2010, 2010, 2010, 2010, "", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2010, 0, "1", Lineas(2010, "2"), cuotas, "1", "PC1", 1, "", "PC1", 2010,
                                                         "0", "0", 2010, 2010, 2010, 2010, "001", "0", "001", "003", 1, "0", formas, Tabla("Linea"), Tabla("Linea"), Tabla("Linea"))
        Assert.Equal("001003000042", Valor("SELECT NUMVENTA FROM VENTAS WHERE CODVENTA = " & antes))
        Assert.Equal("0010030000043", Valor("SELECT NUMVENTA FROM VENTAS WHERE CODVENTA = " & otra))
        Assert.Equal(7D, Stock(201001, 2010))
        Assert.Equal(2, Leer("SELECT * FROM FACTURACOBRAR WHERE CODEMPRESA = 2010").Rows.Count)
    End Sub

    <Fact>
    Public Sub Insertar_ANTES_guarda_la_linea_que_no_viene_de_un_pedido()
        Empresa(2019)
        ' A line typed on the sale, not taken from an order, has no order line.
        Dim detalles As DataTable = Lineas(2019, "2,5")
        detalles.Rows(0)("LINEAPEDIDO") = DBNull.Value
        Dim cod As Long = New Venta().insertar_ANTES(2019, 1, 2019, 2019, 2019, 2019, "", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2019, 0, "1", detalles, Tabla("cuota vencimiento importe"), "1", "PC1", 1, "", "PC1", 2019,
                                                     "0", "0", 2019, 2019, 2019, 2019, "001", "0", "001", "003")
        Assert.NotEqual(0L, cod)
        Dim linea As DataRow = Leer("SELECT CANTIDADVENTA, PORCENCOMI, LINEAPEDIDO FROM VENTASDETALLE WHERE CODVENTA = " & cod).Rows(0)
        Assert.Equal(2.5D, CDec(linea("CANTIDADVENTA")))
        Assert.Equal(2.5D, CDec(linea("PORCENCOMI")))
        Assert.True(IsDBNull(linea("LINEAPEDIDO")))
        Assert.Equal(7.5D, Stock(201901, 2019))
    End Sub

    <Fact>
    Public Sub Consultas_de_precio_stock_y_listas()
        Empresa(2009)
        Leer("INSERT INTO PRECIO(CODPRODUCTO, CODEMPRESA, CODSUCURSAL, CODTIPOCLIENTE, CODMONEDA, CODPRIORIDAD, CODLISTA, PRECIOVENTA) VALUES(200901, 2009, 2009, 1, 2009, 1, 2009, 1500)")
        ' The same product has a price in another branch and list, which the lookups leave out.
        Leer("INSERT INTO PRECIO(CODPRODUCTO, CODEMPRESA, CODSUCURSAL, CODTIPOCLIENTE, CODMONEDA, CODPRIORIDAD, CODLISTA, PRECIOVENTA) VALUES(200901, 2009, 1, 1, 2009, 1, 1, 900)")
        Dim v As New Venta
        Assert.Equal(1500D, CDec(v.ProductoPrecio(200901, 2009, 2009).Rows(0)("PRECIOVENTA")))
        Dim dr As SqlDataReader = v.Producto_Sucursal(200901, 2009)
        Assert.True(dr.Read())
        Assert.Equal(10D, CDec(dr(0)))
        dr.Close()
        Assert.Equal("Yerba", v.ProductoDatos(200901).Rows(0)("DESPRODUCTO"))
        Assert.Equal(1, v.Existencia_total_Producto(200901, 2009).Tables(0).Rows.Count)
        Assert.Equal(1, v.DsIva(2009).Tables(0).Rows.Count)
        Assert.Equal(1500D, CDec(v.Producto_Precio(200901, 2009, 2009).Tables(0).Rows.Cast(Of DataRow).Single()("PRECIOVENTA")))
        Dim datos As DataRow = v.Productos_Datos(200901, 2009, 2009, 2009, 2009).Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal("Yerba", datos("DESPRODUCTO"))
        Assert.Equal("Lista", datos("DESLISTA"))
        Assert.Equal(1, v.DsDescuento(2009).Tables(0).Rows.Count)
        Leer("INSERT INTO VENTASCONFIG(CODCONFIG, CODEMPRESA, STOCKNEGATIVO) SELECT ISNULL(MAX(CODCONFIG), 0) + 1, 2009, 1 FROM VENTASCONFIG")
        dr = v.BuscarConfiguracion(2009)
        Assert.True(dr.Read())
        Assert.Equal(1, CInt(dr("STOCKNEGATIVO")))
        dr.Close()

        Dim cod As Long = Vender(2009, Lineas(2009, "1", "2"), "1")
        Assert.Equal(2009L, v.DevuelveMoneda(cod))
        Assert.Equal(1, v.DsRecorrerCodigo(2009, 1).Tables(0).Rows.Count)
        Assert.Equal(1, v.DsRecorrerCodigoSursalPertenece(2009, 1, "2009").Tables(0).Rows.Count)
        Assert.Equal(1, v.DsRecorrerCodigoEntregado(2009, 1, 0).Tables(0).Rows.Count)
        Assert.Equal(0, v.DsRecorrerCodigoSursalPerteneceEntregado(2009, 1, "2009", 1).Tables(0).Rows.Count)
        dr = v.drDetalle(cod)
        Assert.True(dr.Read() AndAlso dr.Read())
        Assert.Equal(2D, CDec(dr("CANTIDADVENTA")))
        dr.Close()
        dr = v.drfaccob(cod)
        Assert.True(dr.Read())
        dr.Close()
        Leer("UPDATE VENTAS SET ESTADO = 9 WHERE CODVENTA = " & cod)
        dr = v.CargarComprobantes(2009, " AND V.CODVENTA = " & cod)
        Assert.True(dr.Read())
        Assert.Equal("Benítez, Ana", dr("NOMBRECLIENTE"))
        dr.Close()

        Leer("INSERT INTO PEDIDO(CODPEDIDO, NUMPEDIDO, CODCLIENTE, CODMONEDA, CODVENDEDOR, CODSUCURSAL, CODCOMPROBANTE, CODCONDICION, CODLISTA, CODUSUARIO, ESTADO) VALUES(2009, '5', 2009, 2009, 2009, 2009, 2009, 2009, 2009, 1, 1) " &
             "INSERT INTO PEDIDODETALLE(CODPEDIDO, CODPRODUCTO, CANTIDADPEDIDO, LINEANUMERO) VALUES(2009, 200901, 3, 1)")
        Assert.Equal("5", v.RecorrerDescripcionPedido(2009).Rows(0)("NUMPEDIDO"))
        Assert.Equal(3D, CDec(v.RecorrerDetallePedido(2009).Rows(0)("CANTIDADPEDIDO")))
        Leer("INSERT INTO PRESUPUESTOVENTAS(CODPRESUPUESTO, NUMPRESUPUESTO, CODEMPRESA, ESTADO) SELECT ISNULL(MAX(CODPRESUPUESTO), 0) + 1, 8, 2009, 2 FROM PRESUPUESTOVENTAS")
        Assert.Equal(2L, v.Validar_Presupuesto("CODPRESUPUESTO", "PRESUPUESTOVENTAS", "NUMPRESUPUESTO", "8", "2009"))
        Assert.Equal(0L, v.Validar_Presupuesto("CODPRESUPUESTO", "PRESUPUESTOVENTAS", "NUMPRESUPUESTO", "9", "2009"))
        Leer("INSERT INTO PRESUPUESTOVENTASDETALLE(CODPRESUPUESTO, CODPRODUCTO, CANTIDAD, LINEANUMERO) SELECT CODPRESUPUESTO, 200902, 4, 0 FROM PRESUPUESTOVENTAS WHERE CODEMPRESA = 2009")
        dr = v.drDetallePresupuesto(CLng(Valor("SELECT CODPRESUPUESTO FROM PRESUPUESTOVENTAS WHERE CODEMPRESA = 2009")))
        Assert.True(dr.Read())
        Assert.Equal(4D, CDec(dr("CANTIDADVENTA")))
        dr.Close()
        DevuelvenSuConexion(Of Venta)(
            Sub(x) x.drDetalle(cod).Close(), Sub(x) x.BuscarConfiguracion(2009).Close(), Sub(x) x.drfaccob(cod).Close(),
            Sub(x) x.Producto_Sucursal(200901, 2009).Close(), Sub(x) x.CargarComprobantes(2009, "").Close(),
            Sub(x) x.drDetallePresupuesto(1).Close())
        Assert.Equal("Minorista", v.OrdenPrioridad("CODPRIORIDAD", "NUMPRIORIDAD", "DESPRIORIDAD", "PRECIOPRIORIDAD", 2009).Tables(0).Rows(0)("DESPRIORIDAD"))
    End Sub

    <Fact>
    Public Sub Con_la_maquina_en_otra_cultura_se_graban_ventas_pendientes_y_autorizaciones()
        Empresa(2045)
        Empresa(2046)
        Leer("INSERT INTO PC(IP, NOMBRE, CODEMPRESA, CODSUCURSAL) VALUES('2045', 'Caja 1', 2045, 2045)")
        Dim a As New SentAutorizacion.Autorizacion
        Assert.True(a.Solicitud(2045, 2045, 2045, 2045, 1, "5000", True, True, False))
        Dim cuotas As DataTable = Tabla("cuota vencimiento importe", New Object() {1L, "15/01/2027", "1.100"})
        Dim formas As DataTable = Tabla("Linea")
        formas.PrimaryKey = {formas.Columns(0)}
        Dim v As New Venta
        Dim p As New Sententregapendiente.entregapendiente
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' ko-KR writes the clock as "2026-12-17 오전 5:48:29", which es-PY does not read back.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ko-KR")
        Dim cod, pendiente As Long
        Try
            cod = Vender(2045, Lineas(2045, "1"), "1")
            Assert.NotEqual(0L, cod)
            Assert.True(v.Modificar(cod, 2045, 1, 2045, 2045, 2045, 2045, "0010020000042", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2045, 0, "1",
                                    Lineas(2045, "1"), cuotas, "1", "PC1", 1, "", "PC1", 2045, "0", "0", 2045, 2045, 2045, 2045, 1, "0", "001"))
            Assert.True(v.ModificarComision(cod, 2045, 1, 2045, 2045, 2045, 2045, "1", Fecha, "1", "1", "0", "0", "0", "0", "0", 2045, 0, "1", Lineas(2045, "1"), cuotas, "1", "PC1", 1, "", "PC1", 2045, "0", "0", 0, 0, 0, 0, 1, "0", "001"))
            Assert.True(v.ModificaEstado(Tabla("autorizado codventa NumeroCuotas DiasVencimiento CantDecimales PrimerVencimiento TotalFactura",
                                               New Object() {True, cod, 1, 30, 0, #12/15/2026#, 1100D}), 1, 2045))
            Assert.NotEqual(0L, v.insertar_ANTES(2045, 1, 2045, 2045, 2045, 2045, "", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2045, 0, "1", Lineas(2045, "1"), cuotas, "1", "PC1", 1, "", "PC1", 2045,
                                                 "0", "0", 2045, 2045, 2045, 2045, "001", "0", "001", "003"))
            Assert.NotEqual(0L, v.insertar_15022013(2045, 1, 2045, 2045, 2045, 2045, "", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2045, 0, "1", Lineas(2045, "1"), cuotas, "1", "PC1", 1, "", "PC1", 2045,
                                                    "0", "0", 2045, 2045, 2045, 2045, "001", "0", "001", "003", 1, "0", formas, Tabla("Linea"), Tabla("Linea"), Tabla("Linea")))

            Assert.True(a.Autorizar(2045, 2045, 2045, 1, True, True, False, "0", "0"))
            Assert.True(a.Limpiar(2045, 2045, 2045, 1))

            pendiente = p.insertar(2046, 1, 2046, 2046, 2046, 2046, "45", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2046, 9, "1",
                                   Lineas(2046, "1"), Tabla("cuota"), "1", "PC1", 1, "", "PC1", 2046, "0", "0")
            Assert.NotEqual(0L, pendiente)
            Assert.True(p.Modificar(pendiente, 2046, 1, 2046, 2046, 2046, 2046, "45", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2046, "0", 1, Lineas(2046, "1"), cuotas, "1"))
            Assert.True(p.ModificaEstado(Tabla("autorizado codventa NumeroCuotas DiasVencimiento CantDecimales PrimerVencimiento TotalFactura",
                                               New Object() {True, pendiente, 1, 30, 0, #12/15/2026#, 1100D}), 1, 2046))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        ' The moment goes in culture-free and is read back as today's.
        Assert.Equal(Today, CDate(Valor("SELECT FECGRA FROM VENTAS WHERE CODVENTA = " & cod)).Date)
        Assert.Equal(Today, CDate(Valor("SELECT FECAUT FROM AUTORIZACION WHERE IP = '2045'")).Date)
        Assert.Equal(Today, CDate(Valor("SELECT FECGRA FROM VENTAS WHERE CODVENTA = " & pendiente)).Date)
    End Sub

    <Fact>
    Public Sub Con_fechas_de_mes_primero_se_guardan_las_fechas_de_venta_y_de_cuota()
        Empresa(2047)
        Empresa(2048)
        Dim cuotas As DataTable = Tabla("cuota vencimiento importe")
        Dim generar As String = "autorizado codventa NumeroCuotas DiasVencimiento CantDecimales PrimerVencimiento TotalFactura"
        Dim v As New Venta
        Dim p As New Sententregapendiente.entregapendiente
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' en-US writes 15/12/2026 as "12/15/2026" and 1100,5 as "1100.5".
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim cod, pendiente As Long
        Try
            cod = Vender(2047, Lineas(2047, "1"), "1")
            Assert.True(v.Modificar(cod, 2047, 1, 2047, 2047, 2047, 2047, "0010020000042", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2047, 0, "1",
                                    Lineas(2047, "1"), cuotas, "1", "PC1", 1, "", "PC1", 2047, "0", "0", 2047, 2047, 2047, 2047, 1, "0", "001"))
            Assert.True(v.ModificaEstado(Tabla(generar, New Object() {True, cod, 1, 30, 0, Fecha, 1100D}), 1, 2047))
            pendiente = p.insertar(2048, 1, 2048, 2048, 2048, 2048, "45", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2048, 9, "1",
                                   Lineas(2048, "1"), Tabla("cuota"), "1", "PC1", 1, "", "PC1", 2048, "0", "0")
            Assert.True(p.Modificar(pendiente, 2048, 1, 2048, 2048, 2048, 2048, "45", Fecha, "1", "1", "0", "1000", "100", "0", "0", 2048, "0", 1, Lineas(2048, "1"), cuotas, "1"))
            Assert.True(p.ModificaEstado(Tabla(generar, New Object() {True, pendiente, 1, 30, 1, Fecha, 1100.5D}), 1, 2048))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        For Each venta As Long In {cod, pendiente}
            Assert.Equal(Fecha, CDate(Valor("SELECT FECHAVENTA FROM VENTAS WHERE CODVENTA = " & venta)).Date)
            Assert.Equal(Fecha.AddDays(30), CDate(Valor("SELECT FECHAVCTO FROM FACTURACOBRAR WHERE CODVENTA = " & venta)).Date)
        Next
        Assert.Equal(1100.5D, CDec(Valor("SELECT IMPORTECUOTA FROM FACTURACOBRAR WHERE CODVENTA = " & pendiente)))
    End Sub

End Class
