Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Public Class DsBalanceTests

    <Fact>
    Public Sub Cabecera_y_Detalle_vuelven_de_la_serializacion()
        Dim ds As New DsBalance
        Dim cabecera As DsBalance.CabeceraRow = ds.Cabecera.NewCabeceraRow
        cabecera.Campo1 = "Balance 2026"
        cabecera.Numero1 = 1500.5D
        ds.Cabecera.AddCabeceraRow(cabecera)
        Dim detalle As DsBalance.DetalleRow = ds.Detalle.NewDetalleRow
        detalle.Campo1 = "Caja"
        detalle.Numero30 = 250D
        detalle.Check1 = True
        ds.Detalle.AddDetalleRow(detalle)

        Dim flujo As New MemoryStream
        Dim formato As New BinaryFormatter
        formato.Serialize(flujo, ds)
        flujo.Position = 0
        Dim copia As DsBalance = CType(formato.Deserialize(flujo), DsBalance)

        Assert.Equal("Balance 2026", copia.Cabecera(0).Campo1)
        Assert.Equal(1500.5D, copia.Cabecera(0).Numero1)
        Assert.Equal(1, copia.Detalle.Count)
        Assert.Equal("Caja", copia.Detalle(0).Campo1)
        Assert.Equal(250D, copia.Detalle(0).Numero30)
        Assert.True(copia.Detalle(0).Check1)
        Assert.True(copia.Detalle(0).IsCampo2Null)
    End Sub
End Class
