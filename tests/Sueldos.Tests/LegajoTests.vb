Public Class LegajoTests
    <Fact>
    Public Sub NotasDeUnEmpleado()
        Preparar(8001)
        Dim e1 As Long = Empleado(8001, "L1", "ACOSTA"), e2 As Long = Empleado(8001, "L2", "BENITEZ")
        Dim f As Form = Abrir(New Global.Sueldos.Legajo)
        Dim notas As String = "SELECT COUNT(*) FROM LEGAJO WHERE CODEMPLEADO = " & e1
        Pulsar(f, "Volcar2")
        Assert.Equal("Ingrese una observación", Mensajes.Last)
        Ctl(f, "TextBox2").Text = "Llega tarde"
        Pulsar(f, "Volcar2")
        Ctl(f, "TextBox2").Text = "Pidió vacaciones"
        Pulsar(f, "Volcar2")
        Assert.Equal(2, CInt(Valor(notas)))
        Fila(f, "dgLegajo", 0)
        Ctl(f, "TextBox2").Text = "Llegó tarde"
        Pulsar(f, "Volcar2")
        Assert.Equal("Llegó tarde", Valor("SELECT OBSERVACION FROM LEGAJO WHERE CODEMPLEADO = " & e1 & " ORDER BY CODIGO"))
        Fila(f, "dgLegajo", 1)
        Pulsar(f, "Borrar2")
        Assert.Equal(1, CInt(Valor(notas)))
        Pulsar(f, "cmdSiguiente")
        Assert.Equal("L2", Ctl(f, "TextBox1").Text)
        Pulsar(f, "cmdPrimero")
        Assert.Equal("ACOSTA ANA", Ctl(f, "Label2").Text)
        Respuestas("BuscarCodigo") = Sub(b)
                                         Ctl(b, "txtBuscar").Text = "BENI"
                                         Pulsar(b, "cmdAceptar")
                                     End Sub
        Tecla(Ctl(f, "TextBox1"), "*"c)
        Assert.Equal("L2", Ctl(f, "TextBox1").Text)
        Pulsar(f, "cmdReporte")
        Assert.Equal(1, FilasDelInforme())
        ' Eliminar deletes every note of the employee, also after a note was clicked.
        Pulsar(f, "cmdPrimero")
        Ctl(f, "TextBox2").Text = "Vuelve tarde"
        Pulsar(f, "Volcar2")
        Fila(f, "dgLegajo", 0)
        Pulsar(f, "cmdEliminar")
        Assert.Equal(0, CInt(Valor(notas)))
        f.Close()
    End Sub
End Class
