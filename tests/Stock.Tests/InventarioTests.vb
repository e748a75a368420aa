Public Class InventarioTests

    Private Function Lineas(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("CodProducto,Cantidad,CostoPromedio,UltimoCosto", filas)
    End Function

    <Fact>
    Public Sub Hoja_toma_el_numero_libre_y_una_linea_errada_no_deja_nada()
        Const e As Long = 4010, s As Long = 40101, c As Long = 40101
        Empresa(e) : Producto(401001, e) : Producto(401002, e)
        Comprobante(c, e, s, 7)
        ' Number 8 of this voucher type is taken by a sheet of another company.
        Ejecutar($"INSERT INTO INVENTARIO(CODINVENTARIO, CODCOMPROBANTE, NUMINVENTARIO, CODEMPRESA, CODSUCURSAL, ESTADO, TIPOINVENTARIO) VALUES(40109, {c}, 8, 4999, 49991, 1, 1)")
        Dim inv As New SentIventario.Inventario

        Assert.Equal(0L, inv.Insertar(s, e, e, e, s, c, "", Hoy, "0", "1", "1", 1, Lineas({401001, "5", "10", "10"}, {401002, "x", "10", "10"}), IP))
        Assert.Equal(0, Leer($"SELECT * FROM INVENTARIO WHERE CODEMPRESA = {e}").Rows.Count)
        Assert.Equal(7D, CDec(Valor($"SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = {e}")))

        Dim codigo As Long = inv.Insertar(s, e, e, e, s, c, "", Hoy, "0", "1", "1", 1, Lineas({401001, "5", "10", "10"}, {401002, "1.234,5", "10", "10"}), IP)
        Assert.Equal(9D, CDec(inv.DsRecorrerDescripcion(codigo).Rows(0)("NUMINVENTARIO")))
        Assert.Equal(9D, CDec(Valor($"SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = {e}")))
        Dim detalle As DataTable = inv.DsRecorrerDetalle(codigo)
        Assert.Equal(1234.5D, CDec(detalle.Rows(1)("CANTIDAD")))

        Assert.Equal(codigo, inv.Modificar(codigo, e, e, e, s, c, "9", Hoy, "0", "1", "1", 1, Lineas({401002, "3", "10", "10"}), IP))
        Assert.Equal(1, inv.DsRecorrerDetalle(codigo).Rows.Count)
        Assert.True(inv.eliminar(codigo, s, detalle, 1, e, e, c, e, "9", "1", "1", Hoy))
        Assert.Equal(0, inv.DsRecorrerCodigo(e).Rows.Count)
        Assert.Equal(3, Leer($"SELECT * FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Inventario' AND CODEMPRESA = {e}").Rows.Count)
    End Sub

    <Fact>
    Public Sub Cierre_general_fija_el_stock_contado_y_anota_las_diferencias()
        Const e As Long = 4011, s As Long = 40111, c As Long = 40111
        Empresa(e) : Producto(401101, e) : Producto(401102, e) : Producto(401103, e)
        Stock(401101, s, 10) : Stock(401102, s, 4) : Stock(401103, s, 7)
        Comprobante(c, e, s)
        Dim inv As New SentIventario.Inventario
        inv.Insertar(s, e, e, e, s, c, "", Hoy, "0", "1", "1", 1, Lineas({401101, "5", "10", "12"}, {401102, "6", "20", "25"}), IP)
        inv.Insertar(s, e, e, e, s, c, "", Hoy, "0", "1", "1", 1, Lineas({401101, "3", "10", "12"}), IP)

        Ejecutar($"INSERT INTO VENTAS(CODVENTA, CODSUCURSAL, FECHAVENTA, CODEMPRESA) VALUES(40111, {s}, '{Now:yyyyMMdd}', {e})",
                 "INSERT INTO VENTASDETALLE(CODVENTA, CODPRODUCTO, CANTIDADVENTA) VALUES(40111, 401101, 2)")

        Assert.Equal(3L, inv.CierreInventarioGeneral(e, e, s, Hoy, 1, 1))

        ' Type 1 zeroes the branch, then adds every counted line: 5 + 3 less the 2 sold that day,
        ' 6, and 0 for the uncounted.
        Assert.Equal(6D, Existencia(401101, s))
        Assert.Equal(6D, Existencia(401102, s))
        Assert.Equal(0D, Existencia(401103, s))
        Dim dif As DataTable = Leer($"SELECT CANTIDADENCONTRADA, STOCKACTUAL FROM INVENTARIODIFERENCIA WHERE CODEMPRESA = {e} ORDER BY CODPRODUCTO")
        Assert.Equal({8D, 10D, 6D, 4D}, {dif.Rows(0)(0), dif.Rows(0)(1), dif.Rows(1)(0), dif.Rows(1)(1)}.Select(Function(v) CDec(v)))
        Assert.Equal(12D, CDec(inv.ProductoDatos(401101).Rows(0)("ULTIMOCOSTO")))
        Assert.Equal(0, Leer($"SELECT * FROM INVENTARIO WHERE CODEMPRESA = {e} AND ESTADO <> 1").Rows.Count)
        ' Nothing open is left, which is reported as 2.
        Assert.Equal(2L, inv.CierreInventarioGeneral(e, e, s, Hoy, 1, 0))
    End Sub

    <Fact>
    Public Sub Cierre_parcial_genera_ajustes_positivo_y_negativo()
        Const e As Long = 4012, s As Long = 40121, c As Long = 40121
        Empresa(e) : Producto(401201, e) : Producto(401202, e) : Producto(401203, e)
        Stock(401201, s, 10) : Stock(401202, s, 4) : Stock(401203, s, 5)
        Comprobante(c, e, s) : Comprobante(40122, e, s, 0, "AI+") : Comprobante(40123, e, s, 0, "AI-")
        Ejecutar($"INSERT INTO CONFIGURACION(CODCONFIGURACION, CODEMPRESA, MONEDA1, MONEDA2) VALUES({e}, {e}, {e}, {e})",
                 $"INSERT INTO COTIZACION(CODMONEDA, FACTORVENTA, FECHAMOVIMIENTO) VALUES({e}, 1, '{Now:yyyyMMdd}')",
                 $"INSERT INTO CONCEPTO(CODCONCEPTO, NUMCONCEPTO, CODEMPRESA) VALUES({e}, '04', {e})")
        Dim inv As New SentIventario.Inventario
        inv.Insertar(s, e, e, e, s, c, "", Hoy, "0", "1", "1", 2, Lineas({401201, "12", "7", "8"}, {401202, "1", "20", "25"}, {401203, "5", "1", "1"}), IP)

        ' Three lines applied; the third matches the stock and raises no adjustment.
        Assert.Equal(3L, inv.CierreInventarioParcial(e, e, s, Hoy, 2, 0))

        Assert.Equal(12D, Existencia(401201, s))
        Assert.Equal(1D, Existencia(401202, s))
        Dim aj As DataTable = Leer($"SELECT A.TIPOAJUSTE, A.CODCOMPROBANTE, A.NUMAJUSTE, A.TOTALCOSTOAJUSTE, D.CODPRODUCTO, D.CANTIDADAJUSTE FROM AJUSTE A " &
                                   $"INNER JOIN AJUSTEDETALLE D ON D.CODAJUSTE = A.CODAJUSTE WHERE A.CODEMPRESA = {e} ORDER BY A.TIPOAJUSTE")
        Assert.Equal(2, aj.Rows.Count)
        Assert.Equal({0D, 40123D, 401202D, 3D, 60D}, {aj.Rows(0)("TIPOAJUSTE"), aj.Rows(0)("CODCOMPROBANTE"), aj.Rows(0)("CODPRODUCTO"), aj.Rows(0)("CANTIDADAJUSTE"), aj.Rows(0)("TOTALCOSTOAJUSTE")}.Select(Function(v) CDec(v)))
        Assert.Equal({1D, 40122D, 401201D, 2D, 14D}, {aj.Rows(1)("TIPOAJUSTE"), aj.Rows(1)("CODCOMPROBANTE"), aj.Rows(1)("CODPRODUCTO"), aj.Rows(1)("CANTIDADAJUSTE"), aj.Rows(1)("TOTALCOSTOAJUSTE")}.Select(Function(v) CDec(v)))
        Assert.Equal("1", CStr(aj.Rows(1)("NUMAJUSTE")).Trim())
        Assert.Equal(0, Leer($"SELECT * FROM INVENTARIODIFERENCIA WHERE CODEMPRESA = {e} AND ESTADO = 0 AND CODPRODUCTO <> 401203").Rows.Count)
    End Sub

    <Fact>
    Public Sub Hoja_de_una_PC_sin_contador_toma_el_numero_1()
        Const e As Long = 4014, s As Long = 40141, c As Long = 40141
        Empresa(e) : Producto(401401, e) : Comprobante(c, e, s)
        Dim inv As New SentIventario.Inventario
        Dim codigo As Long = inv.Insertar(s, e, e, e, s, c, "", Hoy, "0", "1", "1", 1, Lineas({401401, "5", "10", "10"}), "OTRA")
        Assert.Equal(1D, CDec(inv.DsRecorrerDescripcion(codigo).Rows(0)("NUMINVENTARIO")))
    End Sub

End Class
