Public Class CiudadTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_quedan_en_la_base_con_su_auditoria()
        Dim ciudad As New SentCiudad.Ciudad
        Assert.True(ciudad.Insertar("AS1", "Asunción", 7, 1, 901))
        Assert.True(ciudad.Insertar("LU2", "Luque", 8, 1, 901))

        Dim codigos As DataTable = ciudad.DsRecorrerCodigo(901)
        Assert.Equal(2, codigos.Rows.Count)
        Dim segunda As Long = codigos.Rows(1)("CODCIUDAD")
        Assert.Equal(CLng(codigos.Rows(0)("CODCIUDAD")) + 1, segunda)

        Dim fila As DataRow = ciudad.DsRecorrerDescripcion(segunda).Rows(0)
        Assert.Equal("LU2", fila("NUMCIUDAD"))
        Assert.Equal("Luque", fila("DESCIUDAD"))
        Assert.Equal(8D, CDec(fila("DEPARTAMENTO")))

        Assert.True(ciudad.Modificar(segunda, "LU2", "Luque Centro", 9, 1, 901))
        fila = ciudad.DsRecorrerDescripcion(segunda).Rows(0)
        Assert.Equal("Luque Centro", fila("DESCIUDAD"))
        Assert.Equal(9D, CDec(fila("DEPARTAMENTO")))

        Assert.True(ciudad.Eliminar(segunda, "LU2", "Luque Centro", 1, 901))
        Assert.Equal(1, ciudad.DsRecorrerCodigo(901).Rows.Count)

        Dim auditoria As DataTable = Leer("SELECT INSERTA, MODIFICA, ELIMINA FROM AUDITORIATABLA WHERE MODULO = 'Ciudad' AND CODEMPRESA = 901 AND CODIGO = 'LU2' ORDER BY FECGRA")
        Assert.Equal(3, auditoria.Rows.Count)
        Assert.Equal(1, CInt(auditoria.Rows(2)("ELIMINA")))
    End Sub

    <Fact>
    Public Sub CargarCombo_da_los_departamentos_de_la_empresa_por_descripcion()
        Leer("INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, DESDEPARTAMENTO, CODEMPRESA) VALUES(901, 'Guairá', 902) " &
             "INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, DESDEPARTAMENTO, CODEMPRESA) VALUES(902, 'Central', 902) " &
             "INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, DESDEPARTAMENTO, CODEMPRESA) VALUES(903, 'Itapúa', 903)")
        Dim combo As DataTable = New SentCiudad.Ciudad().CargarCombo(902)
        Assert.Equal(2, combo.Rows.Count)
        Assert.Equal("Central", combo.Rows(0)("DESCRIPCION"))
        Assert.Equal(901D, CDec(combo.Rows(1)("CODIGO")))
    End Sub

End Class
