Public Class TransferenciasTests

    Private Function Lineas(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("CodProducto,Cantidad,CostoUltimo,CostoPromedio", filas)
    End Function

    <Fact>
    Public Sub Transferencia_mueve_stock_entre_sucursales_y_se_deshace()
        Const e As Long = 4020, s1 As Long = 40201, s2 As Long = 40202, c As Long = 40201
        Empresa(e) : Producto(402001, e) : Producto(402002, e)
        Stock(402001, s1, 10) : Stock(402002, s1, 5) : Stock(402001, s2, 1)
        Comprobante(c, e, s1)
        Dim t As New SentTransferencias.Transferencias

        Dim codigo As Long = t.Insertar(s1, s2, c, "", Hoy, e, "1", "1", e, e, Lineas({402001, "4", "10", "10"}, {402002, "1,5", "10", "10"}), IP, "55", "Reposición")
        Assert.Equal(6D, Existencia(402001, s1))
        Assert.Equal(3.5D, Existencia(402002, s1))
        Assert.Equal(5D, t.ProductoSucursal(402001, s2))
        Assert.Equal(1.5D, Existencia(402002, s2))
        Dim cabecera As DataRow = t.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("1", CStr(cabecera("NUMTRANSFERENCIA")).Trim())
        Assert.Equal("Depósito", cabecera("DESSUCURSALDES"))
        Assert.Equal(2, t.DsRecorrerDetalle(codigo).Rows.Count)

        ' The stored lines are undone and the new ones applied.
        Assert.True(t.Modificar(codigo, e, e, e, s1, s2, c, "1", Hoy, "1", "1", "20", Lineas({402001, "2", "10", "10"}), ""))
        Assert.Equal(8D, Existencia(402001, s1))
        Assert.Equal(5D, Existencia(402002, s1))
        Assert.Equal(3D, Existencia(402001, s2))
        Assert.Equal(0D, Existencia(402002, s2))

        Assert.True(t.Eliminar(codigo, Lineas({402001, "2", "10", "10"}), s1, s2, e, e, "1", "1", c, e, Hoy, "1", "20"))
        Assert.Equal(10D, Existencia(402001, s1))
        Assert.Equal(1D, Existencia(402001, s2))
        Assert.Equal(0, t.DsRecorrerCodigo(e).Rows.Count)
        Assert.Equal(0, Leer($"SELECT * FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = {codigo}").Rows.Count)
    End Sub

    <Fact>
    Public Sub Modificar_con_un_producto_en_dos_lineas_crea_una_sola_fila_de_stock_en_destino()
        Const e As Long = 4022, s1 As Long = 40221, s2 As Long = 40222, c As Long = 40221
        Empresa(e) : Producto(402201, e) : Producto(402202, e)
        Stock(402201, s1, 10) : Stock(402202, s1, 10)
        Comprobante(c, e, s1)
        Dim t As New SentTransferencias.Transferencias

        Dim codigo As Long = t.Insertar(s1, s2, c, "", Hoy, e, "1", "1", e, e, Lineas({402201, "1", "10", "10"}), IP, "10", "")
        Assert.True(t.Modificar(codigo, e, e, e, s1, s2, c, "1", Hoy, "1", "1", "30", Lineas({402202, "1", "10", "10"}, {402202, "2", "10", "10"}), ""))
        Assert.Equal(7D, Existencia(402202, s1))
        Assert.Equal(3D, Existencia(402202, s2))
        Assert.Equal(10D, Existencia(402201, s1))
    End Sub

    <Fact>
    Public Sub Una_linea_que_falla_no_deja_transferencia_ni_stock_movido()
        Const e As Long = 4021, s1 As Long = 40211, s2 As Long = 40212, c As Long = 40211
        Empresa(e) : Producto(402101, e) : Stock(402101, s1, 10)
        Comprobante(c, e, s1, 4)
        Dim t As New SentTransferencias.Transferencias

        Assert.ThrowsAny(Of Exception)(Function() t.Insertar(s1, s2, c, "", Hoy, e, "1", "1", e, e, Lineas({402101, "4", "10", "10"}, {402101, "mucho", "10", "10"}), IP, "0", ""))
        Assert.Equal(10D, Existencia(402101, s1))
        Assert.Equal(0, t.DsRecorrerCodigo(e).Rows.Count)
        Assert.Equal(4D, CDec(Valor($"SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = {e}")))
    End Sub

End Class
