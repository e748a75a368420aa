Public Class DiasHabilesMesTests
    <Fact>
    Public Sub DiasPorMes()
        Preparar(8003)
        Ejecutar("DELETE FROM DIASHABILESPORMES WHERE CODEMPRESA = 8013")
        Ejecutar("INSERT INTO DIASHABILESPORMES(ANUAL, MES, CODDIAS, CODEMPRESA) VALUES(2026, 1, 5, 8013)")
        Dim f As Form = Abrir(New Global.Sueldos.DiasHabilesMes)
        Dim anual As NumericUpDown = CType(Ctl(f, "NumericUpDown1"), NumericUpDown), mes As NumericUpDown = CType(Ctl(f, "NumericUpDown2"), NumericUpDown), dias As NumericUpDown = CType(Ctl(f, "NumericUpDown3"), NumericUpDown)
        For Each m As Integer In {1, 2, 1}
            Pulsar(f, "cmdNuevo")
            anual.Value = 2026 : mes.Value = m : dias.Value = 20 + m
            Pulsar(f, "cmdGrabar")
        Next
        Assert.Equal("Ya existe un registro para este año y para este mes", Mensajes.Last)
        Pulsar(f, "cmdCancelar")
        Pulsar(f, "cmdPrimero")
        Pulsar(f, "cmdSiguiente")
        Assert.Equal("2026 2 22", anual.Value & " " & mes.Value & " " & dias.Value)
        Pulsar(f, "cmdModificar")
        dias.Value = 19
        Pulsar(f, "cmdGrabar")
        Respuestas("BuscarCodigo") = Sub(b)
                                         Ctl(b, "txtBuscar").Text = "2026/2 "
                                         Pulsar(b, "cmdAceptar")
                                     End Sub
        Pulsar(f, "cmdPrimero")
        Pulsar(f, "cmdBuscar")
        Assert.Equal("2 19", mes.Value & " " & dias.Value)
        Pulsar(f, "cmdAnterior")
        Assert.Equal("ENERO", Ctl(f, "Label4").Text)
        Pulsar(f, "cmdEliminar")
        Assert.Equal("2:19|", Meses(8003))
        Assert.Equal("1:5|", Meses(8013))
        Pulsar(f, "cmdReporte")
        Assert.Equal(1, FilasDelInforme())
        CType(Ctl(f, "TopLeftColor"), LaMarvin.Windows.Forms.ColorPicker).Color = Color.Red
        f.Close()
        Dim xml As New Xml.XmlDocument
        xml.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElriVo.xml"))
        Assert.Equal("Red", xml.SelectSingleNode("//add[@key='DiasHabilesMesColor1']/@value").Value)
    End Sub

    Private Function Meses(ByVal emp As Long) As String
        Dim texto As String = ""
        For Each r As DataRow In Leer("SELECT MES, CODDIAS FROM DIASHABILESPORMES WHERE CODEMPRESA = " & emp & " ORDER BY MES").Rows
            texto &= r(0) & ":" & r(1) & "|"
        Next
        Return texto
    End Function
End Class
