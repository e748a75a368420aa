Imports System.Reflection

''' <summary>
''' The Empleado screen as its user drives it: Principal's globals set as a host sets them, the
''' form shown, its fields typed (each closed with Enter), its buttons clicked, its dialogs answered
''' from a timer (message box texts are kept in mensajes), and the result read back.
''' </summary>
Public Class EmpleadoTests
    Implements IDisposable

    Private mensajes As New List(Of String)
    Private WithEvents reloj As New Timer With {.Interval = 100}
    Private f As Sueldos.Empleado
    Private foto As String = IO.Path.Combine(IO.Path.GetTempPath(), "empleado9.jpg")
    Private buscado As String

    ' The lookups the screen asks for are the database's own rows (BD/sql/04_rrhh.sql): number 1 in
    ' each (SOLTERO, MASCULINO, MENSUAL ...), 2 for FEMENINO and QUINCENAL, 3 for UNIVERSITARIO.
    Public Sub New()
        Using b As New Bitmap(40, 30)
            Graphics.FromImage(b).Clear(Color.Red)
            b.Save(foto, Imaging.ImageFormat.Jpeg)
        End Using
        reloj.Start()
    End Sub

    ' Company emp starts empty, with its collector 91; the form opens on it.
    Private Sub Abrir(ByVal emp As Long)
        Leer("DELETE FROM HIJOS WHERE CODEMPRESA = " & emp & " DELETE FROM EMPLEADO WHERE CODEMPRESA = " & emp & " DELETE FROM COBRADOR WHERE CODEMPRESA = " & emp &
             " INSERT INTO COBRADOR(CODCOBRADOR, NUMCOBRADOR, DESCOBRADOR, CODEMPRESA) VALUES(" & emp & ", '91', 'COBRADOR UNO', " & emp & ")")
        RRHH.Principal.EmpCodigo = emp
        RRHH.Principal.UsuCodigo = 1
    End Sub

    Private Sub Mostrar()
        f = New Sueldos.Empleado
        f.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        reloj.Dispose()
        If Not f Is Nothing Then f.Close()
    End Sub

    Private Function Ctl(ByVal nombre As String) As Control
        Return f.Controls.Find(nombre, True)(0)
    End Function

    Private Shared Function Miembro(ByVal o As Object, ByVal nombre As String) As Object
        Dim p As PropertyInfo = o.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If Not p Is Nothing Then Return p.GetValue(o, Nothing)
        Return o.GetType().GetField(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Private Shared Sub Invocar(ByVal c As Control, ByVal metodo As String, ByVal e As EventArgs)
        c.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
        Application.DoEvents()
    End Sub

    Private Sub Pulsar(ByVal nombre As String)
        Dim c As Control = Ctl(nombre)
        Assert.True(c.Enabled And c.Visible, nombre & " cannot be clicked")
        Invocar(c, "OnClick", EventArgs.Empty)
    End Sub

    ' Types texto into the field and presses Enter, which moves on as the screen does.
    Private Sub Escribir(ByVal nombre As String, ByVal texto As String)
        Dim c As Control = Ctl(nombre)
        Assert.True(c.Focus(), nombre & " takes no focus")
        c.Text = texto
        Invocar(c, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
    End Sub

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        For Each d As Form In New ArrayList(Application.OpenForms)
            If Not d.Visible Then Continue For
            Select Case d.GetType().Name
                Case "MessageBoxForm"
                    mensajes.Add(CStr(d.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(d)))
                    d.Close()
                Case "frmMensaje"
                    d.DialogResult = DialogResult.Yes
                Case "frmImagen"
                    CType(Miembro(d, "TextBox1"), TextBox).Text = foto
                    d.DialogResult = DialogResult.OK
                Case "BuscarCodigo"
                    Dim grilla As DataGrid = Miembro(d, "dgBusqueda")
                    Dim filas As DataTable = grilla.DataSource
                    For i As Integer = 0 To filas.Rows.Count - 1
                        If filas.Rows(i)("NUMERO") = buscado Then d.BindingContext(filas).Position = i
                    Next
                    CType(Miembro(d, "cmdAceptar"), Button).PerformClick()
            End Select
        Next
    End Sub

    <Fact>
    Public Sub Un_empleado_nuevo_con_dos_hijos_y_su_foto_se_graba_y_se_vuelve_a_mostrar()
        Abrir(9001)
        Mostrar()
        Pulsar("cmdNuevo")
        For Each campo As String() In {({"TextBox1", "E1"}), ({"TextBox2", "JUAN"}), ({"TextBox3", "PEREZ"}), ({"TextBox19", "NUEVO"}),
                                       ({"TextBox4", "1234567"}), ({"TextBox5", "021555"}), ({"TextBox25", "PALMA 1"}), ({"Fecha1", "15/03/1990"}), ({"Fecha2", "01/02/2020"}),
                                       ({"TextBox7", "1"}), ({"TextBox8", "1"}), ({"TextBox9", "1"}), ({"TextBox11", "1"})}
            Escribir(campo(0), campo(1))
        Next
        ' "*" opens the search of the field's table (one with no company).
        buscado = "3"
        Assert.True(Ctl("TextBox10").Focus())
        Invocar(Ctl("TextBox10"), "OnKeyPress", New KeyPressEventArgs("*"c))
        Assert.Equal("3 UNIVERSITARIO", Ctl("TextBox10").Text & " " & Ctl("Label14").Text)
        Pulsar("cmdEmpresa")
        For Each campo As String() In {({"TextBox12", "1"}), ({"TextBox13", "1"}), ({"TextBox15", "1"}), ({"TextBox16", "1"}), ({"TextBox17", "1"}), ({"TextBox18", "2"}), ({"TextBox21", "91"})}
            Escribir(campo(0), campo(1))
        Next
        Pulsar("cmdIPS")
        Escribir("Fecha4", "01/03/2020")
        Escribir("TextBox14", "IPS9")
        Pulsar("cmdHijos")
        Dim enlace As LinkLabel = Ctl("LinkLabel1")
        Invocar(enlace, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(enlace.Links(0)))
        For Each hijo As String() In {({"ANA", "2", "10/05/2015"}), ({"LUIS", "1", "20/06/2018"})}
            Escribir("TextBox24", hijo(0))
            Escribir("TextBox23", hijo(1))
            Escribir("Fecha5", hijo(2))
            Pulsar("Actualizar")
        Next
        Assert.Equal(2, CType(Ctl("dgHijos"), DataGrid).BindingContext(CType(Ctl("dgHijos"), DataGrid).DataSource).Count)
        Pulsar("cmdImagen")
        Pulsar("PictureBox1")
        Pulsar("cmdGrabar")

        Assert.Equal({"Registro guardado correctamente"}, mensajes.ToArray())
        Dim e As DataRow = Leer("SELECT CODEMPLEADO, NUMEMPLEADO, APELLIDO, CONVERT(VARCHAR(10), FECHANACIMIENTO, 103) AS NACIMIENTO, CODCIVIL, CODNIVEL, CODLIQUIDACION, CODCOBRADOR, " &
                                "NUMEROIPS, CONVERT(VARCHAR(10), FECHAINGRESOIPS, 103) AS IPS, CANTIDADHIJOS, DATALENGTH(FOTO) AS FOTO FROM EMPLEADO WHERE CODEMPRESA = 9001").Rows(0)
        Assert.Equal("E1 PEREZ 15/03/1990 IPS9 01/03/2020", String.Join(" ", e("NUMEMPLEADO"), e("APELLIDO"), e("NACIMIENTO"), e("NUMEROIPS"), e("IPS")))
        Assert.Equal({1D, 3D, 2D, 9001D, 2D}, {CDec(e("CODCIVIL")), CDec(e("CODNIVEL")), CDec(e("CODLIQUIDACION")), CDec(e("CODCOBRADOR")), CDec(e("CANTIDADHIJOS"))})
        Assert.Equal(New IO.FileInfo(foto).Length, CLng(e("FOTO")))
        Dim hijos As DataTable = Leer("SELECT NOMBRE, CODSEXO, CONVERT(VARCHAR(10), FECHANACIMIENTO, 103) AS NACIMIENTO FROM HIJOS WHERE CODEMPLEADO = " & e("CODEMPLEADO") & " ORDER BY NOMBRE")
        Assert.Equal(2, hijos.Rows.Count)
        Assert.Equal("ANA 2 10/05/2015", String.Join(" ", hijos.Rows(0)("NOMBRE"), CLng(hijos.Rows(0)("CODSEXO")), hijos.Rows(0)("NACIMIENTO")))

        ' The screen shows the saved employee again, read from the database.
        Assert.Equal("E1 JUAN SOLTERO QUINCENAL COBRADOR UNO 2", String.Join(" ", Ctl("TextBox1").Text, Ctl("TextBox2").Text, Ctl("Label8").Text, Ctl("Label36").Text, Ctl("Label42").Text, Ctl("Label71").Text))
        Assert.NotNull(CType(Ctl("PictureBox1"), PictureBox).Image)
        Assert.False(Ctl("cmdGrabar").Enabled)
    End Sub

    <Fact>
    Public Sub Navegar_buscar_modificar_listar_rechazar_y_eliminar()
        Abrir(9002)
        Dim sent As New SentEmpleado.Empleado
        Dim hijos As New DataTable
        hijos.Columns.Add("NOMBRE")
        hijos.Columns.Add("CODSEXO")
        hijos.Columns.Add("FECHANACIMIENTO")
        hijos.Rows.Add("MARIA", "2", "01/01/2010")
        Dim c() As String = {"1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1"}
        Assert.True(sent.Insertar("A1", "ANA", "GOMEZ", "", "111", "", "", "15/03/1990", "01/02/2020", "", c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7), c(8), c(9), c(10), "", "", 0, "0", "0", "0", "", hijos, 1, 9002, foto))
        Assert.True(sent.Insertar("A2", "BETO", "ROJAS", "", "222", "", "", "20/04/1985", "01/02/2021", "", c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7), c(8), c(9), c(10), "", "", 0, "0", "0", "0", "", hijos.Clone(), 1, 9002))
        Mostrar()
        Dim visto As New List(Of String)
        For Each boton As String In {"", "cmdUltimo", "cmdAnterior", "cmdSiguiente", "cmdPrimero"}
            If boton <> "" Then Pulsar(boton)
            visto.Add(Ctl("TextBox1").Text & " " & Ctl("Label51").Text & " " & Ctl("TextBox22").Text)
        Next
        Assert.Equal({"A1 111 1", "A2 222 0", "A1 111 1", "A2 222 0", "A1 111 1"}, visto.ToArray())

        ' A change keeps the photo and the child.
        Pulsar("cmdModificar")
        Escribir("TextBox5", "555")
        Escribir("Fecha3", "31/12/2024")
        Pulsar("cmdIPS")
        Escribir("Fecha4", "01/01/2021")
        Escribir("TextBox14", "IPS2")
        Pulsar("cmdGrabar")
        Dim a1 As DataRow = Leer("SELECT TELEFONO, CONVERT(VARCHAR(10), FECHASALIDA, 103) AS SALIDA, CONVERT(VARCHAR(10), FECHAINGRESOIPS, 103) AS IPS, NUMEROIPS, DATALENGTH(FOTO) AS FOTO, " &
                                 "(SELECT COUNT(*) FROM HIJOS H WHERE H.CODEMPLEADO = E.CODEMPLEADO) AS HIJOS FROM EMPLEADO E WHERE NUMEMPLEADO = 'A1' AND CODEMPRESA = 9002").Rows(0)
        Assert.Equal("555 31/12/2024 01/01/2021 IPS2 " & New IO.FileInfo(foto).Length & " 1", String.Join(" ", a1("TELEFONO"), a1("SALIDA"), a1("IPS"), a1("NUMEROIPS"), a1("FOTO"), a1("HIJOS")))

        buscado = "A2"
        Pulsar("cmdBuscar")
        Assert.Equal("A2 ROJAS", Ctl("TextBox1").Text & " " & Ctl("TextBox3").Text)

        Pulsar("cmdReporte")
        Dim grilla As DataGridView = CType(Miembro(RRHH.Principal.Ver, "MyCrystalReportViewer1"), Control).Controls(0)
        Assert.Equal(2, grilla.Rows.Count)
        RRHH.Principal.Ver.Close()

        ' A save without the DNI is refused on the panel that holds it.
        Pulsar("cmdNuevo")
        Escribir("TextBox1", "A3")
        Escribir("TextBox2", "CARLOS")
        Escribir("TextBox3", "DIAZ")
        Pulsar("cmdGrabar")
        Assert.Contains("Ingrese un DNI", mensajes)
        Assert.True(Ctl("Panel1").Visible)
        Pulsar("cmdCancelar")

        Pulsar("cmdPrimero")
        Pulsar("cmdEliminar")
        Assert.Equal({"Registro Modificado", "Ingrese un DNI", "Registro Eliminado"}, mensajes.ToArray())
        Assert.Equal("A2", Valor("SELECT NUMEMPLEADO FROM EMPLEADO WHERE CODEMPRESA = 9002"))
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM HIJOS WHERE CODEMPRESA = 9002")))
    End Sub

End Class
