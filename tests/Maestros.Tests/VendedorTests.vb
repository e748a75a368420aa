Public Class VendedorTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_con_supervisor_y_oferta_vacia()
        Leer("INSERT INTO SUPERVISORVENTA(CODSUPERVISOR, NUMSUPERVISOR, DESCRIPCION) VALUES(101101, 'SV1', 'Carlos')")
        Dim vendedor As New SentVendedor.SentVendedor
        Assert.True(vendedor.Insertar("V1", "1234567", "Ana", "Palma 1", "021", "0981", "0", "0", "5", 1, 1, 1, 1011, ""))
        Assert.True(vendedor.Insertar("V2", "7654321", "Luis", "Chile 2", "022", "0982", "1", "101101", "3", 0, 1, 1, 1011, "2"))
        Dim codigos As DataTable = vendedor.DsRecorrerCodigo(1011)
        Assert.Equal(2, codigos.Rows.Count)
        Dim ana As Long = codigos.Compute("MIN(CODVENDEDOR)", "")
        Dim luis As Long = codigos.Compute("MAX(CODVENDEDOR)", "")

        Dim fila As DataRow = vendedor.DsRecorrerDescripcion(ana).Rows(0)
        Assert.Equal(0D, CDec(fila("PORCENCOMIOFERTA")))
        Assert.Equal(0D, CDec(fila("CODSUPERVISOR")))
        fila = vendedor.DsRecorrerDescripcion(luis).Rows(0)
        Assert.Equal("Carlos", fila("DESSUPERVISOR"))
        Assert.Equal("ADMIN", fila("DESUSUARIO"))
        Assert.Equal(2D, CDec(fila("PORCENCOMIOFERTA")))

        Assert.True(vendedor.Modificar(ana.ToString, "V1", "1234567", "Ana Paz", "Palma 9", "021", "0981", "1", "101101", "6", 0, 1, 1, 1011, ""))
        fila = vendedor.DsRecorrerDescripcion(ana).Rows(0)
        Assert.Equal("Ana Paz", fila("DESVENDEDOR"))
        Assert.Equal("SV1", fila("NUMSUPERVISOR"))
        Assert.Equal(6D, CDec(fila("PORCENCOMI")))

        Assert.True(vendedor.Eliminar(luis, "V2", "Luis", 1, 1011))
        Assert.Equal(1, vendedor.DsRecorrerCodigo(1011).Rows.Count)
    End Sub

End Class
