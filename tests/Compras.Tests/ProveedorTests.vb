Public Class ProveedorTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_quedan_en_la_base_con_sus_cuentas_y_auditoria()
        Leer("INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(3101, '2.1.1', 'Proveedores locales', 3100) " &
             "INSERT INTO PLANCUENTAS(CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, CODEMPRESA) VALUES(3102, '1.1.2', 'Banco Itaú', 3100)")
        Dim p As New SentProiveedor.Proveedor
        Assert.True(p.Insertar("7", "Pérez", "Juan", "1234567", "80012345-6", "Juan Pérez", "Mcal. López 123", "0", "0", "021-555", "0981-555", "", "jp@mail.com", "", "3101", "Harinas", 0, 0, "3102", "5", "30", 1, 3100))
        Assert.True(p.Insertar("12", "Gómez", "Ana", "2345678", "80022222-1", "", "", "", "", "", "", "", "", "", "0", "", 0, 0, "0", "0", "0", 1, 3100))

        Dim codigos As DataTable = p.DsRecorrerCodigo(3100)
        Assert.Equal(2, codigos.Rows.Count)
        Dim primero As Long = codigos.Rows(0)("CODPROVEEDOR"), segundo As Long = codigos.Rows(1)("CODPROVEEDOR")
        Assert.Equal(primero + 1, segundo)
        Assert.Equal("12", p.UltimoNumero(3100))

        Dim fila As DataRow = p.DsRecorrerDescripcion(primero).Rows(0)
        Assert.Equal("Juan Pérez", fila("NOMBRE"))
        Assert.Equal("2.1.1", fila("NUMCUENTAPROVEEDOR"))
        Assert.Equal("1.1.2", fila("NUMCUENTACHEQUE"))
        Assert.Equal("Banco Itaú", fila("DESCUENTACHEQUE"))
        Assert.Equal(30, CInt(fila("CANTIDADDIAS")))

        Assert.True(p.Modificar(segundo, "12", "Gómez", "Ana María", "2345678", "80022222-1", "", "Palma 1", "", "", "", "", "", "", "", "3101", "", "2", "15", 0, 0, "0", 1, 3100))
        fila = p.DsRecorrerDescripcion(segundo).Rows(0)
        Assert.Equal("Ana María Gómez", fila("NOMBRE"))
        Assert.Equal("Palma 1", fila("DIRECCION"))
        Assert.Equal(0D, CDec(fila("CUENTACHEQUE")))

        Assert.True(p.Eliminar(segundo, "12", "2345678", "80022222-1", "Gómez", "Ana María", 1, 3100))
        Assert.Equal(1, p.DsRecorrerCodigo(3100).Rows.Count)
        Dim auditoria As DataTable = Leer("SELECT INSERTA, MODIFICA, ELIMINA FROM AUDITORIATABLA WHERE MODULO = 'Proveedor' AND CODEMPRESA = 3100")
        Assert.Equal(4, auditoria.Rows.Count)
        Assert.Equal(1, CInt(auditoria.Compute("SUM(ELIMINA)", "")))
    End Sub

    <Fact>
    Public Sub InsertarCOPIA_y_ModificarCOPIA_guardan_timbrado_validez_y_exento()
        Dim p As New SentProiveedor.Proveedor
        Assert.True(p.InsertarCOPIA("1", "Rojas", "Luis", "345", "80033333-3", "", "", "0", "0", "", "", "", "", "", "0", "", 0, 0, "0", "0", "0", 1, "12345678", "31/12/2027", True, 3110))
        Dim codigo As Long = p.DsRecorrerCodigo(3110).Rows(0)(0)
        Dim fila As DataRow = p.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("12345678", fila("NROTIMBRADO"))
        Assert.Equal("31/12/2027", fila("VALIDEZ"))
        Assert.Equal("1", fila("EXENTO"))

        Assert.True(p.ModificarCOPIA(codigo, "1", "Rojas", "Luis", "345", "80033333-3", "", "", "0", "0", "", "", "", "", "", "0", "", "0", "0", 0, 0, "0", 1, 3110, "87654321", "", False))
        fila = p.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("87654321", fila("NROTIMBRADO"))
        Assert.True(IsDBNull(fila("VALIDEZ")))
        Assert.Equal("0", fila("EXENTO"))
    End Sub

    <Fact>
    Public Sub Zona_y_CargoContacto_dan_las_ciudades_y_los_contactos_de_la_empresa()
        Leer("INSERT INTO PAIS(CODPAIS, DESPAIS) VALUES(3120, 'Paraguay') " &
             "INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, DESDEPARTAMENTO, CODPAIS, CODEMPRESA) VALUES(3120, 'Central', 3120, 3120) " &
             "INSERT INTO ZONA(CODZONA, NUMZONA, DESZONA, CODDEPARTAMENTO, CODEMPRESA) VALUES(3120, 'Z1', 'Norte', 3120, 3120) " &
             "INSERT INTO CIUDAD(CODCIUDAD, NUMCIUDAD, DESCIUDAD, CODZONA, CODEMPRESA) VALUES(3120, 'LU', 'Luque', 3120, 3120) " &
             "INSERT INTO CIUDAD(CODCIUDAD, NUMCIUDAD, DESCIUDAD, CODZONA, CODEMPRESA) VALUES(3121, 'AR', 'Areguá', 3120, 3120) " &
             "INSERT INTO CARGOCONTACTO(CODCARGO, DESCARGO) VALUES(3120, 'Vendedor') " &
             "INSERT INTO NOMBRECONTACTO(NUMCONTACTO, DESNOMBRECONTACTO, CODCARGO, CODPROVEEDOR, CODEMPRESA) VALUES('1', 'Zulma', 3120, 3120, 3120) " &
             "INSERT INTO NOMBRECONTACTO(NUMCONTACTO, DESNOMBRECONTACTO, CODCARGO, CODPROVEEDOR, CODEMPRESA) VALUES('2', 'Alba', 3120, 3120, 3120)")
        Dim p As New SentProiveedor.Proveedor
        Dim zonas As DataTable = p.Zona(3120)
        Assert.Equal(2, zonas.Rows.Count)
        Assert.Equal("Areguá / Norte / Central / Paraguay", zonas.Rows(0)("DESCRIPCION"))
        Assert.Equal(3121D, CDec(zonas.Rows(0)("CODIGO")))

        Dim contactos As DataTable = p.CargoContacto(3120, 3120)
        Assert.Equal(2, contactos.Rows.Count)
        Assert.Equal("Alba", contactos.Rows(0)("NOMBRE"))
        Assert.Equal("Vendedor", contactos.Rows(0)("CARGO"))
    End Sub

    ' A lookup hands its connection back to the pool (at most 100 open), so a hundred suppliers kept
    ' alive after their lookups leave room for the next one.
    <Fact>
    Public Sub Zona_devuelve_su_conexion_al_terminar()
        Leer("INSERT INTO PAIS(CODPAIS, DESPAIS) VALUES(3130, 'Paraguay') " &
             "INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, DESDEPARTAMENTO, CODPAIS, CODEMPRESA) VALUES(3130, 'Central', 3130, 3130) " &
             "INSERT INTO ZONA(CODZONA, NUMZONA, DESZONA, CODDEPARTAMENTO, CODEMPRESA) VALUES(3130, 'Z1', 'Norte', 3130, 3130) " &
             "INSERT INTO CIUDAD(CODCIUDAD, NUMCIUDAD, DESCIUDAD, CODZONA, CODEMPRESA) VALUES(3130, 'LU', 'Luque', 3130, 3130)")
        Dim proveedores As New List(Of SentProiveedor.Proveedor)
        For i As Integer = 1 To 100
            proveedores.Add(New SentProiveedor.Proveedor)
            proveedores(proveedores.Count - 1).Zona(3130)
        Next
        Assert.Equal("Luque / Norte / Central / Paraguay", New SentProiveedor.Proveedor().Zona(3130).Rows(0)("DESCRIPCION"))
        GC.KeepAlive(proveedores)
    End Sub

    <Fact>
    Public Sub CargoContacto_devuelve_su_conexion_al_terminar()
        Leer("INSERT INTO CARGOCONTACTO(CODCARGO, DESCARGO) VALUES(3140, 'Cobrador') " &
             "INSERT INTO NOMBRECONTACTO(NUMCONTACTO, DESNOMBRECONTACTO, CODCARGO, CODPROVEEDOR, CODEMPRESA) VALUES('1', 'Zulma', 3140, 3140, 3140)")
        Dim proveedores As New List(Of SentProiveedor.Proveedor)
        For i As Integer = 1 To 100
            proveedores.Add(New SentProiveedor.Proveedor)
            proveedores(proveedores.Count - 1).CargoContacto(3140, 3140)
        Next
        Assert.Equal("Zulma", New SentProiveedor.Proveedor().CargoContacto(3140, 3140).Rows(0)("NOMBRE"))
        GC.KeepAlive(proveedores)
    End Sub

End Class
