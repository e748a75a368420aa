Public Class ProductoTests

    Private Sub Clasificaciones(ByVal e As Long)
        For Each t As String In {"RUBRO", "LINEA", "CATEGORIAPRODUCTO|CATEGORIA", "SUBCATEGORIAPRODUCTO|SUBCATEGORIA", "MARCA", "ESTADOPRODUCTO"}
            Dim tabla As String = t.Split("|"c)(0), campo As String = t.Split("|"c).Last()
            Ejecutar($"INSERT INTO {tabla}(COD{campo}, NUM{campo}, DES{campo}) VALUES({e}, '{campo.Substring(0, 2)}1', '{campo} uno')")
        Next
        Ejecutar($"INSERT INTO DESCUENTOPRODUCTO(CODDESCUENTO, NUMDESCUENTO, PORCENTAJEDESCUENTO, CODEMPRESA) VALUES({e}, 'D0', 0, {e})")
    End Sub

    Private Function Nuevo(ByVal p As SentProducto.Producto, ByVal barra As String, ByVal familia As Long, ByVal e As Long) As Boolean
        Return p.Insertar(barra, "ORIG-" & barra, e, familia, e, e, e, e, e, "", "", "", "", e, e, CStr(e), e, e, "0", "0", "0",
                          "Pollo entero " & barra, Hoy, -1, "100", "90", "5", "1", "50", "0", "0", "10", "0", "0", "0", 1, "", "F1", "L1", "RU1", "", e, e, 12, 0)
    End Function

    <Fact>
    Public Sub Producto_se_da_de_alta_con_sus_datos_y_se_modifica_y_elimina()
        Const e As Long = 4050
        Empresa(e) : Clasificaciones(e)
        Ejecutar($"INSERT INTO FAMILIA(CODFAMILIA, NUMFAMILIA, DESFAMILIA, CODEMPRESA) VALUES(40501, 'F2', 'Otra', {e})")
        Dim p As New SentProducto.Producto
        Assert.True(Nuevo(p, "7840001", e, e))
        Assert.True(Nuevo(p, "7840002", e, e))
        Assert.True(Nuevo(p, "7840003", 40501, e))

        Assert.Equal(3, p.DsRecorrerCodigo(e, 0, 0).Rows.Count)
        Dim codigos As DataTable = p.DsRecorrerCodigo(e, 1, e)
        Assert.Equal(2, codigos.Rows.Count)
        Dim codigo As Long = CLng(codigos.Rows(1)("CODPRODUCTO"))
        Dim fila As DataRow = p.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("7840002", fila("CODIGOBARRA"))
        Assert.Equal(Now.ToString("dd/MM/yyyy"), fila("FECHAINGRESO"))
        Assert.Equal(100D, CDec(fila("ULTIMOCOSTO")))
        Assert.Equal(100D, CDec(fila("COSTOPROMEDIO")))
        Assert.Equal(1, CInt(fila("PRODUCTOACTIVO")))
        Assert.Equal("Guaraníes", fila("DESMONEDA"))

        Assert.True(p.Modificar(codigo, "ORIG", e, e, e, e, e, e, e, "", "", "", "", e, e, CStr(e), e, e, "0", "0", "0", "Pollo trozado", Hoy, 1,
                                "120", "100", "110", "5", "1", "50", "0", "0", "10", "0", "0", "0", 1, "7840002", "F1", "L1", "RU1", "Fresco", "3", e, e, 1, 12, 0))
        fila = p.DsRecorrerDescripcionDs(codigo, 0, e, 0, 0).Tables(0).Rows(0)
        Assert.Equal("Pollo trozado", fila("DESPRODUCTO"))
        Assert.Equal(110D, CDec(fila("COSTOPROMEDIO")))
        Assert.Equal("Fresco", p.ExecuteScalar($"SELECT OBSERVACION FROM PRODUCTOS WHERE CODPRODUCTO = {codigo}"))

        Stock(codigo, e * 10 + 1, 5) : Stock(codigo, e * 10 + 2, 0)
        Ejecutar($"INSERT INTO PRECIO(CODPRODUCTO, CODLISTA, CODMONEDA, CODSUCURSAL, CODEMPRESA, CODPRIORIDAD, PRECIOVENTA) VALUES({codigo}, NULL, {e}, {e * 10 + 1}, {e}, {e}, 200)",
                 $"INSERT INTO PRECIOPRIORIDAD(CODPRIORIDAD, NUMPRIORIDAD, DESPRIORIDAD, CODEMPRESA) VALUES({e}, '1', 'Primera', {e})")
        Dim existencia As DataTable = p.CargarExistencia(codigo, 0, e)
        Assert.Equal(1, existencia.Rows.Count)
        Assert.Equal("S1-Central", existencia.Rows(0)("SUCURSAL"))
        Assert.Equal(220D, CDec(p.CargarPrecio(codigo, 0, e).Rows(0)("PRECIOBRUTO")))
        Assert.Equal(220D, CDec(p.CargarPrecio(codigo, 0, e, 1).Rows(0)("PRECIOBRUTO")))

        Assert.True(p.Eliminar(codigo, "7840002", "ORIG", "Pollo trozado", "F1", "L1", "RU1", e, e))
        Assert.Equal(2, p.DsRecorrerCodigo(e, 0, 0).Rows.Count)
        Assert.Equal(5, Leer($"SELECT * FROM AUDITORIATABLA WHERE MODULO = 'Producto' AND CODEMPRESA = {e}").Rows.Count)
    End Sub

    <Fact>
    Public Sub Producto_sin_categoria_guarda_su_imagen_entera()
        Const e As Long = 4051
        Empresa(e) : Clasificaciones(e)
        Dim imagen As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(imagen, {1, 2, 3})
        Dim p As New SentProducto.Producto
        Assert.True(p.Insertar("7840101", "ORIG", e, e, e, e, 0, 0, 0, "", "", "", "", e, e, CStr(e), e, e, "0", "0", "0",
                               "Pollo entero", Hoy, 1, "100", "90", "5", "1", "50", "0", "0", "10", "0", "0", "0", 1, "", "F1", "L1", "RU1", "", e, e, 12, 0, imagen))
        Assert.Equal(3, CType(Valor("SELECT IMAGEN FROM PRODUCTOS WHERE CODIGOBARRA = '7840101'"), Byte()).Length)
    End Sub

End Class
