Public Class TecnicosTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_tecnicos()
        Dim tecnico As New SentTecnicos.sentTecnicos
        Assert.True(tecnico.Insertar("T1", "Raúl", "Tecnicos", 1, 1014))
        Assert.True(tecnico.Insertar("T2", "Sonia", "Tecnicos", 1, 1014))
        Dim codigos As DataTable = tecnico.DsRecorrerCodigo(1014)
        Assert.Equal(2, codigos.Rows.Count)
        Dim raul As Long = codigos.Compute("MIN(CODTECNICO)", "")
        Dim sonia As Long = codigos.Compute("MAX(CODTECNICO)", "")

        Assert.True(tecnico.Modificar(raul, "T1", "Raúl Gómez", "Tecnicos", 1, 1014))
        Dim fila As DataRow = tecnico.DsRecorrerDescripcion(raul).Rows(0)
        Assert.Equal("T1", fila("NUMTECNICO"))
        Assert.Equal("Raúl Gómez", fila("DESTECNICO"))

        Assert.True(tecnico.Eliminar(sonia, "T2", "Sonia", "Tecnicos", 1, 1014))
        Assert.Equal(1, tecnico.DsRecorrerCodigo(1014).Rows.Count)
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Tecnicos' AND CODEMPRESA = 1014")))
    End Sub

End Class
