Imports SentReparto
Imports SentFacturacionOt
Imports sentconsultatpy

' Delivery runs (SentReparto), work orders (SentFacturacionOt) and the trace of a stock item
' (sentconsultatpy).
Public Class RepartoTests

    <Fact>
    Public Sub Reparto_con_lineas_se_modifica_y_quitar_una_linea_deja_el_reparto()
        Empresa(2041)
        Leer("INSERT INTO VEHICULOS(CODVEHICULO, NUMVEHICULO, DESVEHICULO, CODCHOFER, CODEMPRESA) VALUES(2041, 'M1', 'Camión', 2041, 2041) " &
             "INSERT INTO ESTADOREPARTO(CODESTADOREPARTO, DESESTADOREPARTO) SELECT 2041, 'En camino'")
        Dim venta As Long = VentasTests.Vender(2041, Lineas(2041, "5", "2"), "1")
        Dim r As New Reparto
        Dim cod As Long = r.Insertar("10", 2041, 2041, 2041, "15/12/2026", 1, 2041)
        Dim otro As Long = r.Insertar("9", 2041, 2041, 2041, "16/12/2026", 1, 2041)
        Assert.Equal(cod + 1, otro)
        ' Runs come by number, 9 before 10.
        Assert.Equal(otro, CLng(r.DsRecorrerCodigo(2041).Tables(0).Rows(0)(0)))
        Assert.True(r.InsertarDetalle(cod, venta, 204101, 2041, "15/12/2026", "16/12/2026", "3", "Primera", 1, 2041))
        Assert.True(r.InsertarDetalle(cod, venta, 204102, 2041, "15/12/2026", "16/12/2026", "2", "", 1, 2041))
        Assert.True(r.InsertarDetalle(otro, venta, 204101, 2041, "16/12/2026", "17/12/2026", "1.5", "", 1, 2041))
        Assert.Equal(4.5D, r.DsTotalEntregado(venta, 204101))
        Dim dr As SqlDataReader = r.Dsdetalle(cod, 2041)
        Assert.True(dr.Read())
        Assert.Equal("En camino", dr("ESTADO"))
        dr.Close()
        dr = r.DsDetalles(venta)
        Assert.True(dr.Read())
        Assert.Equal("Azúcar", dr("DESPRODUCTO"))
        Assert.Equal(2D, CDec(dr("ENTREGADOS")))
        dr.Close()
        DevuelvenSuConexion(Of Reparto)(Sub(x) x.Dsdetalle(cod, 2041).Close(), Sub(x) x.DsDetalles(venta).Close())
        Assert.Equal("Chofer 2041", r.DsRecorrerDescripcion(cod, 2041).Tables(0).Rows(0)("DESCHOFER"))
        Assert.Equal("Chofer 2041", r.BuscaChofer(2041, 2041).Tables(0).Rows(0)("DESCHOFER"))

        Assert.True(r.ModificarReparto(cod, "10", 2041, 2041, 2041, "18/12/2026", 1, 2041))
        Assert.True(r.ModificarRepartoDetalle(cod, venta.ToString, 204101, "1", "18/12/2026", "19/12/2026", "4", 1, 2041))
        Assert.Equal(5.5D, r.DsTotalEntregado(venta, 204101))
        Assert.True(r.EliminarDetalle(cod, venta, 204102))
        Assert.Equal(1, r.Dsrepartodetalle(cod, 2041).Tables(0).Rows.Count)
        Assert.Equal(2, r.DsRecorrerCodigo(2041).Tables(0).Rows.Count)
        Assert.True(r.Eliminar(cod))
        Assert.Equal(0, r.Dsrepartodetalle(cod, 2041).Tables(0).Rows.Count)
        Assert.Equal(1, r.DsRecorrerCodigo(2041).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Orden_de_trabajo_con_mano_de_obra_pendiente()
        Empresa(2042)
        Leer("INSERT INTO OTTECNICO(CODTECNICO, NUMTECNICO, DESTECNICO) VALUES(2042, 'T1', 'Técnico')")
        Dim o As New OT
        Dim manoObra As DataTable = Tabla("Importe", New Object() {"100"}, New Object() {"1.050,5"})
        Assert.True(o.Insertar(2042, 2042, 2042, "OT-1", 2042, 2042, "15/12/2026", "", "Pantalla", "Samsung", "A10", "ESN1", manoObra))
        Dim cod As Long = CLng(o.RecorrerCodigo(2042).Rows(0)("CODOT"))
        Dim fila As DataRow = o.CargarOT(cod, 2042).Rows(0)
        Assert.Equal("OT-1", fila("NUMOT"))
        Assert.Equal("Técnico", fila("DESTECNICO"))
        Assert.Equal("15/12/2026", fila("FECHAMOVIMIENTO"))
        Dim dr As SqlDataReader = o.ObtenerManoObra(cod)
        dr.Read()
        Assert.Equal(1150.5D, CDec(dr("IMPORTE")))
        dr.Close()

        ' Billed labour (ESTADO 1) stays; the pending lines are replaced.
        Leer("UPDATE MANOOBRA SET ESTADO = 1 WHERE IMPORTE = 100 AND CODOT = " & cod)
        Assert.True(o.Modificar(cod, 2042, 2042, "OT-1", 2042, 2042, "15/12/2026", "16/12/2026", "Pantalla y batería", "Samsung", "A10", "ESN1", Tabla("Importe", New Object() {"70"})))
        Assert.Equal("Pantalla y batería", o.RecorrerDescripcion(cod, 2042).Rows(0)("OBSERVACION"))
        dr = o.ObtenerManoObra(cod)
        dr.Read()
        Assert.Equal(70D, CDec(dr("IMPORTE")))
        dr.Close()
        Assert.Equal(2, Leer("SELECT * FROM MANOOBRA WHERE CODOT = " & cod).Rows.Count)
        Assert.True(o.Eliminar(cod))
        Assert.Equal(0, o.RecorrerCodigo(2042).Rows.Count)
        Assert.Equal(0, Leer("SELECT * FROM MANOOBRA WHERE CODOT = " & cod).Rows.Count)
    End Sub

    <Fact>
    Public Sub Consulta_de_tarjeta_chip_y_equipo_muestra_su_venta()
        Empresa(2043)
        Dim venta As Long = VentasTests.Vender(2043, Lineas(2043, "1"), "1")
        Leer("INSERT INTO TPYSTOCK(CODTPY, NUMPTY, CODSUCURSAL, CODVENTA) VALUES(2043, 'TPY-1', 2043, " & venta & ") " &
             "INSERT INTO SIMCCARDSTOCK(CODSIMCARD, NUMSINCARD, CODSUCURSAL, CODVENTA) VALUES(2043, 'SIM-1', 2043, " & venta & ") " &
             "INSERT INTO EQUIPOSSTOCK(CODEQUIPO, ESN, CODSUCURSAL) VALUES(2043, 'ESN-1', 2043)")
        Dim c As New ConsultaTPY
        Dim fila As DataRow = c.dsconsulta(2043).Rows(0)
        Assert.Equal("0010020000042", fila("NUMVENTA"))
        Assert.Equal("15/12/2026", fila("FECHAVENTA"))
        Assert.Equal("", fila("MUMCOMPRA"))
        Assert.Equal("Benítez Ana", fila("DESCLIENTE"))
        Dim dr As SqlDataReader = c.drSimcard(2043)
        Assert.True(dr.Read())
        Assert.Equal("C2043", dr("NUMCLIENTE"))
        dr.Close()
        dr = c.drequipos(2043)
        Assert.True(dr.Read())
        Assert.Equal("", dr("NUMVENTA"))
        dr.Close()
        dr = c.drconsulta(2043)
        Assert.True(dr.Read())
        Assert.Equal("TPY-1", dr("NUMPTY"))
        dr.Close()
    End Sub

End Class
