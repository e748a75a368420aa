Public Class EscalaVacacionesTests
    <Fact>
    Public Sub EscalaDeDias()
        Preparar(8004)
        Dim f As Form = Abrir(New Global.Sueldos.EscalaVacaciones)
        Dim desde As NumericUpDown = CType(Ctl(f, "NumericUpDown1"), NumericUpDown), hasta As NumericUpDown = CType(Ctl(f, "NumericUpDown2"), NumericUpDown), dias As NumericUpDown = CType(Ctl(f, "NumericUpDown3"), NumericUpDown)
        Pulsar(f, "cmdNuevo")
        desde.Value = 5 : hasta.Value = 1 : dias.Value = 12
        Pulsar(f, "cmdGrabar")
        Assert.Equal("El hasta debe ser mayor al desde", Mensajes.Last)
        desde.Value = 1 : hasta.Value = 5
        Pulsar(f, "cmdGrabar")
        Pulsar(f, "cmdNuevo")
        desde.Value = 6 : hasta.Value = 10 : dias.Value = 18
        Pulsar(f, "cmdGrabar")
        Pulsar(f, "cmdPrimero")
        Assert.Equal("1 5 12 Años", desde.Value & " " & hasta.Value & " " & dias.Value & " " & Ctl(f, "Label5").Text)
        Pulsar(f, "cmdSiguiente")
        Pulsar(f, "cmdModificar")
        dias.Value = 20
        Pulsar(f, "cmdGrabar")
        Assert.Equal("1-5:12|6-10:20|", Escala())
        Pulsar(f, "cmdUltimo")
        Pulsar(f, "cmdEliminar")
        Assert.Equal("1-5:12|", Escala())
        Pulsar(f, "cmdReporte")
        Assert.Equal(1, FilasDelInforme())
        f.Close()
    End Sub

    Private Function Escala() As String
        Dim texto As String = ""
        For Each r As DataRow In Leer("SELECT DESDE, HASTA, CANTIDADDIAS FROM ESCALAVACACIONES WHERE CODEMPRESA = 8004 ORDER BY DESDE").Rows
            texto &= r(0) & "-" & r(1) & ":" & r(2) & "|"
        Next
        Return texto
    End Function
End Class
