Public Class ProduccionAvicolaTests

    <Fact>
    Public Sub Faena_descuenta_los_pollos_de_origen_suma_los_cortes_y_se_deshace()
        Const e As Long = 4530, s As Long = 45301, c As Long = 45301
        Empresa(e) : Producto(453001, e) : Producto(453002, e) : Producto(453003, e)
        Stock(453001, s, 100)
        Comprobante(c, e, s)
        Ejecutar($"INSERT INTO TRANFERENCIA(CODTRANSFERENCIA, NUMTRANSFERENCIA, CODCOMPROBANTE, CODSUCURSAL, SUCURSALDESTINO, CODEMPRESA) VALUES(45301, '3', {c}, 45302, {s}, {e})")
        Dim m As New SentProduccionMatadero.ProduccionMatadero
        Assert.True(m.Insertar(e, e, s, e, 1, Hoy, "1", "1",
                               Tabla("CODCOMPRA,CODTRANSFERENCIA,CODPRODUCTO,CANTIDAD,PESO,COSTO", {"0", "45301", 453001, "40", "100,5", "12"}, {"0", "0", 453001, "0", "0", "50"}),
                               Tabla("CODPRODUCTO,CANTIDAD,COSTO,PRECIO", {453002, "38", "15", "20"}, {453003, "0", "1", "1"})))
        Assert.Equal(60D, Existencia(453001, s))
        Assert.Equal(38D, Existencia(453002, s))
        Assert.Equal(15D, CDec(Valor("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 453002")))

        Dim codigo As Long = CLng(m.DsRecorrerCodigo(e).Rows(0)(0))
        Assert.Equal(Now.ToString("dd/MM/yyyy"), m.DsRecorrerDescripcion(codigo).Rows(0)("FECHA"))
        Dim origen As DataTable = m.DsRecorrerOrigenCosto(codigo)
        Assert.Equal({"Transferencia", "Costo indirecto"}, origen.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TIPO"))))
        Dim detalle As DataTable = m.DsRecorrerDetalle(codigo)
        Assert.Equal(1, detalle.Rows.Count)
        Assert.Equal(570D, CDec(detalle.Rows(0)("TOTAL")))

        ' Deleting takes the cuts out and gives the live chickens back to the transfer's branch.
        Assert.True(m.Eliminar(codigo, "1", Hoy, e, e, s, detalle, origen))
        Assert.Equal(100D, Existencia(453001, s))
        Assert.Equal(0D, Existencia(453002, s))
        Assert.Equal(0, m.DsRecorrerCodigo(e).Rows.Count)
    End Sub

    ' A chicken lot of 1000 chicks (product codigo*10+1) bought at 4 with an expense, 50 dead, 100
    ' turned into chickens (codigo*10+2) and sent to the slaughterhouse at branch s+1, and feed
    ' (codigo*10+3) received; 850 chicks are left.
    Private Sub Lote(ByVal codigo As Long, ByVal e As Long, ByVal s As Long)
        Dim pollito As Long = codigo * 10 + 1, pollo As Long = codigo * 10 + 2, insumo As Long = codigo * 10 + 3
        Empresa(e) : Producto(pollito, e) : Producto(pollo, e) : Producto(insumo, e)
        Comprobante(codigo, e, s)
        Ejecutar($"INSERT INTO PRODUCCIONPOLLO(CODPRODUCCION, NUMPRODUCCION, CODSUCURSAL, CODPRODUCTO, CODMONEDA, CANTIDADCOMPRADA, CANTIDADACTUAL, CANTIDADMUERTA, CANTIDADTRANSFERIDA, COSTOACTUAL, COSTOINICIAL, COTIZACION1, FECHAINICIO, CODEMPRESA) " &
                 $"VALUES({codigo}, 1, {s}, {pollito}, {e}, 1000, 850, 50, 100, 5, 4, 1, '{Now:yyyyMMdd}', {e})",
                 $"INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, COSTOPPALCIERRE) VALUES({pollito}, {s}, 850, 5)",
                 $"INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, COSTOPPALCIERRE) VALUES({pollo}, {s}, 0, 5)",
                 $"INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, COSTOPPALCIERRE) VALUES({pollo}, {s + 1}, 100, 5)",
                 $"INSERT INTO COMPRAS(CODCOMPRA, NUMCOMPRA, CODCOMPROBANTE, CODSUCURSAL, CODEMPRESA) VALUES({codigo}, '10', {codigo}, {s}, {e})",
                 $"INSERT INTO COMPRAS(CODCOMPRA, NUMCOMPRA, CODCOMPROBANTE, CODSUCURSAL, CODEMPRESA) VALUES({codigo + 1}, '11', {codigo}, {s}, {e})",
                 $"INSERT INTO AJUSTE(CODAJUSTE, NUMAJUSTE, CODCOMPROBANTE, CODSUCURSAL, TIPOAJUSTE, CODEMPRESA) VALUES({codigo}, '1', {codigo}, {s}, 0, {e})",
                 $"INSERT INTO AJUSTEDETALLE(CODAJUSTE, CODPRODUCTO, CANTIDADAJUSTE) VALUES({codigo}, {pollito}, 50)",
                 $"INSERT INTO TRANFERENCIA(CODTRANSFERENCIA, NUMTRANSFERENCIA, CODCOMPROBANTE, CODSUCURSAL, SUCURSALDESTINO, CODEMPRESA) VALUES({codigo}, '1', {codigo}, {s}, {s + 1}, {e})",
                 $"INSERT INTO TRANFERENCIA(CODTRANSFERENCIA, NUMTRANSFERENCIA, CODCOMPROBANTE, CODSUCURSAL, SUCURSALDESTINO, CODEMPRESA) VALUES({codigo + 1}, '2', {codigo}, {s + 1}, {s}, {e})")
        For Each linea As String In {$"CODCOMPRA, {codigo}, {pollito}, 1000, 4", $"CODCOMPRA, {codigo + 1}, {insumo}, 10, 100", $"CODAJUSTE, {codigo}, {pollito}, 50, 4",
                                     $"CODTRANSFERENCIA, {codigo}, {pollo}, 100, 5", $"CODTRANSFERENCIA, {codigo + 1}, {insumo}, 20, 50"}
            Dim v() As String = linea.Split(","c)
            Ejecutar($"INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, {v(0)}, CODPRODUCTO, CANTIDAD, COSTO, CANTIDADFECHA, CODMONEDA, COTIZACION1, FECHA, LINEANUMERO, CODEMPRESA) " &
                     $"VALUES({codigo}, {v(1)}, {v(2)}, {v(3)}, {v(4)}, 1000, {e}, 1, '{Now:yyyyMMdd}', 1, {e})")
        Next
    End Sub

    <Fact>
    Public Sub Procesar_pasa_pollitos_a_pollos_y_reestablecer_lo_vuelve_atras()
        Const e As Long = 4540, s As Long = 45401, pollito As Long = 454011, pollo As Long = 454012
        Lote(45401, e, s)
        Dim p As New SentProduccionPollo.ProduccionPollo
        Assert.Equal(850D, CDec(p.DsRecorrerProduccionActual(e, "").Rows(0)("CANTIDAD")))
        Assert.Equal(5, p.DsProduccionActualDetalle(45401, pollito, pollo).Rows.Count)

        Assert.True(p.Procesar(45401, "1", pollo, pollito, "800", "6", "", s, "Central", e, e))
        Assert.Equal(50D, Existencia(pollito, s))
        Assert.Equal(800D, Existencia(pollo, s))
        Assert.True(p.Procesar(45401, "1", pollo, pollito, "50", "6", Hoy, s, "Central", e, e))
        Assert.Equal(0, p.DsRecorrerProduccionActual(e, "").Rows.Count)
        Assert.Equal(1, p.DsRecorrerProduccionFinalizada(e, pollo, "").Rows.Count)
        Assert.Equal(850D, Existencia(pollo, s))

        Assert.True(p.ReestablecerProduccion(45401, "1", s, "Central", e, e, pollito, pollo, "50"))
        Assert.Equal(50D, Existencia(pollito, s))
        Assert.Equal(800D, Existencia(pollo, s))
        Assert.Equal(50D, CDec(p.DsRecorrerProduccionActual(e, "").Rows(0)("CANTIDAD")))
        Assert.Equal(1000D, CDec(p.DsProduccionActual(45401).Rows(0)("CANTIDADCOMPRADA")))
    End Sub

    <Fact>
    Public Sub Lineas_del_lote_se_deshacen_una_a_una()
        Const e As Long = 4541, s As Long = 45411, pollito As Long = 454111, pollo As Long = 454112
        Lote(45411, e, s)
        Dim p As New SentProduccionPollo.ProduccionPollo
        ' The expense and the feed take back their cost per chick: 10 * 100 / 1000 and 20 * 50 / 1000.
        Assert.True(p.EliminarGasto(45411, 45412, "1", s, "Central", e, e, pollito, pollo))
        Assert.True(p.EliminarEnvioBalanceado(45411, 45412, "1", s, "Central", e, e, pollito, pollo))
        Assert.Equal(3D, CDec(Valor("SELECT COSTOACTUAL FROM PRODUCCIONPOLLO WHERE CODPRODUCCION = 45411")))
        Assert.Equal(3D, CDec(Valor($"SELECT COSTOPPALCIERRE FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = {pollito} AND CODSUCURSAL = {s}")))

        Assert.True(p.EliminarMortandad(45411, 45411, "50", "1", s, "Central", e, e, pollito, pollo))
        Assert.Equal(900D, Existencia(pollito, s))
        Assert.Equal(0, Leer("SELECT * FROM AJUSTE WHERE CODAJUSTE = 45411").Rows.Count)
        Assert.True(p.EliminarEnvioMatadero(45411, 45411, "100", "1", s, "Central", e, e, pollito, pollo))
        Assert.Equal(100D, Existencia(pollo, s))
        Assert.Equal(0D, Existencia(pollo, s + 1))
        Dim fila As DataRow = p.DsProduccionActual(45411).Rows(0)
        Assert.Equal({0D, 0D}, {CDec(fila("CANTIDADMUERTA")), CDec(fila("CANTIDADTRANSFERIDA"))})
        Assert.Equal(1, p.DsProduccionActualDetalle(45411, pollito, pollo).Rows.Count)
    End Sub

    <Fact>
    Public Sub Eliminar_el_lote_devuelve_mortandad_y_envios()
        Const e As Long = 4542, s As Long = 45421, pollito As Long = 454211, pollo As Long = 454212
        Lote(45421, e, s)
        Dim p As New SentProduccionPollo.ProduccionPollo
        Assert.True(p.Eliminar(45421, "1", s, "Central", e, e, pollito, pollo))
        ' The dead chicks and the chickens sent to the slaughterhouse come back as chicks.
        Assert.Equal(1000D, Existencia(pollito, s))
        Assert.Equal(0D, Existencia(pollo, s + 1))
        Assert.Equal(0, Leer("SELECT * FROM PRODUCCIONPOLLO WHERE CODPRODUCCION = 45421").Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM TRANFERENCIA WHERE CODTRANSFERENCIA = 45421").Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM AJUSTE WHERE CODAJUSTE = 45421").Rows.Count)
    End Sub

End Class
