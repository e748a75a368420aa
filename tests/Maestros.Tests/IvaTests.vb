Public Class IvaTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_con_y_sin_cuentas()
        Leer("INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(100401, '2.1.01', 'IVA a pagar', 1004)")
        Dim iva As New SentIva.IVA
        Assert.True(iva.Insertar("10", "IVA 10%", "10", "11", 0, "0", "", 1, 1004))
        Assert.True(iva.Insertar("5", "IVA 5%", "5", "21", 0, "100401", "100401", 1, 1004))
        Dim codigos As DataTable = iva.DsRecorrerCodigo(1004)
        Assert.Equal(2, codigos.Rows.Count)
        Dim diez As Long = codigos.Compute("MIN(CODIVA)", "")
        Dim cinco As Long = codigos.Compute("MAX(CODIVA)", "")

        Dim fila As DataRow = iva.DsRecorrerDescripcion(diez, 1004).Rows(0)
        Assert.Equal(10D, CDec(fila("PORCENTAJEIVA")))
        Assert.Equal(0D, CDec(fila("CUENTADEBE")))
        fila = iva.DsRecorrerDescripcionVenta(cinco, 1004).Tables(0).Rows(0)
        Assert.Equal("2.1.01", fila("NUMCUENTAHABER"))
        Assert.Equal("IVA a pagar", fila("DESCUENTADEBE"))

        Assert.True(iva.Modificar(cinco, "5", "IVA cinco", "5", "21", 0, "0", "100401", 1, 1004))
        fila = iva.DsRecorrerDescripcion(cinco, 1004).Rows(0)
        Assert.Equal("IVA cinco", fila("DESIVA"))
        Assert.Equal(0D, CDec(fila("CUENTADEBE")))
        Assert.Equal(100401D, CDec(fila("CUENTAHABER")))

        Assert.True(iva.Eliminar(diez, "10", "IVA 10%", 1, 1004))
        Assert.Equal(1, iva.DsRecorrerCodigo(1004).Rows.Count)
    End Sub

    <Fact>
    Public Sub Prioridad_uno_la_pierden_las_demas_tasas_de_la_empresa()
        Dim iva As New SentIva.IVA
        Assert.True(iva.Insertar("EX", "Exenta", "0", "0", 1, "0", "0", 1, 1017))
        Assert.True(iva.Insertar("G", "Gravada", "10", "11", 1, "0", "0", 1, 1017))
        Dim prioridades As DataTable = Leer("SELECT NUMIVA, PRIORIDAD FROM IVA WHERE CODEMPRESA = 1017 ORDER BY NUMIVA")
        Assert.Equal(0, CInt(prioridades.Rows(0)("PRIORIDAD")))
        Assert.Equal(1, CInt(prioridades.Rows(1)("PRIORIDAD")))

        Dim exenta As Long = Valor("SELECT CODIVA FROM IVA WHERE CODEMPRESA = 1017 AND NUMIVA = 'EX'")
        Assert.True(iva.Modificar(exenta, "EX", "Exenta", "0", "0", 1, "0", "0", 1, 1017))
        prioridades = Leer("SELECT NUMIVA, PRIORIDAD FROM IVA WHERE CODEMPRESA = 1017 ORDER BY NUMIVA")
        Assert.Equal(1, CInt(prioridades.Rows(0)("PRIORIDAD")))
        Assert.Equal(0, CInt(prioridades.Rows(1)("PRIORIDAD")))

        ' NUMIVA holds 20 characters, so this insert fails and the reset is rolled back with it.
        Try
            iva.Insertar("GRAVADA DIEZ POR CIENTO", "Gravada 10", "10", "11", 1, "0", "0", 1, 1017)
        Catch
            ' Without a display the error message box throws.
        End Try
        Assert.Equal(1, CInt(Valor("SELECT PRIORIDAD FROM IVA WHERE CODEMPRESA = 1017 AND NUMIVA = 'EX'")))
    End Sub

End Class
