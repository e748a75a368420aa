Imports SentDevolucion
Imports SentDevolucionEnvase

Public Class DevolucionTests

    <Fact>
    Public Sub Devolucion_sube_el_stock_toma_el_numero_libre_y_eliminar_lo_deshace()
        Empresa(2011)
        Leer("INSERT INTO DEVOLUCION(CODDEVOLUCION, NUMDEVOLUCION, CODCOMPROBANTE, CODEMPRESA) SELECT ISNULL(MAX(CODDEVOLUCION), 0) + 1, 42, 2011, 2011 FROM DEVOLUCION")
        Dim d As New Devolucion
        Dim detalles As DataTable = Lineas(2011, "2", "1,5")
        Dim cod As Long = d.insertar(2011, 1, 2011, 2011, 2011, 2011, "42", #12/15/2026#, "1", "1", "0", "3000", "300", "3300", "0", "0", "0", detalles, "PC1", 2011)
        Assert.NotEqual(0L, cod)
        Dim fila As DataRow = d.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal(43D, CDec(fila("NUMDEVOLUCION")))
        Assert.Equal(0D, CDec(fila("CODVENTA")))
        Assert.Equal("15/12/2026", fila("FECHADEVOLUCION"))
        ' The counter advances to the number stored, not to the one the screen proposed.
        Assert.Equal(43D, Ultimo(2011))
        Assert.Equal(12D, Stock(201101, 2011))
        Assert.Equal(1.5D, Stock(201102, 2011))
        Assert.Equal(1.5D, CDec(d.DsRecorrerDetalle(cod).Rows(1)("CANTIDADDEVUELTA")))
        Assert.Equal("Minorista", d.OrdenPrioridad("CODPRIORIDAD", "NUMPRIORIDAD", "DESPRIORIDAD", "PRECIOPRIORIDAD", 2011).Rows(0)("DESPRIORIDAD"))
        Assert.Equal(1, Leer("SELECT * FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Devolución' AND CODEMPRESA = 2011").Rows.Count)

        Assert.True(d.eliminar(cod, 2011, detalles, 1, 2011, 2011, 2011, "1", "1", "15/12/2026", "3300", "43"))
        Assert.Equal(10D, Stock(201101, 2011))
        Assert.Equal(0D, Stock(201102, 2011))
        Assert.Equal(0, Leer("SELECT * FROM DEVOLUCIONDETALLE WHERE CODDEVOLUCION = " & cod).Rows.Count)
        Assert.Equal(1, d.DsRecorrerCodigo(2011).Rows.Count)
    End Sub

    <Fact>
    Public Sub Saldos_de_la_factura_y_del_cliente_y_cantidad_devuelta()
        Empresa(2012)
        Leer("INSERT INTO VENTAS(CODVENTA, CODCLIENTE, COTIZACION1, CODEMPRESA, ESTADO) SELECT ISNULL(MAX(CODVENTA), 0) + 1, 2012, 7000, 2012, 0 FROM VENTAS")
        Dim venta As Long = CLng(Valor("SELECT CODVENTA FROM VENTAS WHERE CODEMPRESA = 2012"))
        Leer("INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, SALDOCUOTA, FECHAVCTO, CODEMPRESA) VALUES(" & venta & ", 1, 100, '20261201', 2012) " &
             "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, SALDOCUOTA, FECHAVCTO, CODEMPRESA) VALUES(" & venta & ", 2, 50, '20270101', 2012) " &
             "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, SALDOCUOTA, FECHAVCTO, CODEMPRESA) VALUES(" & venta & ", 3, 0, '20261101', 2012) " &
             "INSERT INTO PAGARE(CODCLIENTE, SALDOPAGARE, COTIZACION1, FECHAVCTO) VALUES(2012, 10, 7000, '20261101')")
        Dim d As New Devolucion
        Assert.Equal(1050000D, d.SaldoFactura(venta))
        ' The client's balance falls due up to the date; a second call works on the same instance.
        Assert.Equal(770000D, d.SaldoCliente(2012, "31/12/2026"))
        Assert.Equal(1120000D, d.SaldoCliente(2012, "31/01/2027"))
        Assert.Equal(0D, d.cantidad_devuelta(venta, 201201))
        d.insertar(2012, 1, 2012, 2012, 2012, 2012, "1", #12/15/2026#, "1", "1", "0", "0", "0", "0", "0", venta.ToString, "0", Lineas(2012, "2"), "PC1", 2012)
        d.insertar(2012, 1, 2012, 2012, 2012, 2012, "1", #12/16/2026#, "1", "1", "0", "0", "0", "0", "0", venta.ToString, "0", Lineas(2012, "1,5"), "PC1", 2012)
        Assert.Equal(3.5D, d.cantidad_devuelta(venta, 201201))
        Assert.Equal("Yerba", d.ProductoDatos(201201).Rows(0)("DESPRODUCTO"))
    End Sub

    <Fact>
    Public Sub Devolucion_de_envases_baja_lo_que_tiene_el_cliente_y_eliminar_lo_repone()
        Empresa(2013)
        Leer("INSERT INTO ENVASE(CODENVASE, NUMENVASE, DESENVASE, CODEMPRESA) VALUES(201301, 'E1', 'Cajón', 2013) " &
             "INSERT INTO ENVASE(CODENVASE, NUMENVASE, DESENVASE, CODEMPRESA) VALUES(201302, 'E2', 'Garrafa', 2013) " &
             "INSERT INTO ENVASECLIENTE(CODCLIENTE, CODENVASE, CANTIDAD) VALUES(2013, 201301, 10) " &
             "INSERT INTO ENVASECLIENTE(CODCLIENTE, CODENVASE, CANTIDAD) VALUES(2013, 201302, 10)")
        Dim detalles As DataTable = Tabla("CodEnvase Cantidad", New Object() {201301L, "3"}, New Object() {201302L, "1,5"})
        Dim d As New DevolucionEnvase
        Dim cod As Long = d.insertar(1, 2013, 2013, 2013, 2013, "", "15/12/2026", detalles, "PC1")
        Assert.NotEqual(0L, cod)
        Assert.Equal(42D, CDec(d.DsRecorrerDescripcion(cod).Rows(0)("NUMDEVOLUCION")))
        Assert.Equal(42D, Ultimo(2013))
        Assert.Equal("Garrafa", d.DsRecorrerDetalle(cod).Rows(1)("DESENVASE"))
        Assert.Equal(8.5D, CDec(Valor("SELECT CANTIDAD FROM ENVASECLIENTE WHERE CODENVASE = 201302")))
        Assert.Equal(1, Leer("SELECT * FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Devolución Envase' AND CODEMPRESA = 2013").Rows.Count)
        Assert.True(d.Eliminar(cod, 1, 2013, 2013, 2013, 2013, "42", "15/12/2026", detalles))
        Assert.Equal(10D, CDec(Valor("SELECT CANTIDAD FROM ENVASECLIENTE WHERE CODENVASE = 201301")))
        Assert.Equal(0, d.DsRecorrerCodigo(2013).Rows.Count)
    End Sub

End Class
