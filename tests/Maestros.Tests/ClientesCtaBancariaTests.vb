Public Class ClientesCtaBancariaTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_cuentas_del_cliente()
        Leer("INSERT INTO BANCO(CODBANCO, NUMBANCO, DESBANCO) VALUES(102101, 'B2', 'Banco Dos') " &
             "INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, APELLIDO, NOMBRE, CODEMPRESA) VALUES(102101, 'CL2', 'Gómez', 'Rosa', 1021)")
        Dim cuentas As New SentClientesCtaBancaria.ClientesCtaBancaria
        Assert.Equal("Gómez Rosa", cuentas.DsRecorrerCodigo(1021).Rows(0)("DESCRIPCION"))
        Assert.True(cuentas.Insertar(102101, "Rosa", 102101, "Banco Dos", "002-1", "Rosa Gómez", 1, 1021))
        Assert.True(cuentas.Insertar(102101, "Rosa", 102101, "Banco Dos", "002-2", "Rosa Gómez", 1, 1021))
        Assert.True(cuentas.Insertar(102101, "Rosa", 102101, "Banco Dos", "002-3", "Rosa Gómez", 1, 1021))
        Assert.Equal(3, cuentas.DsRecorrerDescripcion(1021, 102101).Rows.Count)

        Assert.True(cuentas.Modificar(102101, "Rosa", 102101, "Banco Dos", "002-2", "Pedro Gómez", 1, 1021))
        Assert.Equal("Pedro Gómez", Valor("SELECT TITULAR FROM CLIENTESCTABANCARIA WHERE NUMCUENTA = '002-2' AND CODEMPRESA = 1021"))
        Assert.Equal("Rosa Gómez", Valor("SELECT TITULAR FROM CLIENTESCTABANCARIA WHERE NUMCUENTA = '002-1' AND CODEMPRESA = 1021"))

        ' The other class over the same table sees these accounts by their generated code.
        Dim porCodigo As New SentClienteCtaBancaria.ClienteCtaBancaria
        Dim codigos As DataTable = porCodigo.DsRecorrerCodigo(1021).Tables(0)
        Assert.Equal(3, codigos.Rows.Count)
        Assert.True(porCodigo.Eliminar(codigos.Compute("MAX(CODCLIENTECTA)", ""), "002-3", "", 1, 1021))

        Assert.True(cuentas.Eliminar(102101, "Rosa", 2, "102101", "Banco Dos", "002-1", 1, 1021))
        Dim resto As DataTable = cuentas.DsRecorrerDescripcion(1021, 102101)
        Assert.Equal(1, resto.Rows.Count)
        Assert.Equal("002-2", resto.Rows(0)("NUMCUENTA"))
        Assert.Equal("Banco Dos", resto.Rows(0)("DESBANCO"))

        Assert.True(cuentas.Eliminar(102101, "Rosa", 1, "", "", "", 1, 1021))
        Assert.Equal(0, cuentas.DsRecorrerDescripcion(1021, 102101).Rows.Count)
        Assert.Equal(6, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Clientes Cta. Bancaria' AND CODEMPRESA = 1021")))
    End Sub

End Class
