Public Class DevolucionCompraTests

    ' A purchase of emp's supplier with two instalments: 600 due 20/12/2026 and 400 due 20/01/2027.
    Private Function Compra(ByVal emp As Integer) As Long
        Dim detalles As DataTable = Tabla("Codproducto,cantidad,costo,costoBruto,UltimoCosto,poriva", {CStr(emp + 1), "10", "100", "110", "100", "10"})
        Dim cuotas As DataTable = Tabla("cuota,importe,vencimiento", {"1", "600", "20/12/2026"}, {"2", "400", "20/01/2027"})
        Return New SentCompra.ComprasImportacion().insertar(emp, 1, emp, emp, emp, emp, "001-001-0000100", "20/11/2026", "1", "1", "0", "909.09", "90.91", "1000", "0", "R1",
                                                            detalles, cuotas, IP, emp, emp, 1)
    End Function

    Private Function Renglones(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("Codproducto,CANTIDAD,COSTOBRUTO,COSTONETO,COSTOPROMEDIO,ULTIMOCOSTO,PORIVA,PORDESC,PORCENCOMI", filas)
    End Function

    <Fact>
    Public Sub insertar_saca_del_stock_y_eliminar_lo_repone()
        Preparar(3300)
        Dim codCompra As Long = Compra(3300)
        Dim d As New DalneTix.DevolucionCompra
        Dim lineas As DataTable = Renglones({"3301", "3", "110", "100", "95", "100", "10", "0", "0"}, {"3302", "1,5", "990", "900", "900", "900", "10", "0", "0"})
        Dim cod As Long = d.insertar(3300, 1, 3300, 3300, 3300, 3300, "45", #11/25/2026#, "1", "1", "0", "1627.27", "162.73", "1790", "0", CStr(codCompra), "0", lineas, IP)
        Assert.True(cod > 0)
        Assert.Equal(7D, CDec(Stock(3301, 3300)))
        Assert.Equal(-1.5D, CDec(Stock(3302, 3300)))
        Assert.Equal(45D, Numero("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = 3300"))
        Assert.Equal(3D, d.cantidad_devuelta(codCompra, 3301))
        Assert.Equal(0D, d.cantidad_devuelta(codCompra, 3309))

        Dim fila As DataRow = d.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal("25/11/2026", fila("FECHADEVOLUCION"))
        Assert.Equal("001-001-0000100", fila("NUMCOMPRA"))
        Assert.Equal("Pérez Juan", fila("NOMBREPROVEEDOR"))
        Assert.Equal(1790D, CDec(fila("TOTALDEVOLUCION")))
        Dim detalle As DataTable = d.DsRecorrerDetalle(cod)
        Assert.Equal(2, detalle.Rows.Count)
        Assert.Equal(1.5D, CDec(detalle.Rows(1)("CANTIDADDEVUELTA")))
        Assert.Equal(1, d.DsRecorrerCodigo(3300).Rows.Count)
        Assert.Equal("Harina", d.ProductoDatos(3301).Rows(0)("DESPRODUCTO"))

        Assert.True(d.eliminar(cod, 3300, Tabla("Codproducto,cantidad", {"3301", "3"}, {"3302", "1,5"}), 1, 3300, 3300, 3300, "1", "1", "25/11/2026", "1790", "45"))
        Assert.Equal(10D, CDec(Stock(3301, 3300)))
        Assert.Equal(0D, CDec(Stock(3302, 3300)))
        Assert.Equal(0, d.DsRecorrerCodigo(3300).Rows.Count)
        Assert.Equal(2D, Numero("SELECT COUNT(*) FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Devolución' AND CODEMPRESA = 3300"))
    End Sub

    <Fact>
    Public Sub insertar_guarda_la_fecha_de_devolucion_con_cualquier_cultura_del_cliente()
        Preparar(3330)
        Dim d As New DalneTix.DevolucionCompra
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim cod As Long
        ' A client with month-first short dates, against the server's day-first ones.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            cod = d.insertar(3330, 1, 3330, 3330, 3330, 3330, "45", #11/5/2026#, "1", "1", "0", "900", "90", "990", "0", "0", "0",
                             Renglones({"3332", "1", "990", "900", "900", "900", "10", "0", "0"}), IP)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal("05/11/2026", d.DsRecorrerDescripcion(cod).Rows(0)("FECHADEVOLUCION"))
        Assert.Equal("05/11/2026", Valor("SELECT CONVERT(VARCHAR(10), ULTIMOINVENTARIO, 103) FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = 3332 AND CODSUCURSAL = 3330"))
    End Sub

    <Fact>
    Public Sub insertar_con_un_importe_invalido_no_deja_nada()
        Preparar(3310)
        Dim d As New DalneTix.DevolucionCompra
        Try
            d.insertar(3310, 1, 3310, 3310, 3310, 3310, "45", #11/25/2026#, "1", "1", "0", "0", "0", "0", "0", "0", "0",
                       Renglones({"3311", "3", "110", "100", "95", "100", "10", "0", "0"}, {"3312", "", "1", "1", "1", "1", "10", "0", "0"}), IP)
        Catch
            ' Without a display the error message box throws.
        End Try
        Assert.Equal(10D, CDec(Stock(3311, 3310)))
        Assert.Equal(0, d.DsRecorrerCodigo(3310).Rows.Count)
        Assert.Equal(41D, Numero("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = 3310"))
    End Sub

    <Fact>
    Public Sub SaldoProveedor_y_SaldoFactura_dan_lo_que_queda_por_pagar()
        Preparar(3320)
        Dim codCompra As Long = Compra(3320)
        Dim d As New DalneTix.DevolucionCompra
        ' Only the instalment due by the date counts; the next call on the same instance still works.
        Assert.Equal(600D, d.SaldoProveedor(3320, "31/12/2026"))
        Assert.Equal(1000D, d.SaldoFactura(codCompra))
        Leer("UPDATE FACTURAPAGAR SET SALDOCUOTA = 0 WHERE CODCOMPRA = " & codCompra)
        Assert.Equal(0D, d.SaldoFactura(codCompra))
        Assert.Equal(0D, d.SaldoProveedor(3320, "31/12/2027"))
        ' A date that does not parse, on an instance that has read nothing yet: the error's message
        ' box throws without a display, and the Finally must not turn that into a NullReferenceException.
        Assert.IsNotType(Of NullReferenceException)(Record.Exception(Function() New DalneTix.DevolucionCompra().SaldoProveedor(3320, "no es fecha")))
    End Sub

End Class
