Public Class TipoListaPrecioTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_listas_con_lista_base()
        Dim lista As New sentTipoListaPrecio.TipoListaPrecio
        Assert.True(lista.Insertar("L1", "Lista base", "Lista de Precio", 0, 0, "0", "0", 1, 1010))
        Dim base As Long = lista.DsRecorrerCodigo(1010).Rows(0)("CODLISTA")
        Assert.True(lista.Insertar("L2", "Mayorista", "Lista de Precio", 1, base, "100", "10", 1, 1010))
        Dim combo As DataTable = lista.CargarlistaPrecio(1010)
        Assert.Equal(2, combo.Rows.Count)
        Assert.Equal("Mayorista", combo.Rows(1)("DESCRIPCION"))
        Dim mayorista As Long = combo.Rows(1)("CODIGO")

        Assert.Equal(0D, CDec(lista.DsRecorrerDescripcion(base).Rows(0)("CODMONEDA")))
        Dim fila As DataRow = lista.DsRecorrerDescripcion(mayorista).Rows(0)
        Assert.Equal("GS", fila("NUMMONEDA"))
        Assert.Equal(CDec(base), CDec(fila("CODLISTABASE")))
        Assert.Equal("L1", fila("NUMLISTA1"))
        Assert.Equal(10D, CDec(fila("PORCENTAJE")))

        Assert.True(lista.Modificar(mayorista, "L2", "Mayorista 2", "Lista de Precio", 0, 0, "1", "15", 1, 1010))
        fila = lista.DsRecorrerDescripcion(mayorista).Rows(0)
        Assert.Equal("Mayorista 2", fila("DESLISTA"))
        Assert.Equal("", fila("NUMMONEDA"))
        Assert.True(IsDBNull(fila("CODLISTABASE")))

        Assert.True(lista.Eliminar(base, "L1", "Lista base", "Lista de Precio", 1, 1010))
        Assert.Equal(1, lista.DsRecorrerCodigo(1010).Rows.Count)
    End Sub

End Class
