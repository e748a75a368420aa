Public Class SalariosMinimosTests
    <Fact>
    Public Sub SalarioPorPeriodo()
        Preparar(8005)
        Ejecutar("INSERT INTO MONEDA(CODMONEDA, NUMMONEDA, DESMONEDA, DECIMALES, CODEMPRESA) SELECT ISNULL(MAX(CODMONEDA), 0) + 1, 'GS', 'GUARANIES', 0, 8005 FROM MONEDA")
        Respuestas("BuscarCodigo") = Sub(b) Pulsar(b, "cmdAceptar")
        Dim f As Form = Abrir(New Global.Sueldos.SalariosMinimos)
        Dim importe As Control = Ctl(f, "TxtMoneda1"), moneda As Control = Ctl(f, "TextBox1")
        For Each anio As Integer In {2026, 2027}
            Pulsar(f, "cmdNuevo")
            Ctl(f, "Fecha1").Text = "01/01/" & anio
            Ctl(f, "Fecha2").Text = "31/12/2025"
            Pulsar(f, "cmdGrabar")
            Assert.Equal("La fecha hasta debe ser mayor", Mensajes.Last)
            Ctl(f, "Fecha2").Text = "31/12/" & anio
            Tecla(moneda, "*"c)
            importe.Text = (anio - 2025) & ".550.307"
            Pulsar(f, "cmdGrabar")
        Next
        Pulsar(f, "cmdPrimero")
        Assert.Equal("01/01/2026 GUARANIES 1.550.307", Ctl(f, "Fecha1").Text & " " & Ctl(f, "Label4").Text & " " & importe.Text)
        Pulsar(f, "cmdSiguiente")
        Pulsar(f, "cmdModificar")
        ' Typed into the amount box, which formats it on leaving for Grabar.
        Assert.True(importe.Focus())
        importe.Text = "2600000"
        Assert.True(Ctl(f, "cmdGrabar").Focus(), "the amount box keeps the focus")
        Pulsar(f, "cmdGrabar")
        Assert.Equal("01/01/2026:1550307|01/01/2027:2600000|", Salarios())
        Pulsar(f, "cmdBuscar")
        Assert.Equal("01/01/2026", Ctl(f, "Fecha1").Text)
        Pulsar(f, "cmdEliminar")
        Assert.Equal("01/01/2027:2600000|", Salarios())
        Pulsar(f, "cmdReporte")
        Assert.Equal(1, FilasDelInforme())
        f.Close()
    End Sub

    Private Function Salarios() As String
        Dim texto As String = ""
        For Each r As DataRow In Leer("SELECT CONVERT(VARCHAR(10), FECHADESDE, 103), IMPORTE FROM SALARIOSMINIMOS WHERE CODEMPRESA = 8005 ORDER BY FECHADESDE").Rows
            texto &= r(0) & ":" & CLng(r(1)) & "|"
        Next
        Return texto
    End Function
End Class
