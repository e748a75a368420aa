Public Class ComprasImportacionTests

    Private Function Renglones(ByVal ParamArray filas()() As Object) As DataTable
        Return Tabla("Codproducto,cantidad,costo,costoBruto,UltimoCosto,poriva,sugemayo,sugedeta", filas)
    End Function

    Private ReadOnly cuotas As DataTable = Tabla("cuota,importe,vencimiento", {"1", "1.100", "20/12/2026"}, {"2", "1.100", "20/01/2027"})

    <Fact>
    Public Sub SentCompra_insertar_Modificar_eliminar_cambian_costos_cuotas_y_orden_de_pago()
        Preparar(3500)
        Dim c As New SentCompra.ComprasImportacion
        Dim lineas As DataTable = Renglones({"3501", "2", "100", "110", "100", "10", "0", "0"}, {"3502", "1", "1.000", "1.100", "1.000", "10", "0", "0"})
        Dim cod As Long = c.insertar(3500, 1, 3500, 3500, 3500, 3500, "001-001-0000007", "20/11/2026", "1", "1", "0", "1090.91", "109.09", "2200", "0", "R1", lineas, cuotas, IP, 3500, 3500, 1)
        Assert.True(cod > 0)
        Assert.Equal(90D, Numero("SELECT COSTOANTERIOR FROM PRODUCTOS WHERE CODPRODUCTO = 3501"))
        Assert.Equal(1000D, Numero("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 3502"))
        Assert.Equal(2200D, Numero("SELECT SUM(SALDOCUOTA) FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod))
        Assert.Equal(1D, Numero("SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod))
        ' A second purchase of the company takes the next payment order number.
        Dim otra As Long = c.insertar(3500, 1, 3500, 3500, 3500, 3500, "001-001-0000008", "21/11/2026", "1", "1", "0", "0", "0", "0", "0", "R1", Renglones(), Tabla("cuota"), IP, 3500, 3500, 0)
        Assert.Equal(2D, Numero("SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & otra))
        Assert.Equal(2, c.DsRecorrerCodigo(3500).Tables(0).Rows.Count)

        Dim fila As DataRow = c.DsRecorrerDescripcion(cod, 3500).Tables(0).Rows(0)
        Assert.Equal("20/11/2026", fila("FECHACOMPRA"))
        Assert.Equal("Compras", fila("DESRESPONSABLE"))
        Assert.Equal(1, CInt(fila("MODALIDADPAGO")))
        Using dr As SqlDataReader = c.drDetalle(cod)
            Assert.True(dr.Read())
            Assert.True(dr.Read())
            Assert.False(dr.Read())
        End Using
        Using dr As SqlDataReader = c.drfacpag(cod)
            Assert.True(dr.Read())
            Assert.Equal(1100D, CDec(dr("importe")))
        End Using
        DevuelvenSuConexion(Of SentCompra.ComprasImportacion)(Sub(x) x.drDetalle(cod).Close(), Sub(x) x.drfacpag(cod).Close())
        Assert.Equal(10D, CDec(c.Productos_Datos(3501, 3500).Tables(0).Rows(0)("PORCENTAJEIVA")))

        lineas = Renglones({"3501", "2", "120", "132", "120", "10", "0", "0"}, {"3502", "1", "1.050", "1.155", "1.050", "10", "0", "0"})
        Assert.True(c.Modificar(cod, 3500, 1, 3500, 3500, 3500, 3500, "001-001-0000007", #11/20/2026#, "1", "1", "0", "1168.18", "116.82", "1290", "0", "R1",
                                lineas, Tabla("cuota,importe,vencimiento", {"1", "1.290", "20/12/2026"}), False, 3500, 3500, 1))
        Assert.Equal(120D, Numero("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 3501"))
        Assert.Equal(1050D, Numero("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 3502"))
        Assert.Equal(1290D, Numero("SELECT SUM(SALDOCUOTA) FROM FACTURAPAGAR WHERE CODCOMPRA = " & cod))
        Assert.Equal(1290D, Numero("SELECT TOTALCOMPRA FROM COMPRAS WHERE CODCOMPRA = " & cod))
        ' A client with month-first dates edits it again; the purchase keeps its date.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.True(c.Modificar(cod, 3500, 1, 3500, 3500, 3500, 3500, "001-001-0000007", #11/20/2026#, "1", "1", "0", "1168.18", "116.82", "1290", "0", "R1",
                                    lineas, Tabla("cuota,importe,vencimiento", {"1", "1.290", "20/12/2026"}), False, 3500, 3500, 1))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal("20/11/2026", c.DsRecorrerDescripcion(cod, 3500).Tables(0).Rows(0)("FECHACOMPRA"))

        Assert.True(c.eliminar(cod, 3500, lineas, cuotas))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM ORDENPAGO WHERE CODCOMPRA = " & cod))
        Assert.Equal(0D, Numero("SELECT COUNT(*) FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod))
        Assert.Equal(1, c.DsRecorrerCodigo(3500).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TaldaRiaImportacion_insertar_Modificar_Eliminar_guardan_gastos_ordenes_y_precios()
        Preparar(3600)
        Leer("INSERT INTO ORDENCOMPRA(CODORDENCOMPRA, CODCOMPROBANTE, NUMORDENCOMPRA, CODEMPRESA) VALUES(3600, 3600, 7, 3600) " &
             "INSERT INTO ORDENCOMPRADETALLE(CODORDENCOMPRA, CODPRODUCTO, CANTIDAD, COSTO, PORCENTAJEIVA) VALUES(3600, 3602, 4, 100, 10) " &
             "INSERT INTO GASTOCOMPRA(CODGASTO, NUMGASTO, DESGASTO) VALUES(3600, 'FL', 'Flete')")
        Dim c As New TaldaRiaImportacion.ComprasImportacion
        Dim lineas As DataTable = Renglones({"3601", "2", "1.000", "1.100", "1.000", "10", "1.250", "1.400"}, {"3602", "1", "500", "550", "500", "10", "650", "0"})
        Dim ordenes As DataTable = Tabla("CODORDENCOMPRA", {3600})
        Dim gastos As DataTable = Tabla("CODGASTO,CODMONEDA,COTIZACION1,COTIZACION2,IMPORTE", {3600, 3600, "1", "1", "150,5"})
        Dim porcentajes As DataTable = Tabla("CODTIPOCLIENTE,PORCENTAJE", {1, "30"}, {2, "50"})
        Dim cod As Long = c.insertar(3600, 1, 3600, 3600, 3600, 3600, "IMP-1", "20/11/2026", "1", "1", "0", "2272.73", "227.27", "2500", "0", "2272.73", "R1",
                                     lineas, cuotas, IP, 3600, 3600, 1, ordenes, gastos, porcentajes, 0)
        Assert.True(cod > 0)
        Assert.Equal(1000D, Numero("SELECT ULTIMOCOSTO FROM PRODUCTOS WHERE CODPRODUCTO = 3601"))
        Assert.Equal(1D, Numero("SELECT NROORDEN FROM ORDENPAGO WHERE CODCOMPRA = " & cod))
        ' The suggested prices: wholesale for type 1, retail for type 2; a retail "0" is skipped.
        Dim precios As DataTable = Leer("SELECT CODPRODUCTO, CODTIPOCLIENTE, PRECIOVENTA, CODPRIORIDAD FROM PRECIO WHERE CODEMPRESA = 3600 ORDER BY CODPRODUCTO, CODTIPOCLIENTE")
        Assert.Equal(3, precios.Rows.Count)
        Assert.Equal(1250D, CDec(precios.Rows(0)("PRECIOVENTA")))
        Assert.Equal(1400D, CDec(precios.Rows(1)("PRECIOVENTA")))
        Assert.Equal(3600D, CDec(precios.Rows(2)("CODPRIORIDAD")))

        Assert.Equal("IMP-1", c.DsRecorrerDescripcion(cod, 3600).Rows(0)("NUMCOMPRA"))
        Assert.Equal(1, c.DsRecorrerCodigo(3600).Rows.Count)
        Using dr As SqlDataReader = c.drOrdenCompra(cod)
            Assert.True(dr.Read())
            Assert.Equal(7D, CDec(dr("NUMORDENCOMPRA")))
        End Using
        Using dr As SqlDataReader = c.drGastoCompra(cod)
            Assert.True(dr.Read())
            Assert.Equal(150.5D, CDec(dr("IMPORTE")))
        End Using
        Using dr As SqlDataReader = c.drPorcentajePrecio(cod)
            Assert.True(dr.Read())
            Assert.Equal("Mayorista", dr("DESTIPOCLIENTE"))
        End Using
        Using dr As SqlDataReader = c.drfacpag(cod)
            Assert.True(dr.Read())
        End Using
        Using dr As SqlDataReader = c.drDetalle(cod)
            Assert.True(dr.Read() AndAlso dr.Read())
            Assert.False(dr.Read())
        End Using
        ' The lines of an order, with the VAT added to the cost.
        Using dr As SqlDataReader = c.drDetalle(3600, 1)
            Assert.True(dr.Read())
            Assert.Equal(110D, CDec(dr("COSTOBRUTO")))
        End Using
        Assert.Equal("Harina", c.Productos_Datos(3601, 3600).Rows(0)("DESPRODUCTO"))

        ' Modificar prices every line at its cost plus each markup.
        Assert.True(c.Modificar(cod, 3600, 1, 3600, 3600, 3600, 3600, "IMP-1", #11/20/2026#, "1", "1", "0", "1818.18", "181.82", "2000", "0", "1818.18", "R1",
                                Renglones({"3601", "2", "1.000", "1.100", "1.000", "10", "0", "0"}), cuotas, False, 3600, 3600, 1, ordenes, gastos, porcentajes, 0))
        precios = Leer("SELECT PRECIOVENTA FROM PRECIO WHERE CODEMPRESA = 3600 AND CODPRODUCTO = 3601 ORDER BY CODTIPOCLIENTE")
        Assert.Equal(1300D, CDec(precios.Rows(0)(0)))
        Assert.Equal(1500D, CDec(precios.Rows(1)(0)))
        Assert.Equal(1D, Numero("SELECT COUNT(*) FROM COMPRASDETALLE WHERE CODCOMPRA = " & cod))

        Assert.True(c.Eliminar(cod))
        For Each tabla As String In {"COMPRAS", "COMPRASDETALLE", "FACTURAPAGAR", "ORDENPAGO", "COMPRASORDENCOMPRA", "COMPRASGASTOS", "COMPRASPORCENPRECIO"}
            Assert.Equal(0D, Numero("SELECT COUNT(*) FROM " & tabla & " WHERE CODCOMPRA = " & cod))
        Next
    End Sub

End Class
