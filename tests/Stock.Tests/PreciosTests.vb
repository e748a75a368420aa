Public Class PreciosTests

    Private Sub Lista(ByVal codigo As Long, ByVal e As Long, ByVal base As String, ByVal porcentaje As Long, Optional ByVal redondeo As Long = 0)
        Ejecutar($"INSERT INTO TIPOLISTA(CODLISTA, NUMLISTA, DESLISTA, CODEMPRESA, CODLISTABASE, PORCENTAJE, CODMONEDA, REDONDEO) VALUES({codigo}, 'L{codigo}', 'Lista {codigo}', {e}, {base}, {porcentaje}, {e}, {redondeo})")
    End Sub

    Private Function Precios(ByVal lista As Long) As Decimal()
        Return Leer($"SELECT PRECIOVENTA FROM PRECIO WHERE CODLISTA = {lista} ORDER BY CODPRODUCTO").Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub Generacion_copia_la_lista_base_y_la_actualizacion_sigue_a_las_dependientes()
        Const e As Long = 4040, s1 As Long = 40401, s2 As Long = 40402
        Empresa(e) : Producto(404001, e) : Producto(404002, e)
        Lista(40401, e, "NULL", 0) : Lista(40402, e, "NULL", 0) : Lista(40403, e, "40402", 50)
        Ejecutar($"INSERT INTO PRECIO(CODPRODUCTO, CODLISTA, CODMONEDA, CODSUCURSAL, CODEMPRESA, PRECIOVENTA) VALUES(404001, 40401, {e}, {s1}, {e}, 100)",
                 $"INSERT INTO PRECIO(CODPRODUCTO, CODLISTA, CODMONEDA, CODSUCURSAL, CODEMPRESA, PRECIOVENTA) VALUES(404002, 40401, {e}, {s1}, {e}, 80)")
        Dim g As New SentGeneraPrecio.GeneraPrecio

        Assert.True(g.Insertar(e, e, 1, 40402, s2, 1, 40401, CStr(e), "10", "2"))
        Assert.Equal({110D, 88D}, Precios(40402))
        Assert.Equal(2, Leer($"SELECT * FROM PRECIO WHERE CODLISTA = 40402 AND CODSUCURSAL = {s2} AND CODLISTABASE = 40401").Rows.Count)
        Assert.Equal(10D, CDec(Valor("SELECT PORCENTAJE FROM TIPOLISTA WHERE CODLISTA = 40402")))

        ' The list follows its base at 20 %, and list 40403 follows it at 50 %.
        Assert.True(g.ActualizarPrecio(e, e, 40402, s2, "1", 40401, CStr(e), "20", "2"))
        Assert.Equal({120D, 96D}, Precios(40402))
        Assert.Equal({180D, 144D}, Precios(40403))
        Assert.Equal(2D, CDec(Valor("SELECT MAX(REDONDEO) FROM PRECIO WHERE CODLISTA = 40402 AND ESTADO = 2")))
        Assert.Equal(3, g.DsRecorrerCodigo(e).Rows.Count)
        Assert.Equal(2, g.DsRecorrerDescripcion(40403).Rows.Count)
    End Sub

    <Fact>
    Public Sub La_actualizacion_guarda_en_las_dependientes_su_propio_redondeo()
        Const e As Long = 4044, s As Long = 40441
        Empresa(e) : Producto(404401, e)
        Lista(40441, e, "NULL", 0) : Lista(40442, e, "40441", 10) : Lista(40443, e, "40442", 50, 1) : Lista(40444, e, "40443", 20, 3)
        Ejecutar($"INSERT INTO PRECIO(CODPRODUCTO, CODLISTA, CODMONEDA, CODSUCURSAL, CODEMPRESA, PRECIOVENTA) VALUES(404401, 40441, {e}, {s}, {e}, 100)")
        Dim g As New SentGeneraPrecio.GeneraPrecio

        Assert.True(g.ActualizarPrecio(e, e, 40442, s, "1", 40441, CStr(e), "10", "2"))
        Assert.Equal({110D, 165D, 198D}, {Precios(40442)(0), Precios(40443)(0), Precios(40444)(0)})
        Dim redondeos As DataTable = Leer("SELECT REDONDEO FROM PRECIO WHERE CODLISTA IN (40443, 40444) ORDER BY CODLISTA")
        Assert.Equal({1D, 3D}, redondeos.Rows.Cast(Of DataRow)().Select(Function(r) If(IsDBNull(r(0)), -1D, CDec(r(0)))).ToArray())
    End Sub

    <Fact>
    Public Sub La_actualizacion_sigue_a_las_dependientes_con_la_maquina_en_otra_cultura()
        Const e As Long = 4046, s As Long = 40461
        Empresa(e) : Producto(404601, e)
        Lista(40461, e, "NULL", 0) : Lista(40462, e, "40461", 10) : Lista(40463, e, "40462", 50) : Lista(40464, e, "40463", 20)
        Ejecutar($"INSERT INTO PRECIO(CODPRODUCTO, CODLISTA, CODMONEDA, CODSUCURSAL, CODEMPRESA, PRECIOVENTA) VALUES(404601, 40461, {e}, {s}, {e}, 100)")
        Dim g As New SentGeneraPrecio.GeneraPrecio
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' en-US writes the percentage 50 of list 40463 as "50.00000", with a dot for decimals.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.True(g.ActualizarPrecio(e, e, 40462, s, "1", 40461, CStr(e), "10", "2"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal({110D, 165D, 198D}, {Precios(40462)(0), Precios(40463)(0), Precios(40464)(0)})
    End Sub

    <Fact>
    Public Sub Mantenimiento_recalcula_las_listas_dependientes_del_producto()
        Const e As Long = 4041, s As Long = 40411
        Empresa(e) : Producto(404101, e)
        Lista(40411, e, "NULL", 0) : Lista(40412, e, "40411", 10) : Lista(40413, e, "40412", 50)
        Dim m As New sentMantenimientoPrecio.sentMantenimientoPrecio

        Assert.True(m.Insertar(404101, 40411, e, 1, s, "100", "0", "0", "0", e, e, 1))
        Assert.Equal({100D, 110D, 165D}, {Precios(40411)(0), Precios(40412)(0), Precios(40413)(0)})
        Assert.True(m.ExisteDetallePrecio("404101", s, e, 40412, e, 40411))
        Assert.False(m.ExisteDetallePrecio("404101", s + 1, e, 40412, e, 40411))

        Assert.True(m.Modificar(404101, 40411, e, 1, s, "200", "0", "0", "0", e, e, 0))
        Assert.Equal({200D, 220D, 330D}, {Precios(40411)(0), Precios(40412)(0), Precios(40413)(0)})
        Assert.Equal(3, m.CargarPrecio(404101, 0, e).Rows.Count)

        Assert.True(m.Eliminar(404101, 40413, e, 1, s, "330", e, e))
        Assert.Equal(2, m.CargarPrecio(404101, 0, e).Rows.Count)
        Assert.True(m.EliminarTodo(404101, e, e))
        Assert.False(m.ExistePrecio("404101", e))
    End Sub

    <Fact>
    Public Sub Mantenimiento_guarda_las_dependientes_en_la_moneda_del_precio()
        Const e As Long = 4043, s As Long = 40431
        Empresa(e) : Producto(404301, e)
        Lista(40431, e, "NULL", 0)
        Ejecutar($"INSERT INTO TIPOLISTA(CODLISTA, NUMLISTA, DESLISTA, CODEMPRESA, CODLISTABASE, PORCENTAJE, CODMONEDA, REDONDEO) VALUES(40432, 'L40432', 'Lista 40432', {e}, 40431, 10, {e + 1}, 0)")
        Dim m As New sentMantenimientoPrecio.sentMantenimientoPrecio
        Assert.True(m.Insertar(404301, 40431, e, 1, s, "100", "0", "0", "0", e, e, 1))
        Assert.True(m.Modificar(404301, 40431, e, 1, s, "200", "0", "0", "0", e, e, 0))
        ' The dependent price is kept in the currency of the price it follows, so saving again updates it.
        Assert.Equal({220D}, Precios(40432))
    End Sub

    <Fact>
    Public Sub Precio_de_venta_guarda_el_tipo_de_cliente_dado()
        Const e As Long = 4042, s1 As Long = 40421, s2 As Long = 40422
        Empresa(e) : Producto(404201, e)
        Lista(40421, e, "NULL", 0)
        Ejecutar($"INSERT INTO PRECIOPRIORIDAD(CODPRIORIDAD, NUMPRIORIDAD, DESPRIORIDAD, CODEMPRESA) VALUES({e}, '1', 'Primera', {e})")
        Dim p As New SentPrecioVenta.PrecioVenta

        Assert.True(p.Insertar(e, 404201, s1, 3, 40421, e, e, "1500.456", e))
        Assert.True(p.Insertar(e, 404201, s2, 0, 40421, e, e, "900", e))
        Dim tipos As DataTable = Leer("SELECT CODTIPOCLIENTE FROM PRECIO WHERE CODPRODUCTO = 404201 ORDER BY CODSUCURSAL")
        Assert.Equal(3D, CDec(tipos.Rows(0)(0)))
        Assert.True(IsDBNull(tipos.Rows(1)(0)))
        Assert.Equal("1500.46", CStr(p.CargarPrecio(404201, 2, e).Tables(0).Select($"CODSUCURSAL = {s1}")(0)("PRECIOVENTA")).Trim())

        Assert.True(p.Modificar(e, s1, 404201, 3, e, e, "1600", e, 40421))
        Assert.Equal(1600D, CDec(Valor($"SELECT PRECIOVENTA FROM PRECIO WHERE CODSUCURSAL = {s1} AND CODPRODUCTO = 404201")))
        Assert.True(p.ExisteDetallePrecio("404201", s2, e, 0, 40421, e, e))
        Assert.True(p.EliminarPrecio(s2, 404201, e, e, "40421", e))
        Assert.False(p.ExisteDetallePrecio("404201", s2, e, 0, 40421, e, e))
        ' A price without a list, which CargarPrecio shows as list 0, goes as list "0".
        Ejecutar($"INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODMONEDA, CODPRIORIDAD, PRECIOVENTA, CODEMPRESA) VALUES(404201, {s2}, {e}, {e}, 700, {e})")
        Assert.True(p.EliminarPrecio(s2, 404201, e, e, "0", e))
        Assert.Equal(0D, CDec(Valor($"SELECT COUNT(*) FROM PRECIO WHERE CODSUCURSAL = {s2}")))
        Assert.True(p.EliminarTodo(404201, e))
        Assert.False(p.ExistePrecio("404201", e))
    End Sub

    <Fact>
    Public Sub Precio_de_venta_se_guarda_con_la_maquina_en_otra_cultura()
        Const e As Long = 4045, s As Long = 40451
        Empresa(e) : Producto(404501, e)
        Lista(40451, e, "NULL", 0)
        Dim p As New SentPrecioVenta.PrecioVenta
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' ko-KR writes the clock as "2026-12-17 오전 5:48:29", which es-PY does not read back.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ko-KR")
        Try
            Assert.True(p.Insertar(e, 404501, s, 0, 40451, e, e, "900", e))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal(900D, CDec(Valor($"SELECT PRECIOVENTA FROM PRECIO WHERE CODPRODUCTO = 404501 AND CODSUCURSAL = {s}")))
    End Sub

End Class
