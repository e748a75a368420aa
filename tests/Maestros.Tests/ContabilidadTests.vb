Public Class ContabilidadTests

    <Fact>
    Public Sub VerificarMadre_es_verdadero_solo_con_cuenta_y_filas_en_la_tabla()
        Leer("INSERT INTO CHOFERES(CODCHOFER, NUMCHOFER, DESCHOFER) VALUES(103101, 'CH3', 'Nora')")
        Dim contabilidad As New Funcion.Contabilidad
        Assert.True(contabilidad.VerificarMadre(7, "CHOFERES"))
        Assert.True(contabilidad.VerificarMadre(7, "dbo.[CHOFERES]"))
        Assert.False(contabilidad.VerificarMadre(0, "CHOFERES"))
    End Sub

End Class
