Public Class TipoGastoTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_tipos_con_prioridad()
        Dim gasto As New sentTipoGasto.TipoGasto
        Dim viaticos As Long = gasto.Insertar("G1", "Viáticos", 1, 1, 1028)
        Dim fletes As Long = gasto.Insertar("G2", "Fletes", 1, 1, 1028)
        Assert.Equal(viaticos + 1, fletes)
        Assert.Equal(2, gasto.DsRecorrerCodigo(1028).Tables(0).Rows.Count)
        Assert.Equal(0, CInt(gasto.DsRecorrerDescripcion(viaticos, 1028).Tables(0).Rows(0)("PRIORIDAD")))
        ' NUMTIPOGASTO holds 20 characters, so this insert fails and Fletes keeps its priority.
        Assert.Equal(0L, gasto.Insertar("GASTOS DE REPRESENTACION", "Representación", 1, 1, 1028))
        Assert.Equal(1, CInt(gasto.DsRecorrerDescripcion(fletes, 1028).Tables(0).Rows(0)("PRIORIDAD")))

        Assert.True(gasto.Modificar("G2", "Fletes y acarreos", 0, 1, 1028))
        Dim fila As DataRow = gasto.DsRecorrerDescripcion(fletes, 1028).Tables(0).Rows(0)
        Assert.Equal("Fletes y acarreos", fila("DESTIPOGASTO"))
        Assert.Equal(0, CInt(fila("PRIORIDAD")))

        Assert.True(gasto.Eliminar(viaticos))
        Assert.Equal(1, gasto.DsRecorrerCodigo(1028).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Detalles_con_cuenta_y_grabados_desde_la_grilla()
        Leer("INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(101901, '5.1.02', 'Combustibles', 1019)")
        Dim gasto As New sentTipoGasto.TipoGasto
        Dim movil As Long = gasto.Insertar("M", "Movilidad", 0, 1, 1019)
        Assert.Equal(movil, gasto.InsertarDet(movil, "D1", "Combustible", 1, 1019, "0"))
        Assert.Equal(movil, gasto.InsertarDet(movil, "D2", "Peaje", 1, 1019, "101901"))
        Dim codigos As DataTable = gasto.DsRecorrerCodigoDet(1019, movil).Tables(0)
        Assert.Equal(2, codigos.Rows.Count)
        Dim peaje As Long = codigos.Compute("MAX(CODTIPOGASTODET)", "")
        Assert.Equal("Peaje", gasto.DsRecorrerDescripcionDet(peaje, 1019).Tables(0).Rows(0)("DESTIPOGASTODET"))

        Assert.True(gasto.ModificarDet(movil, "D1", "Gasoil", 1, 1019, 101901))
        Assert.True(gasto.EliminarDet(movil, "D2", 1019))
        Dim dr As SqlDataReader = gasto.DescripcionDet(movil)
        Assert.True(dr.Read())
        Assert.Equal("Gasoil", dr("DESTIPOGASTODET"))
        Assert.Equal("5.1.02", dr("PLANCUENTAS"))
        Assert.False(dr.Read())
        dr.Close()
        DevuelvenSuConexion(Of sentTipoGasto.TipoGasto)(Sub(x) x.DescripcionDet(movil).Close())

        ' The grid inserts codes it does not find and updates the ones that exist.
        Dim grilla As New DataTable
        grilla.Columns.Add("Codigo")
        grilla.Columns.Add("Descripcion")
        grilla.Rows.Add("D3", "Estacionamiento")
        grilla.Rows.Add("D1", "Gasoil común")
        grilla.Rows.Add("D4", "Lavado")
        Assert.True(gasto.GrabarColumnas(movil, 1, 1019, grilla))
        Dim detalles As DataTable = Leer("SELECT NUMTIPOGASTODET, DESTIPOGASTODET FROM TIPOGASTODET WHERE CODEMPRESA = 1019 ORDER BY NUMTIPOGASTODET")
        Assert.Equal(3, detalles.Rows.Count)
        Assert.Equal("Gasoil común", detalles.Rows(0)("DESTIPOGASTODET"))
        Assert.Equal("Estacionamiento", detalles.Rows(1)("DESTIPOGASTODET"))
        ' The two new rows get codes of their own.
        Assert.Equal(3D, CDec(Valor("SELECT COUNT(DISTINCT CODTIPOGASTODET) FROM TIPOGASTODET WHERE CODEMPRESA = 1019")))
    End Sub

    <Fact>
    Public Sub Modificar_con_la_maquina_en_otra_cultura()
        Dim gasto As New sentTipoGasto.TipoGasto
        Dim viaticos As Long = gasto.Insertar("G1", "Viáticos", 0, 1, 1031)
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' ko-KR writes the clock as "2026-12-17 오전 5:48:29", which es-PY does not read back.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ko-KR")
        Try
            Assert.True(gasto.Modificar("G1", "Viáticos y comidas", 0, 1, 1031))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal("Viáticos y comidas", gasto.DsRecorrerDescripcion(viaticos, 1031).Tables(0).Rows(0)("DESTIPOGASTO"))
    End Sub

End Class
