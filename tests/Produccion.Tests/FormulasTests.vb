Public Class FormulasTests

    Private Function Lineas(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("CodProducto,Cantidad,CODUNIDADMEDIDA", filas)
    End Function

    Private Function Estados(ByVal tabla As String, ByVal e As Long) As Integer()
        Return Leer($"SELECT ESTADO FROM {tabla} WHERE CODEMPRESA = {e} ORDER BY CODFORMULA").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub Formula_guarda_sus_ingredientes_y_la_fecha_que_se_le_da()
        Const e As Long = 4510
        Empresa(e) : Producto(451001, e) : Producto(451002, e) : Producto(451003, e)
        Dim f As New SentFormula.formula
        Assert.True(f.Insertar("451001", Hoy, e, e, Lineas({451002, "0,25", e}, {451003, "1.000", e})))
        Dim codigo As Long = CLng(f.DsRecorrerCodigo(e).Tables(0).Rows(0)(0))
        ' Another company's recipe for the same product is not listed.
        Assert.True(f.Insertar("451001", Hoy, e, 4519, Lineas({451002, "5", e})))
        Dim ingredientes As DataTable = f.DsIngrediente(451001, e).Tables(0)
        Assert.Equal({0.25D, 1000D}, ingredientes.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("CANTIDAD"))).OrderBy(Function(x) x))

        Assert.True(f.Modificar(451001, Now.AddDays(-3).Date, codigo, e, Lineas({451003, "2", e})))
        Assert.Equal(Now.AddDays(-3).ToString("dd/MM/yyyy"), f.DsRecorrerDescripcion(codigo, e).Tables(0).Rows(0)("FECHA"))
        Using dr As SqlDataReader = f.drDetalle(codigo, e)
            Assert.True(dr.Read())
            Assert.Equal(2D, CDec(dr("CANTIDAD")))
            Assert.False(dr.Read())
        End Using
        Assert.Equal("P451003", f.DsIngredienteNuevo(451003, e).Tables(0).Rows(0)("CODIGOBARRA"))
        Assert.True(f.Eliminar(codigo, e))
        Assert.Equal(0, f.DsRecorrerCodigo(e).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Balanceado_y_derivado_dejan_una_sola_formula_activa_por_producto()
        Const e As Long = 4511
        Empresa(e) : Producto(451101, e) : Producto(451102, e) : Producto(451103, e)
        Dim b As New SentFormula.FormulaBalanceado
        Assert.True(b.Insertar(451101, Hoy, "100", 1, e, e, Lineas({451102, "60", e}, {451103, "40", e}), e, "1", "1"))
        Assert.True(b.Insertar(451101, Hoy, "95", 0, e, e, Lineas({451102, "50", e}), e, "1", "1"))
        Dim codigos As DataTable = b.DsRecorrerCodigo(e)
        Dim primera As Long = CLng(codigos.Rows(0)(0)), segunda As Long = CLng(codigos.Rows(1)(0))
        Assert.True(b.Activar(segunda, e, e))
        Assert.Equal({0, 1}, Estados("PRODUCCIONFORMULA", e))
        Assert.True(b.Desactivar(segunda, e, e))
        Assert.Equal({0, 0}, Estados("PRODUCCIONFORMULA", e))
        Assert.True(b.Modificar(primera, 451101, Hoy, "98", 1, e, e, Lineas({451103, "100", e}), e, "1", "1"))
        Assert.Equal(98D, CDec(b.DsRecorrerDescripcion(primera).Rows(0)("RENDIMIENTO")))
        Assert.Equal(1, b.DsRecorrerDetalle(primera).Rows.Count)
        Assert.True(b.Eliminar(segunda, 451101, e, e))
        Assert.Equal(1, Leer($"SELECT * FROM AUDITORIATABLA WHERE MODULO = 'Fórmula de Balanceados' AND ELIMINA = 1 AND CODEMPRESA = {e}").Rows.Count)

        Dim d As New SentFormula.FormulaDerivado
        Assert.True(d.Insertar(451101, Hoy, "100", 1, e, e, Lineas({451102, "1", e}, {451103, "2", e}), e, "1", "1"))
        Assert.True(d.Insertar(451101, Hoy, "100", 0, e, e, Lineas({451102, "1", e}), e, "1", "1"))
        codigos = d.DsRecorrerCodigo(e)
        Assert.True(d.Activar(CLng(codigos.Rows(1)(0)), e, e))
        Assert.Equal({0, 1}, Estados("PRODUCCIONDERIVADOFORMULA", e))
        Assert.True(d.Modificar(CLng(codigos.Rows(0)(0)), 451101, Hoy, "90", 0, e, e, Lineas({451103, "3", e}), e, "1", "1"))
        Assert.Equal(3D, CDec(d.DsRecorrerDetalle(CLng(codigos.Rows(0)(0))).Rows(0)("CANTIDAD")))
        Assert.True(d.Desactivar(CLng(codigos.Rows(1)(0)), e, e))
        Assert.True(d.Eliminar(CLng(codigos.Rows(0)(0)), 451101, e, e))
        Assert.Equal({0}, Estados("PRODUCCIONDERIVADOFORMULA", e))
        Assert.Equal("Producto 451101", d.ProductoDatos(451101).Rows(0)("DESPRODUCTO"))
    End Sub

    <Fact>
    Public Sub Balanceado_conserva_la_cabecera_al_leer_el_detalle()
        Const e As Long = 4514
        Empresa(e) : Producto(451401, e) : Producto(451402, e) : Producto(451403, e)
        Dim b As New SentFormula.FormulaBalanceado
        Assert.True(b.Insertar(451401, Hoy, "97", 1, e, e, Lineas({451402, "60", e}, {451403, "40", e}), e, "1", "1"))
        Dim codigo As Long = CLng(b.DsRecorrerCodigo(e).Rows(0)(0))
        Dim cabecera As DataTable = b.DsRecorrerDescripcion(codigo)
        Dim detalle As DataTable = b.DsRecorrerDetalle(codigo)
        Assert.Equal(1, cabecera.Rows.Count)
        Assert.Equal(97D, CDec(cabecera.Rows(0)("RENDIMIENTO")))
        Assert.Equal(2, detalle.Rows.Count)
        Assert.False(detalle.Columns.Contains("RENDIMIENTO"))
    End Sub

    <Fact>
    Public Sub Formula_de_fabrica_se_activa_y_desactiva_en_su_propia_tabla()
        Const e As Long = 4512
        Empresa(e) : Producto(451201, e) : Producto(451202, e) : Producto(451203, e)
        Dim f As New SentFormula.FormulaFabrica
        Assert.True(f.Insertar("Iniciador", Hoy, "100", 0, e, e, Lineas({451203, "80", e}), Tabla("CodProducto,Rendimiento", {451201, "60"}, {451202, "40"}), e, "1", "1"))
        Dim codigo As Long = CLng(f.DsRecorrerCodigofabrica(e).Rows(0)(0))
        Assert.Equal(2, f.DsRecorrerDetalleProductosFabrica(codigo).Rows.Count)
        Assert.Equal(80D, CDec(f.DsRecorrerDetalleFabrica(codigo).Rows(0)("CANTIDAD")))

        Assert.True(f.ActivarFabrica(codigo, e, e))
        Assert.Equal({1}, Estados("PRODUCCIONFORMULAFABRICA", e))
        Assert.True(f.DesactivarFabrica(codigo, e, e))
        Assert.Equal({0}, Estados("PRODUCCIONFORMULAFABRICA", e))

        Assert.True(f.ModificarFabrica(codigo, "Terminador", Hoy, "90", 1, e, e, Lineas({451203, "70", e}, {451202, "5", e}), Tabla("CodProducto,Rendimiento", {451201, "100"}), e, "1", "1"))
        Dim cabecera As DataTable = f.DsRecorrerDescripcionFabrica(codigo)
        Assert.Equal(2, f.DsRecorrerDetalleFabrica(codigo).Rows.Count)
        Assert.Equal("Terminador", cabecera.Rows(0)("CODIGOBARRA"))
        Assert.True(f.EliminarFabrica(codigo, 0, e, e))
        Assert.Equal(0, f.DsRecorrerCodigofabrica(e).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM PRODUCCIONFORMULAPRODUCTOFABRICA WHERE CODFORMULA = " & codigo).Rows.Count)
        Assert.Equal(1, Leer($"SELECT * FROM AUDITORIATABLA WHERE MODULO = 'Fórmula de Balanceados Fabrica' AND ELIMINA = 1 AND CODEMPRESA = {e}").Rows.Count)

        ' Activar and Desactivar without the suffix act on the plain formulas.
        Assert.True(New SentFormula.FormulaBalanceado().Insertar(451201, Hoy, "100", 0, e, e, Lineas({451203, "1", e}), e, "1", "1"))
        Dim balanceado As Long = CLng(f.DsRecorrerCodigo(e).Rows(0)(0))
        Assert.True(f.Activar(balanceado, e, e))
        Assert.Equal({1}, Estados("PRODUCCIONFORMULA", e))
        Assert.True(f.Desactivar(balanceado, e, e))
        Assert.Equal({0}, Estados("PRODUCCIONFORMULA", e))
    End Sub

    <Fact>
    Public Sub Receta_no_se_repite_con_los_mismos_productos()
        Const e As Long = 4513
        Empresa(e) : Producto(451301, e) : Producto(451302, e) : Producto(451303, e)
        Dim r As New SentFormula.FormulaReceta
        Assert.True(r.Insertar("12", 451301, Hoy, "10", 1, e, e, Lineas({451302, "2", e}, {451303, "0,5", e}), e, "1", "1"))
        Dim codigo As Long = CLng(r.DsRecorrerCodigo(e).Rows(0)(0))
        Assert.Equal(2, r.CargarDetalle(codigo).Rows.Count)

        Assert.False(r.ControlRecetaDet("12/1", Lineas({451302, "9", e}, {451303, "9", e}), e))
        Assert.True(r.ControlRecetaDet("12/1", Lineas({451303, "9", e}, {451302, "9", e}), e))
        Assert.True(r.ControlRecetaDet("13", Lineas({451302, "2", e}, {451303, "0,5", e}), e))

        Assert.True(r.Modificar(codigo, 451301, Hoy, "12", 1, e, e, Lineas({451302, "3", e}), e, "1", "1"))
        Assert.Equal("12", r.DsRecorrerDescripcion(codigo).Rows(0)("NUMRECETA"))
        Assert.Equal(3D, CDec(r.DsRecorrerDetalle(codigo).Rows(0)("CANTIDAD")))
        Assert.True(r.Desactivar(codigo, e, e))
        Assert.Equal(0, CInt(Valor("SELECT ESTADO FROM PRODUCCIONRECETA WHERE CODRECETA = " & codigo)))
        Assert.True(r.Activar(codigo, e, e))
        Assert.True(r.Eliminar(codigo, 451301, e, e))
        Assert.Equal(0, r.DsRecorrerCodigo(e).Rows.Count)
    End Sub

End Class
