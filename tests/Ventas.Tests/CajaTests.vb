Imports SentAutorizacion
Imports SentCierreCaja
Imports SentCierreTicket
Imports TalsaTra

' Per-PC counters (TalsaTra), authorisation requests (SentAutorizacion), cash-box closing (SentCierreCaja),
' ticket Z closing (SentCierreTicket).
Public Class CajaTests

    <Fact>
    Public Sub Contador_del_PC_se_da_de_alta_modifica_activa_y_elimina()
        Empresa(2031)
        Dim t As New TalsaTra.TalsaTra
        Assert.False(t.ExisteDetPc("PC2", 2031, 2031, 2031))
        Assert.True(t.Insertar(2031, 2031, "PC2", 2031, 1, 500, 7, "LPT1", 1, "T-9", "31/12/2027"))
        Assert.True(t.ExisteDetPc("PC2", 2031, 2031, 2031))
        Dim fila As DataRow = t.CargarDetPc(2031, "PC2", 2031).Rows(0)
        Assert.Equal("31/12/2027", fila("VALIDEZ"))
        Assert.Equal("Factura", fila("DESCOMPROBANTE"))
        Assert.True(t.ModificarUltimo(2031, 2031, "PC2", 2031, 99))
        Dim dr As SqlDataReader = t.Ultimo(2031, "PC2", 2031, 2031)
        Assert.True(dr.Read())
        Assert.Equal(99D, CDec(dr("ULTIMO")))
        dr.Close()
        Assert.True(t.ModificarDescuento(2031, 2031, "PC2", 2031, "5", "1500.5", 1))
        Assert.Equal(1500.5D, t.MaximoDescuento(2031, "PC2", 2031, 2031))
        Assert.Equal(0D, t.MaximaComision(2031, "PC2", 2031, 2031))
        Assert.False(t.ActivoDetPc("PC2", 2031, 2031, 2031))
        Assert.True(t.ModificarActivoDetpc(2031, 2031, "PC2", 0, 1, 1))
        Assert.True(t.ActivoDetPc("PC2", 2031, 2031, 2031) And t.ActivoPc("PC2", 2031, 2031) And t.ActivoDetPc_sincomprobante("PC2", 2031, 2031))
        Assert.True(t.ModificarActivoDetpc(2031, 2031, "PC2", 2031, 1, 0))
        Assert.Equal(0D, t.MaximoDescuento(2031, "PC2", 2031, 2031))
        Assert.True(t.Modificar(2031, 2031, "PC2", 2031, 1, 900, 10, "LPT2", 1, "T-10", "01/01/2028"))
        Assert.Equal(900D, CDec(t.CargarDetPc(2031, "PC2", 2031).Rows(0)("RANGO2")))
        Assert.True(t.Eliminar(1, 2031, 2031, "PC2", 2031, "1", "900", "10"))
        Assert.False(t.ExisteDetPc("PC2", 2031, 2031, 2031))
        Assert.Equal(3, Leer("SELECT * FROM AUDITORIATABLA WHERE MODULO = 'Rango Comprobante' AND CODEMPRESA = 2031").Rows.Count)
    End Sub

    <Fact>
    Public Sub Solicitud_guarda_lo_pedido_y_Autorizar_y_Limpiar_lo_resuelven()
        Empresa(2032)
        Leer("INSERT INTO PC(IP, NOMBRE, CODEMPRESA, CODSUCURSAL) VALUES('2032', 'Caja 1', 2032, 2032)")
        Dim a As New Autorizacion
        ' The first request of the PC already records both flags it asks for.
        Assert.True(a.Solicitud(2032, 2032, 2032, 2032, 1, "5000", True, True, False))
        Dim fila As DataRow = a.DsRecorrerDescripcion("2032", 2032).Tables(0).Rows(0)
        Assert.Equal(1, CInt(fila("SOLICITAVENCIMIENTO")))
        Assert.Equal(1, CInt(fila("SOLICITALIMITE")))
        Assert.Equal(0, CInt(fila("SOLICITADESCUENTO")))
        Assert.Equal("Caja 1", fila("NOMBREPC"))
        Assert.True(a.Autorizar(2032, 2032, 2032, 1, True, True, True, "10", "500"))
        Dim aut As DataRow = Leer("SELECT AUTORIZAVENCIMIENTO, AUTORIZALIMITE, AUTORIZADESCUENTO FROM AUTORIZACION WHERE IP = '2032'").Rows(0)
        Assert.Equal(3, CInt(aut(0)) + CInt(aut(1)) + CInt(aut(2)))
        Assert.Equal(500D, a.MaximoDescuento(2032, "2032", 2032, 2032))
        Assert.True(a.Limpiar(2032, 2032, 2032, 1))
        Assert.Equal(0D, a.MaximoDescuento(2032, "2032", 2032, 2032))
        ' A later request with two flags records both.
        Assert.True(a.Solicitud(2032, 2032, 2032, 2032, 1, "700", False, True, True))
        aut = Leer("SELECT SOLICITALIMITE, SOLICITADESCUENTO, TOTALFACTURA FROM AUTORIZACION WHERE IP = '2032'").Rows(0)
        Assert.Equal(2, CInt(aut(0)) + CInt(aut(1)))
        Assert.Equal(700D, CDec(aut(2)))
        Assert.Equal(1, Leer("SELECT * FROM AUTORIZACION WHERE IP = '2032'").Rows.Count)

        Leer("INSERT INTO ORDENCOMPRA(CODORDENCOMPRA, CODEMPRESA, ESTADO) SELECT ISNULL(MAX(CODORDENCOMPRA), 0) + 1, 2032, 0 FROM ORDENCOMPRA")
        Dim orden As Long = CLng(Valor("SELECT CODORDENCOMPRA FROM ORDENCOMPRA WHERE CODEMPRESA = 2032"))
        Assert.True(a.autorizaOrden(orden, 2, 1, "15/12/2026"))
        Assert.Equal(2, CInt(Valor("SELECT ESTADO FROM ORDENCOMPRA WHERE CODORDENCOMPRA = " & orden)))
    End Sub

    <Fact>
    Public Sub Cierre_de_caja_arrastra_el_saldo_del_cierre_anterior_de_la_misma_caja()
        Empresa(2033)
        Dim c As New CierreCaja
        Dim saldos As DataTable = Tabla("CodMoneda Cotizacion1 Cotizacion2 Importe", New Object() {2033L, "1", "1", "1.500.000"}, New Object() {20330L, "7.000", "1", "200"})
        Assert.True(c.RealizarCierre(2033, 1, 1, 2033, "15/12/2026", saldos))
        ' Another box of another company closes in between.
        Assert.True(c.RealizarCierre(2034, 1, 1, 2034, "15/12/2026", Tabla("CodMoneda Cotizacion1 Cotizacion2 Importe", New Object() {2034L, "1", "1", "9"})))
        ' The carried-forward balance keeps its amounts on a machine in another culture.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.True(c.RealizarCierre(2033, 1, 1, 2033, "16/12/2026", Tabla("CodMoneda Cotizacion1 Cotizacion2 Importe", New Object() {2033L, "1", "1", "2.000.000"})))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Dim cierre As DataRow = Leer("SELECT NUMCIERRE, CONVERT(VARCHAR(10), FECAPERTURA, 103) AS APERTURA FROM CAJACIERRE WHERE NUMCAJA = 2033 ORDER BY NUMCIERRE DESC").Rows(0)
        Assert.Equal("15/12/2026", cierre("APERTURA"))
        Dim s As DataTable = Leer("SELECT CODMONEDA, SALDOINICIAL, SALDOCIERRE, COTIZACION1 FROM CAJASALDO WHERE NUMCIERRE = " & cierre("NUMCIERRE") & " ORDER BY CODMONEDA")
        Assert.Equal(2, s.Rows.Count)
        Assert.Equal(1500000D, CDec(s.Rows(0)("SALDOINICIAL")))
        Assert.Equal(2000000D, CDec(s.Rows(0)("SALDOCIERRE")))
        Assert.Equal(200D, CDec(s.Rows(1)("SALDOINICIAL")))
        Assert.Equal(0D, CDec(s.Rows(1)("SALDOCIERRE")))
        Assert.Equal(7000D, CDec(s.Rows(1)("COTIZACION1")))

        Assert.True(c.VerificarCierre(2033, 2033, "16/12/2026", "="))
        Assert.False(c.VerificarCierre(2033, 2033, "16/12/2026", ">"))
        Assert.False(c.VerificarCierre(2033, 2033, "16/12/2026", "; DELETE"))
        Leer("INSERT INTO COTIZACION(CODMONEDA, FACTORCOBRO, FACTORVENTA, FECHAMOVIMIENTO) VALUES(2033, 1, 1, '20261214') " &
             "INSERT INTO COTIZACION(CODMONEDA, FACTORCOBRO, FACTORVENTA, FECHAMOVIMIENTO) VALUES(2033, 2, 3, '20261215')")
        Dim dr As SqlDataReader = c.RecorrerCotizacion(2033)
        Assert.True(dr.Read())
        Assert.Equal(3D, CDec(dr("FACTORVENTA")))
        Assert.Equal("15/12/2026", dr("FECHA"))
        dr.Close()
        DevuelvenSuConexion(Of CierreCaja)(Sub(x) x.RecorrerCotizacion(2033).Close())
    End Sub

    <Fact>
    Public Sub Cierre_de_ticket_totaliza_las_ventas_cobradas_y_las_marca()
        Empresa(2035)
        Leer("INSERT INTO DETPC(CODEMPRESA, CODSUCURSAL, IP, CODCOMPROBANTE, ULTIMO) VALUES(2035, 2035, '7', 2035, 0)")
        Dim c As New Cierre
        Assert.Equal(-1L, c.Cerrar(2035, 1, "", 2035, 7, 2035, "15/12/2026", "43", "1"))
        Dim v1 As Long = VentasTests.Vender(2035, Lineas(2035, "1"), "1", True)
        Dim v2 As Long = VentasTests.Vender(2035, Lineas(2035, "2"), "1", True)
        Dim cod As Long = c.Cerrar(2035, 1, "", 2035, 7, 2035, "15/12/2026", "43", "1")
        Assert.True(cod > 0)
        Dim z As DataRow = Leer("SELECT PRIMERNUMERO, ULTIMONUMERO, CANTIDAD, TOTALGRAVADA, TOTALGENERAL, NROTICKET FROM CIERRETICKET WHERE CODIGO = " & cod).Rows(0)
        Assert.Equal("0010020000042", z("PRIMERNUMERO"))
        Assert.Equal("0010020000043", z("ULTIMONUMERO"))
        Assert.Equal(2D, CDec(z("CANTIDAD")))
        Assert.Equal(6000D, CDec(z("TOTALGRAVADA")))
        Assert.Equal(6600D, CDec(z("TOTALGENERAL")))
        Assert.Equal(43D, CDec(Valor("SELECT ULTIMO FROM DETPC WHERE IP = '7' AND CODEMPRESA = 2035")))
        Assert.Equal(2, Leer("SELECT * FROM VENTASCIERRE WHERE CODCIERRE = " & cod).Rows.Count)
    End Sub

End Class
