Public Class DescuentoClienteProductoTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_descuentos_por_cliente_y_producto()
        Leer("INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, APELLIDO, NOMBRE, CODEMPRESA) VALUES(102301, 'CL3', 'Ortiz', 'Luz', 1023) " &
             "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES(102301, 'AR', 'Arroz', 1023) " &
             "INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES(102302, 'AZ', 'Azúcar', 1023) " &
             "INSERT INTO DESCUENTOPRODUCTO(CODDESCUENTO, NUMDESCUENTO, PORCENTAJEDESCUENTO, CODEMPRESA) VALUES(102301, 'D5', 5, 1023) " &
             "INSERT INTO DESCUENTOPRODUCTO(CODDESCUENTO, NUMDESCUENTO, PORCENTAJEDESCUENTO, CODEMPRESA) VALUES(102302, 'D10', 10, 1023)")
        Dim descuento As New sentDescuentoClienteProducto.SentDescuentoClienteProducto
        Assert.True(descuento.Insertar(102301, 102301, 102301, "Luz", "Arroz", "5", 1, 1023))
        Assert.True(descuento.Insertar(102301, 102302, 102301, "Luz", "Azúcar", "5", 1, 1023))
        Assert.Equal(2, descuento.DsRecorrerCodigo(1023).Rows.Count)

        Assert.True(descuento.Modificar(102301, "Luz", 102301, "Arroz", 102302, "10", 1, 1023))
        Dim fila As DataRow = descuento.DsRecorrerDescripcion(102301, 102301).Rows(0)
        Assert.Equal("Ortiz Luz", fila("DESCLIENTE"))
        Assert.Equal("AR", fila("NUMPRODUCTO"))
        Assert.Equal("D10", fila("NUMDESCUENTO"))
        Assert.Equal(10D, CDec(fila("PORCENTAJEDESCUENTO")))

        Assert.True(descuento.Eliminar(102301, "Luz", 102302, "Azúcar", 5, "5", 1, 1023))
        Dim resto As DataTable = descuento.DsRecorrerCodigo(1023)
        Assert.Equal(1, resto.Rows.Count)
        Assert.Equal(102301D, CDec(resto.Rows(0)("CODPRODUCTO")))
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Descuento de Producto por Cliente' AND CODEMPRESA = 1023")))
    End Sub

End Class
