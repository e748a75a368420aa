Public Class RangoComprobanteTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_maquinas_de_la_sucursal()
        Leer("INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(101201, 'P1', 'Caja Centro', 1012)")
        Dim pc As New SentRangoComprobante.RangoComprobante
        Assert.True(pc.Insertar("192.168.0.11", "Caja 2", "PC2", 1, 1012, 101201))
        Assert.True(pc.Insertar("192.168.0.10", "Caja 1", "PC1", 1, 1012, 101201))
        Dim codigos As DataTable = pc.DsRecorrerCodigo(1012)
        Assert.Equal(2, codigos.Rows.Count)
        Assert.Equal("192.168.0.10", codigos.Rows(0)("IP"))

        Dim fila As DataRow = pc.DsRecorrerDescripcion(101201, "192.168.0.10", 1012).Rows(0)
        Assert.Equal("PC1", fila("NOMBRE"))
        Assert.Equal("Caja Centro", fila("DESSUCURSAL"))

        Assert.True(pc.Modificar("192.168.0.10", "PC-1", "Caja uno", 1, 1012, 101201))
        Assert.Equal("Caja uno", pc.DsRecorrerDescripcion(101201, "192.168.0.10", 1012).Rows(0)("DESCRIPCION"))

        Assert.True(pc.Eliminar("192.168.0.11", 101201, "PC2", "Caja 2", 1, 1012))
        Assert.Equal(1, pc.DsRecorrerCodigo(1012).Rows.Count)
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Habilitar Maquina' AND CODIGO = 'Sucursal: Caja Centro'")))
    End Sub

End Class
