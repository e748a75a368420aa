Public Class VehiculosTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_vehiculos_con_chofer()
        Leer("INSERT INTO CHOFERES(CODCHOFER, NUMCHOFER, DESCHOFER) VALUES(102401, 'CH1', 'Ramón') " &
             "INSERT INTO CHOFERES(CODCHOFER, NUMCHOFER, DESCHOFER) VALUES(102402, 'CH2', 'Elsa')")
        Dim vehiculo As New SentVehiculos.Vehiculos
        Assert.True(vehiculo.Insertar("V2", "Furgón", "Propio", 102401, "ABC 123", 1, 1024))
        Assert.True(vehiculo.Insertar("V1", "Camión", "Alquilado", 102402, "XYZ 987", 1, 1024))
        Dim codigos As DataTable = vehiculo.DsRecorrerCodigo(1024).Tables(0)
        Assert.Equal(2, codigos.Rows.Count)
        Dim camion As Long = codigos.Rows(0)("codVehiculo")
        Dim furgon As Long = codigos.Rows(1)("codVehiculo")
        Assert.Equal(furgon + 1, camion)

        Dim fila As DataRow = vehiculo.DsRecorrerDescripcion(camion, 1024).Tables(0).Rows(0)
        Assert.Equal("Camión", fila("DesVehiculo"))
        Assert.Equal("Elsa", fila("DesChofer"))

        Assert.True(vehiculo.Modificar(camion, "Camión 4x4", "Propio", 102401, "XYZ 988", 1, 1024))
        fila = vehiculo.DsRecorrerDescripcion(camion, 1024).Tables(0).Rows(0)
        Assert.Equal("Camión 4x4", fila("DesVehiculo"))
        Assert.Equal("XYZ 988", fila("Chapa"))
        Assert.Equal("Ramón", fila("DesChofer"))

        Assert.True(vehiculo.Eliminar(furgon))
        Assert.Equal(1, vehiculo.DsRecorrerCodigo(1024).Tables(0).Rows.Count)
    End Sub

End Class
