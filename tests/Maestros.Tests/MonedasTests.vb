Public Class MonedasTests

    <Fact>
    Public Sub Una_sola_moneda_de_la_empresa_queda_con_prioridad()
        Dim monedas As New sentMonedas.Monedas
        Assert.True(monedas.Insertar("GS", "Guaraníes", "Gs.", 1, False, 1, 911))
        Assert.True(monedas.Insertar("US", "Dólares", "U$", 1, True, 1, 911))

        Dim lista As DataTable = monedas.ComBoMonedas(911).Tables(0)
        Assert.Equal(2, lista.Rows.Count)
        Assert.Equal("GS", lista.Rows(0)("NUMMONEDA"))
        Assert.Equal(0, CInt(lista.Rows(0)("PRIORIDAD")))
        Assert.Equal(1, CInt(lista.Rows(1)("PRIORIDAD")))

        Dim dolar As Long = lista.Rows(1)("CODMONEDA")
        Assert.True(monedas.Modificar(dolar, "US", "Dólar americano", "USD", 0, False, 1, 911))
        Dim fila As DataRow = monedas.DsRecorrerDescripcion(dolar).Rows(0)
        Assert.Equal("Dólar americano", fila("DESMONEDA"))
        Assert.Equal("USD", fila("SIMBOLO"))
        Assert.Equal(0, CInt(fila("DECIMALES")))

        Assert.True(monedas.Eliminar(dolar, "US", "Dólar americano", 1, 911))
        Assert.Equal(1, monedas.DsRecorrerCodigo(911).Rows.Count)
    End Sub

    <Fact>
    Public Sub Un_alta_con_prioridad_que_falla_deja_la_prioridad_anterior()
        Dim monedas As New sentMonedas.Monedas
        Assert.True(monedas.Insertar("GS", "Guaraníes", "Gs.", 1, False, 1, 912))
        ' NUMMONEDA holds 20 characters, so this code makes the insert fail.
        Assert.False(monedas.Insertar("DOLARES ESTADOUNIDENSES", "Dólares", "U$", 1, True, 1, 912))
        Assert.Equal(1, CInt(Valor("SELECT PRIORIDAD FROM MONEDA WHERE CODEMPRESA = 912")))
    End Sub

    <Fact>
    Public Sub Una_modificacion_con_prioridad_que_falla_deja_la_prioridad_anterior()
        Dim monedas As New sentMonedas.Monedas
        Assert.True(monedas.Insertar("GS", "Guaraníes", "Gs.", 1, False, 1, 913))
        Assert.True(monedas.Insertar("US", "Dólares", "U$", 0, True, 1, 913))
        Dim dolar As Long = Valor("SELECT CODMONEDA FROM MONEDA WHERE CODEMPRESA = 913 AND NUMMONEDA = 'US'")
        ' DESMONEDA holds 100 characters, so this description makes the update fail.
        Try
            monedas.Modificar(dolar, "US", "Dólar de los Estados Unidos de América, moneda de curso legal usada en las importaciones y exportaciones", "U$", 1, True, 1, 913)
        Catch
            ' Without a display the error message box throws.
        End Try
        Assert.Equal(1, CInt(Valor("SELECT PRIORIDAD FROM MONEDA WHERE CODEMPRESA = 913 AND NUMMONEDA = 'GS'")))
    End Sub

End Class
