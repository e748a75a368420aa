Public Class HorarioTests
    <Fact>
    Public Sub HorasDeUnEmpleado()
        Preparar(8002)
        Dim e1 As Long = Empleado(8002, "H1", "CABRERA"), e2 As Long = Empleado(8002, "H2", "DUARTE")
        Dim f As Form = Abrir(New Global.Sueldos.Horario)
        Dim entrada As DateTimePicker = CType(Ctl(f, "DateTimePicker1"), DateTimePicker), salida As DateTimePicker = CType(Ctl(f, "DateTimePicker2"), DateTimePicker)
        Pulsar(f, "Volcar2")
        Assert.Equal("Ingrese un Horario de Entrada", Mensajes.Last)
        CType(Ctl(f, "FlatRadioButton2"), RadioButton).Checked = True
        entrada.Checked = True : salida.Checked = True
        Pulsar(f, "Volcar2")
        entrada.Checked = True : salida.Checked = True
        entrada.Value = #1/1/1900 8:00:00 AM#
        Pulsar(f, "Volcar2")
        Assert.Equal("12:00:00 23:59:59|08:00:00 12:00:00|", Horas(e1))
        Fila(f, "dgHorario", 0)
        entrada.Value = #1/1/1900 1:00:00 PM#
        Pulsar(f, "Volcar2")
        Fila(f, "dgHorario", 1)
        Pulsar(f, "Borrar2")
        Assert.Equal("13:00:00 23:59:59|", Horas(e1))
        Pulsar(f, "cmdUltimo")
        Assert.Equal("DUARTE ANA", Ctl(f, "Label2").Text)
        Pulsar(f, "cmdReporte")
        Assert.Equal(1, FilasDelInforme())
        Pulsar(f, "cmdAnterior")
        Pulsar(f, "cmdEliminar")
        Assert.Equal("", Horas(e1))
        f.Close()
    End Sub

    Private Function Horas(ByVal codEmpleado As Long) As String
        Dim texto As String = ""
        For Each r As DataRow In Leer("SELECT CONVERT(VARCHAR(8), ENTRADA, 108), CONVERT(VARCHAR(8), SALIDA, 108) FROM HORARIO WHERE CODEMPLEADO = " & codEmpleado & " ORDER BY CODIGO").Rows
            texto &= r(0) & " " & r(1) & "|"
        Next
        Return texto
    End Function
End Class
