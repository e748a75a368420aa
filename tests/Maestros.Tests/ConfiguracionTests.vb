Public Class ConfiguracionTests

    Private Function Grabar(ByVal conf As SentConfiguracion.Configuracion, ByVal codigo As Long, ByVal decimales As String, ByVal producto1 As String) As Object
        Dim datos() As String = {decimales, "2", "1", "0", producto1, "", "", "", "", "1", "0", "0", "1", "0",
                                 "Red", "", "", "", "", "", "", "", "", "", "10", "8", "8", "8", "8", "8", "dd/MM/yyyy",
                                 "1", "2", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0"}
        If codigo = 0 Then Return CallByName(conf, "Insertar", CallType.Method, New Object() {0L, 1, 1026L}.Concat(datos).ToArray())
        Return CallByName(conf, "Modificar", CallType.Method, New Object() {codigo, 1, 1026L}.Concat(datos).ToArray())
    End Function

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_y_buscar_la_configuracion()
        Dim conf As New SentConfiguracion.Configuracion
        Dim codigo As Long = Grabar(conf, 0, "0", "Tamaño")
        Assert.True(codigo > 1)
        Assert.Equal(codigo, CLng(conf.DsRecorrerCodigo(1026).Tables(0).Rows(0)("CODCONFIGURACION")))

        Dim fila As DataRow = conf.DsRecorrerDescripcion(codigo, 1026).Tables(0).Rows(0)
        Assert.Equal("0", fila("CANDECIMALESIMPORTE"))
        Assert.Equal("GS", fila("MONEDA1"))
        Assert.Equal("Tamaño", fila("PRODUCTO1"))
        Assert.Equal("", fila("PRODUCTO2"))
        Assert.Equal("Red", fila("COLOR1"))

        Assert.True(CBool(Grabar(conf, codigo, "3", "Medida")))
        Dim dr As SqlDataReader = conf.BuscarConfiguracion(1026)
        Assert.True(dr.Read())
        Assert.Equal("3", dr("CANDECIMALESIMPORTE"))
        Assert.Equal("Medida", dr("PRODUCTO1"))
        Assert.Equal("dd/MM/yyyy", dr("FORMATOFECHA"))
        dr.Close()

        Assert.True(conf.Eliminar(codigo.ToString))
        Assert.Equal(0, conf.DsRecorrerCodigo(1026).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Modificar_deja_nulo_un_campo_vacio_y_guarda_el_porcentaje_como_lo_da_la_base()
        Leer("INSERT INTO CONFIGURACION(CODCONFIGURACION, CODEMPRESA) VALUES(103601, 1036)")
        ' PORCENDESC as the screen passes it back, read from DsRecorrerDescripcion; TAMANO6 left empty.
        Dim datos() As String = {"2", "2", "1", "0", "", "", "", "", "", "1", "0", "2.50000", "1", "0",
                                 "", "", "", "", "", "", "", "", "", "", "10", "8", "8", "8", "8", "", "dd/MM/yyyy",
                                 "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0", "0"}
        Assert.True(CBool(CallByName(New SentConfiguracion.Configuracion, "Modificar", CallType.Method, New Object() {103601L, 1, 1036L}.Concat(datos).ToArray())))
        Assert.Equal(2.5D, CDec(Valor("SELECT PORCENDESC FROM CONFIGURACION WHERE CODCONFIGURACION = 103601")))
        Assert.True(IsDBNull(Valor("SELECT TAMANO6 FROM CONFIGURACION WHERE CODCONFIGURACION = 103601")))
    End Sub

    <Fact>
    Public Sub La_licencia_se_rechaza_siempre()
        Dim conf As New SentConfiguracion.Configuracion
        Assert.False(conf.InsertarLicencia("CLAVE", "00:11:22:33:44:55", "SERIE", 1, "20260101", "20991231"))
        Assert.False(conf.VerificarLicencia("CLAVE", "00:11:22:33:44:55", "SERIE"))
    End Sub

    <Fact>
    Public Sub BuscarConfiguracionProduccion_da_el_par_de_productos_de_la_empresa()
        Assert.True(New SentProduccionConfig.ProduccionConfig().Insertar(102611, 102612, 1, 1018))
        Dim dr As SqlDataReader = New SentConfiguracion.Configuracion().BuscarConfiguracionProduccion(1018)
        Assert.True(dr.Read())
        Assert.Equal(102611D, CDec(dr("CODPOLLITO")))
        Assert.Equal(102612D, CDec(dr("CODPOLLO")))
        dr.Close()
    End Sub

End Class
