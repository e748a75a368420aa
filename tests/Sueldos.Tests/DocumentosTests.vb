Public Class DocumentosTests
    <Fact>
    Public Sub DocumentosDeUnEmpleado()
        Preparar(8006)
        Dim e1 As Long = Empleado(8006, "D1", "ESPINOLA"), e2 As Long = Empleado(8006, "D2", "FARIÑA")
        Dim imagen As String = IO.Path.Combine(IO.Path.GetTempPath(), "sueldos-prueba.png")
        Using b As New Bitmap(8, 8)
            b.Save(imagen, Imaging.ImageFormat.Png)
        End Using
        Dim f As Form = Abrir(New Global.Sueldos.Documentos)
        Pulsar(f, "Volcar2")
        Assert.Equal("Ingrese una descripción", Mensajes.Last)
        Respuestas("frmImagen") = Sub(v)
                                      v.Controls.OfType(Of TextBox).First.Text = imagen
                                      v.AcceptButton.PerformClick()
                                  End Sub
        Pulsar(f, "PictureBox1")
        Respuestas("Texto") = Sub(t)
                                  Ctl(t, "RichTextBox1").Text = "Contrato firmado"
                                  t.Menu.MenuItems(0).MenuItems(1).PerformClick()
                                  t.Close()
                              End Sub
        Pulsar(f, "TextBox3")
        Ctl(f, "TextBox2").Text = "Contrato"
        Pulsar(f, "Volcar2")
        Ctl(f, "TextBox2").Text = "Cédula"
        Pulsar(f, "Volcar2")
        Fila(f, "dgDocumento", 0)
        Ctl(f, "TextBox2").Text = "Contrato de trabajo"
        Pulsar(f, "Volcar2")
        Fila(f, "dgDocumento", 1)
        Pulsar(f, "Borrar2")
        Dim filas As DataTable = Leer("SELECT DESCRIPCION, IMAGEN, ARCHIVO FROM DOCUMENTO WHERE CODEMPLEADO = " & e1)
        Assert.Equal(1, filas.Rows.Count)
        Assert.Equal("Contrato de trabajo", filas.Rows(0)("DESCRIPCION"))
        Assert.IsType(Of Byte())(filas.Rows(0)("IMAGEN"))
        Assert.Contains("Contrato firmado", Text.Encoding.ASCII.GetString(CType(filas.Rows(0)("ARCHIVO"), Byte())))
        Pulsar(f, "cmdSiguiente")
        Assert.Equal("D2", Ctl(f, "TextBox1").Text)
        Pulsar(f, "cmdReporte")
        Assert.Equal(1, FilasDelInforme())
        ' Eliminar deletes every document of the employee, also after a document was clicked.
        Pulsar(f, "cmdPrimero")
        Ctl(f, "TextBox2").Text = "Cédula"
        Pulsar(f, "Volcar2")
        Fila(f, "dgDocumento", 0)
        Pulsar(f, "cmdEliminar")
        Assert.Equal(0, Leer("SELECT * FROM DOCUMENTO WHERE CODEMPLEADO = " & e1).Rows.Count)
        f.Close()
    End Sub
End Class
