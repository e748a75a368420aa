Public Class ProduccionConfigTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_el_par_pollito_pollo()
        Leer("INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES(100701, 'P1', 'Pollito BB', 1007) " &
             "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES(100702, 'P2', 'Pollo entero', 1007)")
        Dim config As New SentProduccionConfig.ProduccionConfig
        Assert.True(config.Insertar(100701, 100702, 1, 1007))
        Assert.True(config.Insertar(100702, 100701, 1, 1007))
        Dim codigos As DataTable = config.DsRecorrerCodigo(1007)
        Assert.Equal(2, codigos.Rows.Count)
        Dim primero As Long = codigos.Rows(0)("CODCONFIGURACION")
        Assert.Equal(primero + 1, CLng(codigos.Rows(1)("CODCONFIGURACION")))

        Dim fila As DataRow = config.DsRecorrerDescripcion(primero).Rows(0)
        Assert.Equal("Pollito BB", fila("DESPOLLITO"))
        Assert.Equal("P2", fila("NUMPOLLO"))

        Assert.True(config.Modificar(primero, 100702, 100702, 1, 1007))
        Assert.Equal("Pollo entero", config.DsRecorrerDescripcion(primero).Rows(0)("DESPOLLITO"))

        Assert.False(config.Eliminar("uno"))
        Assert.True(config.Eliminar(primero.ToString))
        Assert.Equal(1, config.DsRecorrerCodigo(1007).Rows.Count)
    End Sub

End Class
