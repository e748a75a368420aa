Public Class CuentaProductoSucursalTests

    Private Function Cuentas(ByVal condicion As String) As Integer
        Return Leer("SELECT * FROM CUENTASUCURSAL WHERE CODEMPRESA = 4030 AND " & condicion).Rows.Count
    End Function

    <Fact>
    Public Sub Cuentas_de_la_familia_se_dan_una_vez_por_sucursal_y_se_borran_por_sucursal()
        Const e As Long = 4030, s1 As Long = 40301, s2 As Long = 40302
        Empresa(e)
        Producto(403001, e, familia:=e) : Producto(403002, e, familia:=e) : Producto(403003, e)
        Ejecutar($"INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(40301, '1.1.3', 'Mercaderías', {e})",
                 $"INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(40302, '5.1.1', 'Costo de ventas', {e})")
        Dim c As New SentCuentaProductoSucursal.CuentaProductoSucursal

        Assert.True(c.Insertar(403001, "P1", s1, "S1", "40301", "1.1.3", "40302", "5.1.1", "0", "", "0", "", "0", "", Nothing, e, e, e))
        Assert.True(c.Insertar(403001, "P1", s1, "S1", "40301", "1.1.3", "40302", "5.1.1", "0", "", "0", "", "0", "", Nothing, e, e, e))
        Assert.True(c.Insertar(403001, "P1", s2, "S2", "40301", "1.1.3", "0", "", "0", "", "0", "", "0", "", Nothing, e, e, e))
        Assert.Equal(2, Cuentas($"CODSUCURSAL = {s1}"))
        Assert.Equal(4, Cuentas("CODPRODUCTO IN (403001, 403002)"))
        Dim filas As DataTable = c.CargarCuentaSucursal(403002, 0, e)
        Assert.Equal(2, filas.Rows.Count)
        Assert.Equal("5.1.1", filas.Rows(0)("NUMCUENTACOSTO"))
        Assert.Equal(0D, CDec(filas.Rows(1)("CUENTACOSTO")))

        ' Option 2 changes every product of the family at the branch.
        Assert.True(c.Modificar(2, 403001, "P1", s2, "S2", "40302", "5.1.1", "40302", "5.1.1", "0", "", "0", "", "0", "", Nothing, e, e, e))
        Assert.Equal(2, Cuentas($"CODSUCURSAL = {s2} AND CUENTAMERCADERIA = 40302 AND CUENTACOSTO = 40302"))
        Assert.True(c.Modificar(1, 403001, "P1", s1, "S1", "40301", "1.1.3", "0", "", "0", "", "0", "", "0", "", Nothing, e, e, e))
        Assert.Equal(1, Cuentas($"CODSUCURSAL = {s1} AND CUENTACOSTO IS NULL"))

        Assert.True(c.Eliminar(1, 403001, "P1", s1, "S1", Nothing, e, e))
        Assert.Equal(1, Cuentas("CODPRODUCTO = 403001"))
        Assert.True(c.Eliminar(2, 403002, "P2", s1, "S1", Nothing, e, e))
        Assert.Equal(1, Cuentas("1 = 1"))
        Dim auditoria As String = $"SELECT * FROM AUDITORIATABLA WHERE MODULO = 'Cuentas - Producto Sucursal' AND CODEMPRESA = {e} AND "
        Assert.Equal(1, Leer(auditoria & "CODIGO = '403001' AND DESCRIPCION = 'P1 Nro. Sucursal = S1'").Rows.Count)
        Assert.Equal(1, Leer(auditoria & "CODIGO = 'P2 - Todas las Cuentas ProductoSucursal'").Rows.Count)
        Assert.Equal(3, c.DsRecorrerCodigo(e).Rows.Count)
        Assert.Equal("P403003", c.DsRecorrerDescripcion(403003, e).Rows(0)("CODIGOBARRA"))
    End Sub

End Class
