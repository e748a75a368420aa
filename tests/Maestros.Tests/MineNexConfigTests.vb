Public Class MineNexConfigTests

    <Fact>
    Public Sub Insertar_Modificar_interes_y_Eliminar_la_configuracion_de_ventas()
        Leer("INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(102901, 'V1', 'Ventas Centro', 1029)")
        Dim config As New MineNexConfig.MineNexConfig
        Assert.True(config.Insertar("30", "5", "1", "0", "1", "0", 1, 1029, "0", "0", "0", "0", "0", "Inicial", 102901))
        Dim codigo As Long = config.DsRecorrerCodigo(1029).Rows(0)("CODCONFIG")
        Dim fila As DataRow = config.DsRecorrerDescripcion(codigo, 1029).Rows(0)
        Assert.Equal("30", fila("VENCIMIENTOFACTURA"))
        Assert.Equal(1, CInt(fila("CONTROLLIMITE")))
        Assert.Equal(0D, CDec(fila("CODCLIENTE")))

        Assert.True(config.ActualizarPorcInteres(codigo, "2,5", 1029, 102901, 1, config.DsRecorrerDescripcion(codigo, 1029)))
        Assert.Equal(2.5D, CDec(config.DsRecorrerDescripcion(codigo, 1029).Rows(0)("PORCINTERESCRED")))

        Assert.True(config.Modificar(codigo, "60", "7", "0", "1", "0", "0", 1, 1029, "0", "0", "0", "0", "0", "Cambio", 102901))
        Dim dr As SqlDataReader = New SentConfiguracion.Configuracion().BuscarConfiguracionStock(1029)
        Assert.True(dr.Read())
        Assert.Equal(60, CInt(dr("VENCIMIENTOFACTURA")))
        Assert.Equal(1, CInt(dr("MODIFICAPRECIO")))
        Assert.Equal(0D, CDec(dr("CLIENTES")))
        dr.Close()

        Assert.True(config.Eliminar(codigo.ToString, "60", "7", "0", "1", "0", "0", 1, 1029, "0", "0", "0", "0", "0", "Cambio", 102901))
        Assert.Equal(0, config.DsRecorrerCodigo(1029).Rows.Count)
        Dim auditoria As DataRow = Leer("SELECT COUNT(*) AS FILAS, SUM(INSERTA) AS I, SUM(MODIFICA) AS M, SUM(ELIMINA) AS E FROM AUDITORIAMOVIMIENTO WHERE CODEMPRESA = 1029 AND SUCURSAL = 'Ventas Centro'").Rows(0)
        Assert.Equal("4 1 2 1", String.Join(" ", auditoria.ItemArray))
    End Sub

End Class
