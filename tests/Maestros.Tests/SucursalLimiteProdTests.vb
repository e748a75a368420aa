Public Class SucursalLimiteProdTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_limites_con_su_auditoria()
        Leer("INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(102701, 'L1', 'Depósito', 1027) " &
             "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES(102701, 'HA', 'Harina', 1027) " &
             "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES(102702, 'SA', 'Sal', 1027)")
        Dim limite As New sentSucursalLimiteProd.sentSucursalLimiteProd
        Assert.True(limite.Insertar(102701, 102701, "100", "Depósito", "Harina", 1, 1027))
        Assert.True(limite.Insertar(102701, 102702, "50", "Depósito", "Sal", 1, 1027))
        Assert.Equal(2, limite.DsRecorrerCodigo(1027).Rows.Count)

        Assert.True(limite.Modificar(102701, "Depósito", 102701, "Harina", "150.5", 1, 1027))
        Dim fila As DataRow = limite.DsRecorrerDescripcion(102701, 102701).Rows(0)
        Assert.Equal("Depósito", fila("DESSUCURSAL"))
        Assert.Equal("HA", fila("NUMPRODUCTO"))
        Assert.Equal(150.5D, CDec(fila("CANTIDADMAXIMA")))

        Assert.True(limite.Eliminar(102701, "Depósito", 102702, "Sal", "50", 1, 1027))
        Assert.Equal(1, limite.DsRecorrerCodigo(1027).Rows.Count)
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Limite de Producto por Sucursal' AND CODEMPRESA = 1027")))
    End Sub

End Class
