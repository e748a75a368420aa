Public Class CobradorTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_con_comision_vacia_y_sin_usuario()
        Dim cobrador As New SentCobrador.SentCobrador
        Assert.True(cobrador.Insertar("C1", "Juan", "0", "", "123", "7", 0, 2, 1, 1003))
        Assert.True(cobrador.Insertar("C2", "Pedro", "1", "5", "456", "8", 1, 3, 1, 1003))
        Dim codigos As DataTable = cobrador.DsRecorrerCodigo(1003)
        Assert.Equal(2, codigos.Rows.Count)
        Dim juan As Long = codigos.Compute("MIN(CODCOBRADOR)", "")
        Dim pedro As Long = codigos.Compute("MAX(CODCOBRADOR)", "")

        Dim fila As DataRow = cobrador.DsRecorrerDescripcion(juan).Rows(0)
        Assert.Equal("Juan", fila("DESCOBRADOR"))
        Assert.Equal(0D, CDec(fila("PORCENCOMI")))
        Assert.Equal(0D, CDec(fila("USUARIO")))

        Assert.True(cobrador.Modificar(juan, "C1", "Juan Ruiz", "1", "", "999", "9", 1, 4, 1, 1003))
        fila = cobrador.DsRecorrerDescripcion(juan).Rows(0)
        Assert.Equal("Juan Ruiz", fila("DESCOBRADOR"))
        Assert.Equal("ADMIN", fila("DESUSUARIO"))
        Assert.Equal(0D, CDec(fila("PORCENCOMI")))
        Assert.Equal(4D, CDec(fila("ZONA")))

        Assert.True(cobrador.Eliminar(pedro, "C2", "Pedro", 1, 1003))
        Assert.Equal(1, cobrador.DsRecorrerCodigo(1003).Rows.Count)
    End Sub

End Class
