Public Class LimiteCreditoTests

    <Fact>
    Public Sub Actualizar_por_porcentaje_con_condicion_y_por_importe()
        Leer("INSERT INTO TIPOCLIENTE(CODTIPOCLIENTE, NUMTIPOCLIENTE, DESTIPOCLIENTE) VALUES(102501, 'TC', 'Comercio') " &
             "INSERT INTO VENDEDOR(CODVENDEDOR, NUMVENDEDOR, DESVENDEDOR, CODEMPRESA) VALUES(102501, 'VL1', 'Vera', 1025) " &
             "INSERT INTO VENDEDOR(CODVENDEDOR, NUMVENDEDOR, DESVENDEDOR, CODEMPRESA) VALUES(102502, 'VL2', 'Sosa', 1025) " &
             "INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, APELLIDO, NOMBRE, LIMCREDITO, CODTIPOCLIENTE, CODVENDEDOR, CODEMPRESA) VALUES(102501, 'A1', 'Alba', 'Eva', 1000000, 102501, 102501, 1025) " &
             "INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, APELLIDO, NOMBRE, LIMCREDITO, CODTIPOCLIENTE, CODVENDEDOR, CODEMPRESA) VALUES(102502, 'B2', 'Bello', 'Ivo', 2000000, 102501, 102502, 1025)")
        Dim limite As New sentLimiteCredito.LimiteCredito
        Assert.True(limite.Actualizar("Suba de vendedor Vera", "10", "1", " AND CODVENDEDOR = 102501", 1, 1025))
        Dim grilla As DataTable = limite.Cargar_Grilla(" ORDER BY C.NUMCLIENTE", 1025, 0)
        Assert.Equal(2, grilla.Rows.Count)
        Assert.Equal("1100000", grilla.Rows(0)("LIMCREDITO"))
        Assert.Equal("2000000", grilla.Rows(1)("LIMCREDITO"))
        Assert.Equal("Bello Ivo", grilla.Rows(1)("DESCLIENTE"))

        Assert.True(limite.Actualizar("Tope general", "500000", "0", "", 1, 1025))
        Assert.Equal(1000000D, CDec(Valor("SELECT SUM(LIMCREDITO) FROM CLIENTES WHERE CODEMPRESA = 1025")))
        Assert.Equal(2, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Limite de Crédito - Clientes' AND CODEMPRESA = 1025")))
    End Sub

End Class
