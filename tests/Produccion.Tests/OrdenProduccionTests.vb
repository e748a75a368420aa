Public Class OrdenProduccionTests

    Private Function MateriaPrima(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("CODPRODUCTO,CODSUCURSAL,LIN,CANTIDAD,COSTO", filas)
    End Function

    Private Function Stocks(ByVal t As DataTable) As Decimal()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("STOCK"))).ToArray()
    End Function

    <Fact>
    Public Sub Orden_de_balanceado_consume_la_materia_prima_y_eliminarla_la_devuelve()
        Const e As Long = 4520, s1 As Long = 45201, s2 As Long = 45202, c As Long = 45201
        Empresa(e) : Producto(452001, e) : Producto(452002, e, 3) : Producto(452003, e, 2) : Producto(452004, e, 1, actualizarStock:=0)
        Stock(452002, s1, 100) : Stock(452003, s1, 50) : Stock(452002, s2, 30)
        Comprobante(c, e, s1)
        Assert.True(New SentFormula.FormulaBalanceado().Insertar(452001, Hoy, "100", 1, e, e, Tabla("CodProducto,Cantidad", {452002, "0,6"}, {452003, "0,4"}, {452004, "0,5"}), e, "1", "1"))
        Dim o As New SentOrdenProduccion.OrdenProduccion
        ' Stock-controlled materials show the branch stock, the others the formula quantity times 10.
        Assert.Equal({100D, 50D, 5D}, Stocks(o.DsMateriaPrima(452001, s1, e, "10")))
        Assert.Equal({30D, 100D}, o.DsMateriaPrimaSucursal(452002, s1).Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("CANTIDAD"))))

        Dim productos As DataTable = Tabla("CODPRODUCTO,LIN,CANTIDAD,COSTO,CODFORMULA", {452001, 1, "10", "2,8", 1})
        ' A material line that is no number undoes the whole order.
        Assert.ThrowsAny(Of Exception)(Function() New SentOrdenProduccion.OrdenProduccion().Insertar(s1, s1, c, e, Hoy, "", e, "1", "1", productos, MateriaPrima({452002, s1, 1, "6", "3"}, {452003, s1, 2, "x", "2"}), IP, e, e))
        Assert.Equal(100D, Existencia(452002, s1))
        Assert.Equal(0, o.DsRecorrerCodigo(e).Rows.Count)

        Dim codigo As Long = o.Insertar(s1, s1, c, e, Hoy, "Lote 1", e, "1", "1", productos,
                                        MateriaPrima({452002, s1, 1, "6", "3"}, {452003, s1, 2, "4", "2"}, {452004, s1, 3, "5", "1"}), IP, e, e)
        Assert.Equal(94D, Existencia(452002, s1))
        Assert.Equal(46D, Existencia(452003, s1))
        Assert.Equal(0D, Existencia(452004, s1))
        Dim cabecera As DataRow = o.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal(1D, CDec(cabecera("NUMERO")))
        Assert.Equal("Granja Sur", cabecera("PROVEEDOR"))
        Assert.Equal(2.8D, CDec(o.DsRecorrerProductos(codigo).Rows(0)("COSTO")))

        Dim usada As DataTable = o.DsRecorrerMateriaPrima(codigo)
        Assert.Equal(3, usada.Rows.Count)
        Assert.True(o.Eliminar(codigo, "1", s1, c, e, Hoy, "", e, "1", "1", Nothing, usada, IP, e, e))
        Assert.Equal(100D, Existencia(452002, s1))
        Assert.Equal(50D, Existencia(452003, s1))
        Assert.Equal(0, o.DsRecorrerCodigo(e).Rows.Count)
        ' A PC with no counter row yet starts at number 1.
        Dim otra As Long = o.Insertar(s1, s1, c, e, Hoy, "", e, "1", "1", productos, MateriaPrima({452002, s1, 1, "6", "3"}), "OTRA", e, e)
        Assert.Equal(1D, CDec(o.DsRecorrerDescripcion(otra).Rows(0)("NUMERO")))
    End Sub

    <Fact>
    Public Sub Orden_con_dos_productos_consume_cada_materia_prima_una_vez()
        Const e As Long = 4523, s As Long = 45231, c As Long = 45231
        Empresa(e) : Producto(452301, e) : Producto(452302, e) : Producto(452303, e) : Producto(452304, e)
        Stock(452303, s, 100) : Stock(452304, s, 50)
        Comprobante(c, e, s)
        Dim o As New SentOrdenProduccion.OrdenProduccion
        Dim productos As DataTable = Tabla("CODPRODUCTO,LIN,CANTIDAD,COSTO,CODFORMULA", {452301, 1, "10", "2", 1}, {452302, 2, "5", "3", 2})
        Dim codigo As Long = o.Insertar(s, s, c, e, Hoy, "", e, "1", "1", productos, MateriaPrima({452303, s, 1, "6", "3"}, {452304, s, 2, "4", "2"}), IP, e, e)
        Assert.Equal(94D, Existencia(452303, s))
        Assert.Equal(46D, Existencia(452304, s))
        Dim usada As DataTable = o.DsRecorrerMateriaPrima(codigo)
        Assert.Equal(2, usada.Rows.Count)
        Assert.True(o.Eliminar(codigo, "1", s, c, e, Hoy, "", e, "1", "1", Nothing, usada, IP, e, e))
        Assert.Equal(100D, Existencia(452303, s))
        Assert.Equal(50D, Existencia(452304, s))
    End Sub

    <Fact>
    Public Sub Orden_de_cocinados_con_dos_productos_consume_cada_materia_prima_una_vez()
        Const e As Long = 4524, s As Long = 45241, c As Long = 45241
        Empresa(e) : Producto(452401, e) : Producto(452402, e) : Producto(452403, e)
        Stock(452403, s, 100)
        Comprobante(c, e, s)
        Dim o As New SentOrdenProduccion.OrdenProduccionCocinados
        Dim productos As DataTable = Tabla("CODPRODUCTO,LIN,CANTIDAD,COSTO,CODRECETA", {452401, 1, "8", "30", 1}, {452402, 2, "2", "30", 2})
        Dim orden As Long = o.Insertar(s, s, c, e, Hoy, "", e, "1", "1", productos, MateriaPrima({452403, s, 1, "16", "10"}), IP, e, e, Nothing)
        Assert.Equal(84D, Existencia(452403, s))
        Assert.True(o.Eliminar(orden, "1", s, c, e, Hoy, "", e, "1", "1", productos, o.DsRecorrerMateriaPrima(orden), IP, e, e))
        Assert.Equal(100D, Existencia(452403, s))
    End Sub

    <Fact>
    Public Sub Orden_de_cocinados_consume_materia_prima_y_su_ingreso_suma_el_producto()
        Const e As Long = 4521, s As Long = 45211, c As Long = 45211, ci As Long = 45212
        Empresa(e) : Producto(452101, e) : Producto(452102, e) : Producto(452103, e)
        Stock(452102, s, 40) : Stock(452103, s, 10) : Stock(452102, s + 1, 7)
        Comprobante(c, e, s) : Comprobante(ci, e, s, 0, "IRT")
        Dim r As New SentFormula.FormulaReceta
        Assert.True(r.Insertar("1", 452101, Hoy, "1", 1, e, e, Tabla("CodProducto,Cantidad", {452102, "2"}, {452103, "0,5"}), e, "1", "1"))
        Dim receta As Long = CLng(r.DsRecorrerCodigo(e).Rows(0)(0))
        Dim o As New SentOrdenProduccion.OrdenProduccionCocinados
        Dim productos As DataTable = Tabla("CODPRODUCTO,LIN,CANTIDAD,COSTO,CODRECETA", {452101, 1, "8", "30", receta})
        Dim orden As Long = o.Insertar(s, s, c, e, Hoy, "", e, "1", "1", productos, MateriaPrima({452102, s, 1, "16", "10"}, {452103, s, 2, "4", "2"}), IP, e, e, Nothing)
        Assert.Equal(24D, Existencia(452102, s))
        Assert.Equal(6D, Existencia(452103, s))

        ' A past date takes its stock from DBO.FN_STOCK_SUCURSAL, which gives back today's order.
        Assert.Equal({40D, 10D}, Stocks(o.DsMateriaPrima(452101, s, e, "8", Ayer, 0, 0, receta)))
        Assert.Equal({24D, 6D}, Stocks(o.DsMateriaPrima(452101, s, e, "8", Hoy, 0, 0, receta)))
        Assert.Equal({7D, 40D}, o.DsMateriaPrimaSucursal(452102, s, Ayer, 0, 0).Rows.Cast(Of DataRow)().Select(Function(f) CDec(f("CANTIDAD"))))
        Assert.Equal(1, o.DsRecorrerProductos(orden).Rows.Count)

        productos.Rows(0)("CANTIDAD") = "7"
        Assert.Equal(orden, o.Modificar(CStr(orden), "1", s, s, c, e, Hoy, "", e, "1", "1", productos, MateriaPrima(), e, e, Nothing))

        Dim i As New SentIngresoDerivadosProductosTerminados.IngresoRecetaTerminada
        Dim estado As Integer
        i.VerificaCantidad(orden, 452101, "9", estado)
        Assert.Equal(1, estado)
        Dim recibido As DataTable = Tabla("LIN,CODPRODUCTO,Cantidad,Costo,CODORDEN", {1, 452101, "5", "31", orden})
        Dim ingreso As Long = i.Insertar(e, e, s, s, e, ci, Hoy, e, "1", "1", recibido, IP)
        Assert.Equal(5D, Existencia(452101, s))
        Assert.Equal(31D, CDec(Valor("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 452101")))
        Assert.Equal(2D, i.DevuelveCantidad(orden, 452101))
        Assert.Equal("1", i.DrRecorrerDetalle(ingreso).Rows(0)("NUMERO"))
        Assert.True(i.Eliminar(ingreso, "1", e, e, s, e, ci, Hoy, e, "1", "1", recibido))
        Assert.Equal(0D, Existencia(452101, s))
        Assert.Equal(0, i.DsRecorrerCodigo(e).Rows.Count)

        Assert.True(o.Eliminar(orden, "1", s, c, e, Hoy, "", e, "1", "1", productos, o.DsRecorrerMateriaPrima(orden), IP, e, e))
        Assert.Equal(40D, Existencia(452102, s))
        Assert.Equal(10D, Existencia(452103, s))
    End Sub

    <Fact>
    Public Sub Ingreso_de_derivados_no_supera_lo_producido_y_suma_stock_y_costo()
        Const e As Long = 4522, s As Long = 45221, ci As Long = 45221
        Empresa(e) : Producto(452201, e) : Producto(452202, e)
        Stock(452201, s, 3)
        Comprobante(ci, e, s, 4)
        Ejecutar($"INSERT INTO ORDENPRODUCCIONDERIVADO(CODORDENPRODUCCION, CODCOMPROBANTE, NUMEROOP) VALUES(45221, {ci}, '7')",
                 "INSERT INTO ORDENPRODUCCIONDERIVADODETALLE(CODORDENPRODUCCION, CODPRODUCTO, CANTIDAD) VALUES(45221, 452201, 10)",
                 "INSERT INTO ORDENPRODUCCIONDERIVADODETALLE(CODORDENPRODUCCION, CODPRODUCTO, CANTIDAD) VALUES(45221, 452202, 4)",
                 $"INSERT INTO PRODUCCIONDERIVADOINGRESOPRODUCTO(CODINGRESOPROTER, CODCOMPROBANTE, NUMCOMPROBANTE, CODEMPRESA) VALUES(45229, {ci}, 5, 4999)")
        Dim i As New SentIngresoDerivadosProductosTerminados.IngresoDerivadosProductosTerminados
        Dim estado As Integer
        Assert.Equal("La cantidad ingresada no puede ser mayor a la cantidad producida...", i.VerificaCantidad(45221, 452201, "12", estado))
        Assert.Equal(1, estado)
        Assert.StartsWith("No existen", i.VerificaCantidad(45221, 452203, "1", estado))

        Dim detalle As DataTable = Tabla("LIN,CODPRODUCTO,Cantidad,Costo,CODORDEN", {1, 452201, "6", "15", 45221}, {2, 452202, "4", "7,5", 45221})
        Dim codigo As Long = i.Insertar(e, e, s, s, e, ci, Hoy, e, "1", "1", detalle, IP)
        Assert.Equal(9D, Existencia(452201, s))
        Assert.Equal(4D, Existencia(452202, s))
        Assert.Equal(7.5D, CDec(Valor("SELECT COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = 452202")))
        ' Number 5 is taken, so the receipt gets 6.
        Assert.Equal(6D, CDec(i.DsRecorrerDescripcion(codigo).Rows(0)("NUMERO")))
        Assert.Equal("7", i.DrRecorrerDetalle(codigo).Rows(0)("NUMERO"))

        Assert.Equal(4D, i.DevuelveCantidad(45221, 452201))
        i.VerificaCantidad(45221, 452201, "5", estado)
        Assert.Equal(1, estado)
        Assert.Equal("0", i.VerificaCantidad(45221, 452201, "4", estado))
        Assert.Equal(0, estado)

        Assert.True(i.Eliminar(codigo, "6", e, e, s, e, ci, Hoy, e, "1", "1", detalle))
        Assert.Equal(3D, Existencia(452201, s))
        Assert.Equal(0D, Existencia(452202, s))
        ' A PC with no counter row yet starts at number 1.
        Assert.Equal(1D, CDec(i.DsRecorrerDescripcion(i.Insertar(e, e, s, s, e, ci, Hoy, e, "1", "1", detalle, "OTRA")).Rows(0)("NUMERO")))
    End Sub

End Class
