Public Class CondicionCompraTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_condiciones_de_pago()
        Dim condicion As New SentCondicionCompra.CondicionCompra
        Assert.True(condicion.Insertar("CO", "Contado", "0", "0", 1, 1013))
        Assert.True(condicion.Insertar("30", "Treinta días", "2.5", "30", 1, 1013))
        Dim codigos As DataTable = condicion.DsRecorrerCodigo(1013)
        Assert.Equal(2, codigos.Rows.Count)
        Dim contado As Long = codigos.Compute("MIN(CODCONDICION)", "")
        Dim treinta As Long = codigos.Compute("MAX(CODCONDICION)", "")

        Dim fila As DataRow = condicion.DsRecorrerDescripcion(treinta).Rows(0)
        Assert.Equal(2.5D, CDec(fila("PORCENTAJE")))
        Assert.Equal(30, CInt(fila("PLAZO")))

        Assert.True(condicion.Modificar(treinta, "30", "Treinta días fecha factura", "3", "45", 1, 1013))
        fila = condicion.DsRecorrerDescripcion(treinta).Rows(0)
        Assert.Equal("Treinta días fecha factura", fila("DESCONDICION"))
        Assert.Equal(45, CInt(fila("PLAZO")))

        Assert.True(condicion.Eliminar(contado, "CO", "Contado", 1, 1013))
        Assert.Equal(1, condicion.DsRecorrerCodigo(1013).Rows.Count)
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'Condicion Venta' AND CODEMPRESA = 1013")))
    End Sub

End Class
