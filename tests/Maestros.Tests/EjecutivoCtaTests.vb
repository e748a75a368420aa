Public Class EjecutivoCtaTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_ejecutivos()
        Dim ejecutivo As New SentEjecutivoCta.EjecutivoCta
        Assert.True(ejecutivo.Insertar("E1", "Ana", 1, 1006))
        Assert.True(ejecutivo.Insertar("E2", Nothing, 1, 1006))
        Dim codigos As DataTable = ejecutivo.DsRecorrerCodigo(1006)
        Assert.Equal(2, codigos.Rows.Count)
        Dim ana As Long = codigos.Compute("MIN(CODEJECUTIVOCTA)", "")
        Dim segundo As Long = codigos.Compute("MAX(CODEJECUTIVOCTA)", "")
        Assert.Equal(ana + 1, segundo)
        Assert.Equal("", ejecutivo.DsRecorrerDescripcion(segundo).Rows(0)("DESEJECUTIVO"))

        Assert.True(ejecutivo.Modificar(ana, "E1", "Ana María", 1, 1006))
        Assert.Equal("Ana María", ejecutivo.DsRecorrerDescripcion(ana).Rows(0)("DESEJECUTIVO"))

        Assert.True(ejecutivo.Eliminar(segundo, "E2", "", 1, 1006))
        Assert.Equal(1, ejecutivo.DsRecorrerCodigo(1006).Rows.Count)
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Ejecutivo de Cuenta' AND CODEMPRESA = 1006")))
    End Sub

End Class
