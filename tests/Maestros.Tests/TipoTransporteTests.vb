Public Class TipoTransporteTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_tipos_de_transporte()
        Dim transporte As New SentTipoTransporte.TipoTransporte
        Assert.True(transporte.Insertar(1, "1008", "T1", "Camión"))
        Assert.True(transporte.Insertar(1, "1008", "T2", "Furgón"))
        Dim codigos As DataTable = transporte.DsRecorrerCodigo(1008).Tables(0)
        Assert.Equal(2, codigos.Rows.Count)
        Dim camion As Long = codigos.Compute("MIN(CODTRANSPORTE)", "")

        Dim fila As DataRow = transporte.DsRecorrerDescripcion(camion, 1008).Tables(0).Rows(0)
        Assert.Equal("T1", fila("NUMTRANSPORTE"))
        Assert.Equal("Camión", fila("DESTRANSPORTE"))

        Assert.True(transporte.Modificar(camion, 1, "T1", "Camión con acoplado"))
        Assert.Equal("Camión con acoplado", transporte.DsRecorrerDescripcion(camion, 1008).Tables(0).Rows(0)("DESTRANSPORTE"))

        Assert.True(transporte.Eliminar(camion.ToString))
        Assert.Equal(1, transporte.DsRecorrerCodigo(1008).Tables(0).Rows.Count)
    End Sub

End Class
