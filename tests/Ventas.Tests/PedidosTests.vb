Imports Sententregapendiente
Imports sentEntregaMercaderia
Imports SentPresupuesto

' Sales waiting for delivery (Sententregapendiente), deliveries against a sale (sentEntregaMercaderia)
' and quotations (SentPresupuesto).
Public Class PedidosTests

    <Fact>
    Public Sub Venta_pendiente_se_guarda_sin_stock_y_al_aprobarla_descuenta_y_genera_cuotas()
        Empresa(2021)
        Dim p As New entregapendiente
        Dim cod As Long = p.insertar(2021, 1, 2021, 2021, 2021, 2021, "45", #12/15/2026#, "1", "1", "0", "3000", "300", "0", "0", 2021, 9, "1",
                                     Lineas(2021, "3", "2"), Tabla("cuota"), "1", "PC1", 1, "Calle 2", "PC1", 2021, "0", "0")
        Assert.NotEqual(0L, cod)
        Assert.Equal(9, CInt(Valor("SELECT ESTADO FROM VENTAS WHERE CODVENTA = " & cod)))
        Assert.Equal(45D, Ultimo(2021))
        Assert.Equal(10D, Stock(202101, 2021))
        Assert.Equal(2, Leer("SELECT * FROM VENTASDETALLE WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal("Calle 2", p.DsRecorrerDescripcion(cod, 2021).Tables(0).Rows(0)("DIRENVIO"))
        Assert.Equal(1, p.DsRecorrerCodigo(2021, 1).Tables(0).Rows.Count)
        Dim dr As SqlDataReader = p.CargarComprobantes(2021, "")
        Assert.True(dr.Read())
        Assert.Equal(cod, CLng(dr("CODVENTA")))
        dr.Close()
        dr = p.drDetalle(cod)
        Assert.True(dr.Read() AndAlso dr.Read())
        dr.Close()
        Assert.Equal(2021L, p.DevuelveMoneda(cod))
        Assert.Equal("Yerba", p.Productos_Datos(202101, 2021, 2021, 1, 2021).Tables(0).Rows(0)("DESPRODUCTO"))
        dr = p.Producto_Sucursal(202101, 2021)
        Assert.True(dr.Read())
        Assert.Equal(10D, CDec(dr("CANTIDAD")))
        dr.Close()
        Assert.Equal(1, p.Existencia_total_Producto(202101, 2021).Tables(0).Rows.Count)
        Assert.Equal(0, p.Producto_Precio(202101, 2021, 2021).Tables(0).Rows.Count)
        Assert.Equal(1, p.DsIva(2021).Tables(0).Rows.Count + p.DsDescuento(2021).Tables(0).Rows.Count - 1)
        Assert.Equal("Minorista", p.OrdenPrioridad("CODPRIORIDAD", "NUMPRIORIDAD", "DESPRIORIDAD", "PRECIOPRIORIDAD", 2021).Tables(0).Rows(0)("DESPRIORIDAD"))
        Assert.Equal(0L, p.Validar_Presupuesto("CODPRESUPUESTO", "PRESUPUESTOVENTAS", "NUMPRESUPUESTO", "1", "2021"))
        Leer("INSERT INTO VENTASCONFIG(CODCONFIG, CODEMPRESA, VENCIMIENTOFACTURA) SELECT ISNULL(MAX(CODCONFIG), 0) + 1, 2021, 30 FROM VENTASCONFIG " &
             "INSERT INTO PRESUPUESTOVENTASDETALLE(CODPRESUPUESTO, CODPRODUCTO, CANTIDAD, [DESCUENTO], LINEANUMERO) VALUES(2021, 202102, 6, 5, 0)")
        dr = p.BuscarConfiguracion(2021)
        Assert.True(dr.Read())
        Assert.Equal(30, CInt(dr("VENCIMIENTOFACTURA")))
        dr.Close()
        dr = p.drDetallePresupuesto(2021)
        Assert.True(dr.Read())
        Assert.Equal(5D, CDec(dr("DESC")))
        dr.Close()
        DevuelvenSuConexion(Of entregapendiente)(
            Sub(x) x.drDetalle(cod).Close(), Sub(x) x.BuscarConfiguracion(2021).Close(), Sub(x) x.drfaccob(cod).Close(),
            Sub(x) x.Producto_Sucursal(202101, 2021).Close(), Sub(x) x.CargarComprobantes(2021, "").Close(),
            Sub(x) x.drDetallePresupuesto(2021).Close())

        Dim cuotas As DataTable = Tabla("cuota vencimiento importe", New Object() {1L, "15/01/2027", "3.300"})
        Assert.True(p.Modificar(cod, 2021, 1, 2021, 2021, 2021, 2021, "45", #12/15/2026#, "1", "1", "0", "3000", "300", "0", "0", 2021, "0", 1, Lineas(2021, "1", "4"), cuotas, "1"))
        Assert.Equal(-4D, Stock(202102, 2021))
        ' The price "1.100" is one thousand one hundred, as insertar reads it.
        Assert.Equal(1100D, CDec(Valor("SELECT PRECIOVENTABRUTO FROM VENTASDETALLE WHERE CODPRODUCTO = 202101 AND CODVENTA = " & cod)))
        Assert.Equal(3300D, CDec(Valor("SELECT SALDOCUOTA FROM FACTURACOBRAR WHERE CODVENTA = " & cod)))
        dr = p.drfaccob(cod)
        Assert.True(dr.Read())
        Assert.Equal(3300D, CDec(dr("IMPORTE")))
        dr.Close()
        Assert.Equal(0, CInt(Valor("SELECT ESTADO FROM VENTAS WHERE CODVENTA = " & cod)))

        Dim generar As DataTable = Tabla("autorizado codventa NumeroCuotas DiasVencimiento CantDecimales PrimerVencimiento TotalFactura",
                                         New Object() {True, cod, 2, 30, 0, #12/15/2026#, 101D})
        Assert.True(p.ModificaEstado(generar, 1, 2021))
        Assert.Equal(3, Leer("SELECT * FROM FACTURACOBRAR WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(51D, CDec(Valor("SELECT IMPORTECUOTA FROM FACTURACOBRAR WHERE CODNUMEROCUOTA = 2 AND CODVENTA = " & cod)))

        Assert.True(p.eliminar(cod, 2021, Lineas(2021, "1", "4"), cuotas))
        Assert.Equal(0, Leer("SELECT * FROM VENTAS WHERE CODVENTA = " & cod).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM VENTASDETALLE WHERE CODVENTA = " & cod).Rows.Count)
    End Sub

    <Fact>
    Public Sub Entrega_registra_lo_entregado_sin_pasar_lo_vendido()
        Empresa(2022)
        Leer("INSERT INTO VENTAS(CODVENTA, NUMVENTA, CODCLIENTE, CODCOMPROBANTE, CODSUCURSAL, CODVENDEDOR, CODMONEDA, CODEMPRESA, ESTADO) SELECT ISNULL(MAX(CODVENTA), 0) + 1, '7', 2022, 2022, 2022, 2022, 2022, 2022, 0 FROM VENTAS")
        Dim venta As Long = CLng(Valor("SELECT CODVENTA FROM VENTAS WHERE CODEMPRESA = 2022"))
        Leer("INSERT INTO VENTASDETALLE(CODVENTA, CODPRODUCTO, CANTIDADVENTA, LINEANUMERO) VALUES(" & venta & ", 202201, 5, 1) " &
             "INSERT INTO VENTASDETALLE(CODVENTA, CODPRODUCTO, CANTIDADVENTA, LINEANUMERO) VALUES(" & venta & ", 202202, 1, 2)")
        ' The second line asks for more than was sold and is left out.
        Dim detalles As DataTable = Tabla("CodProducto CantidadEntregada TotalEntrega CantidadVentas Sucursal",
                                          New Object() {202201L, "2", "0", "5", 2022}, New Object() {202202L, "3", "0", "1", 2022})
        Dim m As New EntregaMercaderia
        Assert.True(m.insertar(venta, 2022, 2022, 1, #12/15/2026#, detalles, "PC1", True))
        Assert.Equal(1, Leer("SELECT * FROM VENTASENTREGA WHERE CODVENTA = " & venta).Rows.Count)
        Assert.Equal(42D, Ultimo(2022))
        Assert.Equal("2.00", m.Producto_TotalEnt(venta, 202201, 2022).Trim)
        Assert.Equal("3.00", m.Entrega_Ventas(202201, venta).Trim)
        Assert.Equal(5D, m.Total_Ventas(202201, venta))
        Assert.Equal(2D, m.TotalgeneralEntregado(202201, 2022))
        Assert.Equal(1, m.DsRecorrerCodigo(2022).Tables(0).Rows.Count)
        Assert.Equal(6D, m.TotalgeneralVendido(202201, 2022) + m.TotalgeneralVendido(202202, 2022))
        ' One row for the sale, with its own seller.
        Dim venta1 As DataTable = m.DsRecorrerDescripcion(venta, 2022).Tables(0)
        Assert.Equal(1, venta1.Rows.Count)
        Assert.Equal("Vendedor 2022", venta1.Rows(0)("DESVENDEDOR"))
        Dim dr As SqlDataReader = m.drDetalleVentas(venta)
        Assert.True(dr.Read())
        Assert.Equal("2.00", dr("CANTIDADENTREGA").ToString.Trim)
        dr.Close()
        dr = m.drTotalVentas(2022, venta, 202201)
        Assert.True(dr.Read())
        Assert.Equal("Sucursal 2022", dr("DESSUCURSAL"))
        dr.Close()
        Assert.Equal("001", m.Entrega_Suc(202201, venta))
        Assert.Equal(2022L, m.DevuelveMoneda(venta))
        Assert.Equal(1, m.DsDetallesVenta(2022, venta, 202201).Tables(0).Rows.Count)
        Assert.Equal("Yerba", m.Productos_Datos(202201, 2022, 2022, 1, 2022).Tables(0).Rows(0)("DESPRODUCTO"))
        dr = m.Producto_Ventas(202201, venta)
        Assert.True(dr.Read())
        Assert.Equal("5.00", dr("CANTIDADVENTA").ToString.Trim)
        dr.Close()
        dr = m.CargarComprobantes(2022, " AND V.CODVENTA = " & venta)
        Assert.False(dr.Read())
        dr.Close()

        Dim entrega As Long = CLng(Valor("SELECT CODENTREGA FROM VENTASENTREGA WHERE CODVENTA = " & venta))
        ' A second delivery of the same product, which the change below leaves as it is, from a
        ' client with month-first dates.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.True(m.insertar(venta, 2022, 2022, 1, #12/16/2026#, Tabla("CodProducto CantidadEntregada TotalEntrega CantidadVentas Sucursal", New Object() {202201L, "1", "2", "5", 2022}), "PC1", True))
            ' The delivered line takes its new quantity; a line with code "0" is a new delivery.
            Dim cambio As DataTable = Tabla("Codigo CodEntrega CantidadEntregada cantidad Codproducto",
                                            New Object() {venta.ToString, entrega.ToString, "4", "", 202201L}, New Object() {venta.ToString, "0", "", "1", 202202L})
            Assert.True(m.Modificar(entrega, cambio))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal(#12/16/2026#, CDate(Valor("SELECT MAX(FECHAENTREGA) FROM VENTASENTREGA WHERE CODVENTA = " & venta)))
        Assert.Equal(4D, CDec(Valor("SELECT CANTIDAD FROM VENTASENTREGA WHERE CODENTREGA = " & entrega)))
        Assert.Equal(1D, CDec(Valor("SELECT CANTIDAD FROM VENTASENTREGA WHERE CODPRODUCTO = 202201 AND CODENTREGA <> " & entrega & " AND CODVENTA = " & venta)))
        Assert.Equal("1.00", m.Producto_TotalEnt(venta, 202202, 2022).Trim)
        ' A third delivery of the product, from a second branch: the lookups list each delivery
        ' of it and name one branch.
        Leer("INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(20220, '002', 'Sucursal 20220', 2022)")
        Assert.True(m.insertar(venta, 2022, 2022, 1, #12/16/2026#, Tabla("CodProducto CantidadEntregada TotalEntrega CantidadVentas Sucursal", New Object() {202201L, "1", "0", "5", 20220}), "PC1", True))
        Assert.Equal(3, m.DsDetallesVenta(2022, venta, 202201).Tables(0).Rows.Count)
        Assert.Equal(0, m.DsDetallesVenta(2022, venta, 202299).Tables(0).Rows.Count)
        Assert.Equal("002", m.Entrega_Suc(202201, venta))
        DevuelvenSuConexion(Of EntregaMercaderia)(
            Sub(x) x.Entrega_Ventas(202201, venta), Sub(x) x.Entrega_Suc(202201, venta),
            Sub(x) x.Total_Ventas(202201, venta), Sub(x) x.TotalgeneralVendido(202201, 2022),
            Sub(x) x.drDetalleVentas(venta).Close(), Sub(x) x.Producto_Ventas(202201, venta).Close(),
            Sub(x) x.drTotalVentas(2022, venta, 202201).Close(), Sub(x) x.CargarComprobantes(2022, "").Close())
        Assert.True(m.Eliminar(venta.ToString, "202201", 2, 2022))
        Assert.Equal(202202D, CDec(Valor("SELECT CODPRODUCTO FROM VENTASENTREGA WHERE CODVENTA = " & venta)))
        Assert.True(m.Eliminar(venta.ToString, "", 1, 2022))
        Assert.Equal(0, Leer("SELECT * FROM VENTASENTREGA WHERE CODVENTA = " & venta).Rows.Count)
    End Sub

    <Fact>
    Public Sub Presupuesto_toma_el_numero_libre_y_se_anula_y_elimina()
        Empresa(2023)
        Leer("INSERT INTO PRESUPUESTOVENTAS(CODPRESUPUESTO, NUMPRESUPUESTO, CODCOMPROBANTE, CODSUCURSAL, CODEMPRESA) SELECT ISNULL(MAX(CODPRESUPUESTO), 0) + 1, 42, 2023, 2023, 2023 FROM PRESUPUESTOVENTAS")
        Dim p As New Presupuesto
        Dim detalles As DataTable = Lineas(2023, "2", "1,5")
        Dim cod As Long = p.Insertar(2023, 1, 2023, 2023, "001", 2023, 2023, "", #12/15/2026#, "1", "1", "0", "3000", "300", "0", "0", 2023, 0, "1", detalles, "1", "Calle 3", "PC1", 2023)
        Assert.NotEqual(0L, cod)
        Dim fila As DataRow = p.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal(43D, CDec(fila("NUMPRESUPUESTO")))
        Assert.Equal("Lista", fila("DESLISTA"))
        Assert.Equal(43D, Ultimo(2023))
        Assert.Equal(1.5D, CDec(p.DsRecorrerDetalle(cod).Rows(1)("CANTIDAD")))
        Assert.Equal(10D, p.ProductoSucursal(202301, 2023))
        Assert.Equal("Yerba", p.ProductoDatos(202301).Rows(0)("DESPRODUCTO"))
        Assert.Equal(0, p.ProductoPrecio(202301, 2023, 2023).Rows.Count)
        Assert.Equal("P1", p.OrdenPrioridad("CODPRIORIDAD", "NUMPRIORIDAD", "DESPRIORIDAD", "PRECIOPRIORIDAD", 2023).Rows(0)("NUMPRIORIDAD"))
        Assert.Equal(10D, Stock(202301, 2023))

        Assert.True(p.anular(cod, 2023, detalles, 2023, 2023, "43", 2023, "1", "1", "15/12/2026", "Benítez, Ana", "3300", 1))
        Assert.Equal(1, CInt(Valor("SELECT ESTADO FROM PRESUPUESTOVENTAS WHERE CODPRESUPUESTO = " & cod)))
        Assert.True(p.Eliminar(cod, 2023, detalles, 2023, 2023, "1", "1", "43", 2023, 1, "15/12/2026", "3300", 2023))
        Assert.Equal(1, p.DsRecorrerCodigo(2023).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM PRESUPUESTOVENTASDETALLE WHERE CODPRESUPUESTO = " & cod).Rows.Count)
    End Sub

    <Fact>
    Public Sub Presupuesto_de_una_PC_sin_contador_toma_el_numero_1()
        Empresa(2044)
        Dim p As New Presupuesto
        Dim cod As Long = p.Insertar(2044, 1, 2044, 2044, "001", 2044, 2044, "", #12/15/2026#, "1", "1", "0", "3000", "300", "0", "0", 2044, 0, "1", Lineas(2044, "2"), "1", "Calle 3", "PC9", 2044)
        Assert.Equal(1D, CDec(p.DsRecorrerDescripcion(cod).Rows(0)("NUMPRESUPUESTO")))
    End Sub

End Class
