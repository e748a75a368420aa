Public Class ClienteCtaBancariaTests

    <Fact>
    Public Sub Insertar_Modificar_Eliminar_cuentas_por_codigo()
        Leer("INSERT INTO BANCO(CODBANCO, NUMBANCO, DESBANCO) VALUES(102001, 'B1', 'Banco Uno') " &
             "INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, APELLIDO, NOMBRE, CODEMPRESA) VALUES(102001, 'CL1', 'Pérez', 'Juan', 1020) " &
             "INSERT INTO CUENTABANCARIA(DESCRIPCION) VALUES('Caja de ahorro')")
        Dim cuenta As New SentClienteCtaBancaria.ClienteCtaBancaria
        Assert.Equal(102001, cuenta.Insertar("CB1", "Sueldo", "Juan Pérez", 1, 1020, 102001, 102001, "001-1"))
        Assert.Equal(102001, cuenta.Insertar("CB2", "Ahorro", "Juan Pérez", 1, 1020, 102001, 102001, "001-2"))
        Dim codigos As DataTable = cuenta.DsRecorrerCodigo(1020).Tables(0)
        Assert.Equal(2, codigos.Rows.Count)
        Dim primera As Long = codigos.Compute("MIN(CODCLIENTECTA)", "")
        Dim segunda As Long = codigos.Compute("MAX(CODCLIENTECTA)", "")

        Dim fila As DataRow = cuenta.DsRecorrerDescripcion(primera, 1020).Tables(0).Rows(0)
        Assert.Equal("CB1", fila("NUMCLIENTECTA"))
        Assert.Equal("Pérez,Juan", fila("NOMBRE"))
        Assert.Equal("Banco Uno", fila("DESBANCO"))
        Assert.Equal("001-1", fila("NUMCTA"))

        Assert.True(cuenta.Modificar(primera, "CB1", "Sueldo", "Ana Pérez", 1, 1020, 102001, 102001, "001-9"))
        fila = cuenta.DsRecorrerDescripcion(primera, 1020).Tables(0).Rows(0)
        Assert.Equal("Ana Pérez", fila("TITULAR"))
        Assert.Equal("001-9", fila("NUMCTA"))

        Assert.True(cuenta.Eliminar(segunda, "CB2", "Ahorro", 1, 1020))
        Assert.Equal(1, cuenta.DsRecorrerCodigo(1020).Tables(0).Rows.Count)
        Assert.Equal(4, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLA WHERE MODULO = 'ClientesCtaBancaria' AND CODEMPRESA = 1020")))
    End Sub

    <Fact>
    Public Sub Insertar_y_Modificar_con_la_maquina_en_otra_cultura()
        Dim cuenta As New SentClienteCtaBancaria.ClienteCtaBancaria
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' ko-KR writes the clock as "2026-12-17 오전 5:48:29", which es-PY does not read back.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ko-KR")
        Try
            Assert.Equal(102201, cuenta.Insertar("CB1", "Sueldo", "Juan Pérez", 1, 1022, 102201, 102201, "001-1"))
            Dim codigo As Long = Valor("SELECT CODCLIENTECTA FROM CLIENTESCTABANCARIA WHERE CODEMPRESA = 1022")
            Assert.True(cuenta.Modificar(codigo, "CB1", "Sueldo", "Ana Pérez", 1, 1022, 102201, 102201, "001-9"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal(Today, CDate(Valor("SELECT FECGRA FROM CLIENTESCTABANCARIA WHERE CODEMPRESA = 1022")).Date)
    End Sub

End Class
