Public Class OrdenCompraTests

    Private Function Renglones(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("Codproducto,Codmoneda,Cantidad,Costo,Poriva", filas)
    End Function

    <Fact>
    Public Sub insertar_Modificar_Eliminar_numeran_desde_DETPC_y_guardan_las_lineas()
        Preparar(3200)
        ' Number 42 of this voucher type is taken already, so the new order gets 43.
        Leer("INSERT INTO ORDENCOMPRA(CODORDENCOMPRA, CODCOMPROBANTE, NUMORDENCOMPRA, CODEMPRESA) VALUES(3200, 3200, 42, 3200) " &
             "INSERT INTO TIPOTRANSPORTE(CODTRANSPORTE, NUMTRANSPORTE, DESTRANSPORTE, CODEMPRESA) VALUES(3201, 'T2', 'Barcaza', 3200)")
        Dim oc As New SentOrdenCompra.OrdenCompra
        Dim cod As Long = oc.insertar(3200, 3200, 1, 3200, 3200, 3200, 0, 3200, 3200, "", "20/11/2026", "15 días", "1", "7000",
                                      Renglones({"3201", "3200", "2", "1.500,5", "10"}, {"3202", "3200", "1,5", "900", "10"}), IP, "4351")
        Assert.True(cod > 0)
        Assert.Equal(43D, Numero("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = 3200"))

        Dim fila As DataRow = oc.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal(43D, CDec(fila("NUMORDENCOMPRA")))
        Assert.Equal("20/11/2026", fila("FECHAORDEN"))
        Assert.Equal("Pérez Juan", fila("DESPROVEEDOR"))
        Assert.Equal("Camión", fila("DESTRANSPORTE"))
        Dim detalle As DataTable = oc.DsRecorrerDetalle(cod)
        Assert.Equal(2, detalle.Rows.Count)
        Assert.Equal(1500.5D, CDec(detalle.Rows(0)("COSTO")))
        Assert.Equal(1.5D, CDec(detalle.Rows(1)("CANTIDAD")))
        Assert.Equal(10D, CDec(oc.ProductoDatos(3201).Rows(0)("PORCENTAJEIVA")))

        Assert.True(oc.Modificar(cod, 3200, 1, 3200, 3200, 3200, 3200, "43", "21/11/2026", "1", "7000", 3201, 1, "30 días",
                                 Renglones({"3202", "3200", "3", "950", "10"}), "2850"))
        fila = oc.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal("Barcaza", fila("DESTRANSPORTE"))
        Assert.Equal("30 días", fila("PLAZO"))
        Assert.Equal(1, CInt(fila("ESTADO")))
        detalle = oc.DsRecorrerDetalle(cod)
        Assert.Equal(1, detalle.Rows.Count)
        Assert.Equal(950D, CDec(detalle.Rows(0)("COSTO")))

        Assert.True(oc.Eliminar(cod, 3200, 1, 3200, 3200, "43", "21/11/2026", 3200, "1", "7000", detalle, "2850"))
        Assert.Equal(1, oc.DsRecorrerCodigo(3200).Rows.Count)
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM ORDENCOMPRADETALLE WHERE CODORDENCOMPRA = " & cod))
        Assert.Equal(3D, Numero("SELECT COUNT(*) FROM AUDITORIAMOVIMIENTO WHERE MODULO = 'Orden de Compra' AND CODEMPRESA = 3200"))
    End Sub

    <Fact>
    Public Sub insertar_con_una_linea_invalida_no_deja_nada()
        Preparar(3210)
        Dim oc As New SentOrdenCompra.OrdenCompra
        Try
            oc.insertar(3210, 3210, 1, 3210, 3210, 3210, 0, 3210, 3210, "", "20/11/2026", "", "1", "1",
                        Renglones({"3211", "3210", "2", "100", "10"}, {"3212", "3210", "dos", "100", "10"}), IP, "200")
        Catch
            ' Without a display the error message box throws.
        End Try
        Assert.Equal(0, oc.DsRecorrerCodigo(3210).Rows.Count)
        Assert.Equal(41D, Numero("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = 3210"))
    End Sub

    <Fact>
    Public Sub insertar_de_una_PC_sin_contador_toma_el_numero_1()
        Preparar(3220)
        Dim oc As New SentOrdenCompra.OrdenCompra
        Dim cod As Long = oc.insertar(3220, 3220, 1, 3220, 3220, 3220, 0, 3220, 3220, "", "20/11/2026", "", "1", "1",
                                      Renglones({"3221", "3220", "2", "100", "10"}), "OTRA", "200")
        Assert.Equal(1D, CDec(oc.DsRecorrerDescripcion(cod).Rows(0)("NUMORDENCOMPRA")))
    End Sub

End Class
