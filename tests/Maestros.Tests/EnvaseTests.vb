Public Class EnvaseTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_envases()
        Dim envase As New SentEnvase.Envase
        Assert.True(envase.Insertar("E1", "Cajón", "2.5", 1, 0, 1, 1009))
        Assert.True(envase.Insertar("E2", "Bolsa", "0.25", 0, 1, 1, 1009))
        Dim codigos As DataTable = envase.DsRecorrerCodigo(1009)
        Assert.Equal(2, codigos.Rows.Count)
        Dim cajon As Long = codigos.Compute("MIN(CODENVASE)", "")
        Dim bolsa As Long = codigos.Compute("MAX(CODENVASE)", "")

        Dim fila As DataRow = envase.DsRecorrerDescripcion(cajon).Rows(0)
        Assert.Equal(2.5D, CDec(fila("PESO")))
        Assert.Equal(1, CInt(fila("CONTROLARPESO")))
        Assert.Equal(0, CInt(fila("CONTROLARSTOCK")))

        Assert.True(envase.Modificar(cajon.ToString, "E1", "Cajón grande", "3", 0, 1, 1, 1009))
        fila = envase.DsRecorrerDescripcion(cajon).Rows(0)
        Assert.Equal("Cajón grande", fila("DESENVASE"))
        Assert.Equal(3D, CDec(fila("PESO")))
        Assert.Equal(1, CInt(fila("CONTROLARSTOCK")))

        Assert.True(envase.Eliminar(bolsa, "E2", "Bolsa", 1, 1009))
        Assert.Equal(1, envase.DsRecorrerCodigo(1009).Rows.Count)
    End Sub

End Class
