Public Class TalleTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_quedan_en_la_base_con_su_auditoria()
        Dim talle As New SentTalle.Talle
        Assert.True(talle.Insertar("S", "Chico", "Talle", 1, 1001))
        Assert.True(talle.Insertar("M", "Mediano", "Talle", 1, 1001))
        Assert.Equal(2, talle.DsRecorrerCodigo(1001).Rows.Count)

        Assert.True(talle.Modificar("M", "Mediano largo", "Talle", 1, 1001))
        Assert.Equal("Mediano largo", talle.DsRecorrerDescripcion("M", 1001).Rows(0)("DESTALLE"))

        Assert.True(talle.Eliminar("S", "Chico", "Talle", 1, 1001))
        Dim codigos As DataTable = talle.DsRecorrerCodigo(1001)
        Assert.Equal(1, codigos.Rows.Count)
        Assert.Equal("M", codigos.Rows(0)("NUMTALLE"))
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Talle' AND CODEMPRESA = 1001")))
    End Sub

    <Fact>
    Public Sub Eliminar_borra_el_talle_solo_en_su_empresa()
        Dim talle As New SentTalle.Talle
        Assert.True(talle.Insertar("XL", "Extra grande", "Talle", 1, 1002))
        Assert.True(talle.Insertar("XL", "Extra grande", "Talle", 1, 1016))
        Assert.True(talle.Eliminar("XL", "Extra grande", "Talle", 1, 1002))
        Assert.Equal(0, talle.DsRecorrerCodigo(1002).Rows.Count)
        Assert.Equal("Extra grande", talle.DsRecorrerDescripcion("XL", 1016).Rows(0)("DESTALLE"))
    End Sub

End Class
