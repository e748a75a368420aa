Public Class SucursalTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_con_sucursal_madre_y_stock()
        Dim sucursal As New SentSucursal.Sucursal
        Assert.True(sucursal.Insertar("S1", "Central", Nothing, "Palma 1", "021 1", 1, 1005, "0"))
        Dim central As Long = sucursal.DsRecorrerCodigo(1005).Rows(0)("CODSUCURSAL")
        Assert.True(sucursal.Insertar("S2", "Norte", Nothing, "Ruta 2", "021 2", 1, 1005, central.ToString))
        Dim codigos As DataTable = sucursal.DsRecorrerCodigo(1005)
        Assert.Equal(2, codigos.Rows.Count)
        Dim norte As Long = codigos.Compute("MAX(CODSUCURSAL)", "")

        Dim fila As DataRow = sucursal.DsRecorrerDescripcion(norte).Rows(0)
        Assert.Equal("S1", fila("NUMSUCURSALPERTENECE"))
        Assert.Equal(0D, CDec(fila("CODZONA")))
        Assert.Equal(0D, CDec(sucursal.DsRecorrerDescripcion(central).Rows(0)("CODSUCURSALPERTENECE")))

        Assert.True(sucursal.Modificar(norte, "S2", "Norte Ruta", Nothing, "Ruta 3", "021 3", 1, 1005, "0"))
        fila = sucursal.DsRecorrerDescripcion(norte).Rows(0)
        Assert.Equal("Norte Ruta", fila("DESSUCURSAL"))
        Assert.Equal("Ruta 3", fila("DIRECCION"))
        Assert.Equal(0D, CDec(fila("CODSUCURSALPERTENECE")))

        ' Deleting a branch removes its empty stock rows and keeps those with quantity.
        Leer("INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES(100501, " & norte & ", 0) " &
             "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES(100502, " & norte & ", 4)")
        Assert.True(sucursal.Eliminar(norte, "S2", "Norte Ruta", 1, 1005))
        Assert.Equal(1, sucursal.DsRecorrerCodigo(1005).Rows.Count)
        Assert.Equal(100502D, CDec(Valor("SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & norte)))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & norte)))
    End Sub

    <Fact>
    Public Sub Eliminar_que_falla_en_la_auditoria_no_borra_nada()
        Dim sucursal As New SentSucursal.Sucursal
        Assert.True(sucursal.Insertar("S9", "Sur", Nothing, "", "", 1, 1030, "0"))
        Dim sur As Long = sucursal.DsRecorrerCodigo(1030).Rows(0)("CODSUCURSAL")
        Leer("INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES(103001, " & sur & ", 0)")
        Assert.False(sucursal.Eliminar(sur, "S9", New String("x"c, 600), 1, 1030))
        Assert.Equal(1, sucursal.DsRecorrerCodigo(1030).Rows.Count)
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & sur)))
    End Sub

    <Fact>
    Public Sub Zona_muestra_la_ciudad_grabada_con_su_departamento()
        Leer("INSERT INTO PAIS(CODPAIS, DESPAIS) VALUES(101501, 'Paraguay') " &
             "INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, DESDEPARTAMENTO, CODPAIS, CODEMPRESA) VALUES(101501, 'Central', 101501, 1015)")
        Assert.True(New SentCiudad.Ciudad().Insertar("LQ", "Luque", 101501, 1, 1015))
        Dim ciudad As Long = Valor("SELECT CODCIUDAD FROM CIUDAD WHERE CODEMPRESA = 1015")
        Leer("INSERT INTO ZONA(CODZONA, NUMZONA, DESZONA, CODCIUDAD, CODEMPRESA) VALUES(101501, 'Z1', 'Aeropuerto', " & ciudad & ", 1015) " &
             "INSERT INTO ZONA(CODZONA, NUMZONA, DESZONA, CODCIUDAD, CODEMPRESA) VALUES(101502, 'Z2', 'Centro', " & ciudad & ", 1015)")

        Dim zonas As DataTable = New SentSucursal.Sucursal().Zona(1015)
        Assert.Equal(2, zonas.Rows.Count)
        Assert.Equal("Aeropuerto / Paraguay / Central / Luque", zonas.Rows(0)("DESCRIPCION"))
        Assert.Equal(101502D, CDec(zonas.Rows(1)("CODIGO")))
    End Sub

End Class
