Option Strict Off
Option Explicit On 
Imports SentEmpleado
Imports LaMarvin.Windows.Forms
Imports System.IO
Partial Public Class Empleado
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' VB names are case-insensitive, so this field and the imported SentEmpleado namespace share a
    ''' name. Inside this class, an unqualified SentEmpleado in an expression resolves to the field,
    ''' not to the namespace.
    ''' </summary>
    Dim sentEmpleado As New SentEmpleado.Empleado
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' The tables stay Nothing until they are filled. Reading Rows before then throws.
    ''' </summary>
    Dim dtCodigo As DataTable
    Dim dtDescripcion As DataTable
    Dim dtHijos As DataTable


#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' InitializeComponent has to run after MyBase.New and before any control field is read. Until
    ''' it runs, every WithEvents control below is Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents FlatCheckBox1 As vbWindowsUI.FlatCheckBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox18 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmdReporte As System.Windows.Forms.Button
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents cmdEliminar As System.Windows.Forms.Button
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents cmdModificar As System.Windows.Forms.Button
    Friend WithEvents cmdNuevo As System.Windows.Forms.Button
    Friend WithEvents cmdGrabar As System.Windows.Forms.Button
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdUltimo As System.Windows.Forms.Button
    Friend WithEvents cmdSiguiente As System.Windows.Forms.Button
    Friend WithEvents Tool1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdAnterior As System.Windows.Forms.Button
    Friend WithEvents Fecha5 As Fecha
    Friend WithEvents Fecha2 As Fecha
    Friend WithEvents Fecha4 As Fecha
    Friend WithEvents Fecha3 As Fecha
    Friend WithEvents Fecha1 As Fecha
    Friend WithEvents cmdPrimero As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Components are released only when disposing is True. On the finalizer path (disposing False)
    ''' other managed objects must not be touched. MyBase.Dispose runs in both cases, and runs last.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region


    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' These start as an empty string rather than Nothing, so calling Length or comparing them
    ''' before a path is set does not throw.
    ''' </summary>
    Dim direccionImagen As String = ""
    Dim direccionTemporal As String = ""

    ''' <summary>
    ''' This stays Nothing until a stream is assigned, so any member call before that throws
    ''' NullReferenceException.
    ''' </summary>
    Dim MemoryFile As IO.MemoryStream

    ''' <summary>
    ''' This array is Nothing until it is assigned. Checking Length on it before then throws, so
    ''' test for Nothing first.
    ''' </summary>
    Dim datos() As Byte

    ''' <summary>
    ''' An Integer field defaults to 0 until it is first assigned.
    ''' </summary>
    Dim estadoDetalle As Integer

    Dim linea As Integer
    ''' <summary>
    ''' This holds Nothing until a row is created. Adding it to a table before then fails.
    ''' </summary>
    Dim newRow1 As DataRow
    ''' <summary>
    ''' Being a form-level field, this counter is shared by every method that uses it. A method that
    ''' loops on it and calls another method that also uses it will have its loop position
    ''' overwritten.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' LTRIM strips only leading spaces, so an empty APELLIDO with NOMBRE "Ana" gives "Ana", but
    ''' APELLIDO "Perez" with an empty NOMBRE keeps the trailing space and gives "Perez ". Any
    ''' comparison against this expression has to allow for that space.
    ''' </summary>
    Private busqueda As String = "LTRIM(APELLIDO +' '+NOMBRE)"

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush
        ' A zero-sized client area makes the brush constructor throw; painting is then skipped.
        Try
            br = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        Catch
        Finally
            If Not br Is Nothing Then br.Dispose()
        End Try
    End Sub

    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    Private Sub _Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        PictureBox1.Refresh()
    End Sub

    ''' <summary>
    ''' ElriVo.xml beside the assembly: under configuration/Usuario, the key Empleado holds "1" for
    ''' maximized and EmpleadoColor1/EmpleadoColor2 the colour names. _Closing writes them back.
    ''' </summary>
    Private Sub Configuraciones()
        Dim xdoc As New System.Xml.XmlDocument
        xdoc.Load(IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "ElriVo.xml"))
        Dim child As Xml.XmlNode
        For Each child In xdoc.Item("configuration").Item("Usuario")
            If child.Name = "add" Then
                If child.Attributes.GetNamedItem("key").Value = Me.Name Then
                    If child.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name & "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(child.Attributes.GetNamedItem("value").Value)
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name & "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(child.Attributes.GetNamedItem("value").Value)
                End If
            End If
        Next
    End Sub

    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim archivo As String = IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "ElriVo.xml")
        Dim xdoc As New System.Xml.XmlDocument
        xdoc.Load(archivo)
        Dim child As Xml.XmlNode
        For Each child In xdoc.Item("configuration").Item("Usuario")
            If child.Name = "add" Then
                If child.Attributes.GetNamedItem("key").Value = Me.Name Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        child.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        child.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name & "Color1" Then
                    child.Attributes.GetNamedItem("value").Value = Color1
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name & "Color2" Then
                    child.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        xdoc.Save(archivo)
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so Esc (27) closes the form from any control.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = 27 Then Me.Close()
    End Sub

    Private Sub HabilitarBotones()
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        cmdEliminar.Enabled = True
        cmdBuscar.Enabled = True
        cmdPrimero.Enabled = True
        cmdAnterior.Enabled = True
        cmdSiguiente.Enabled = True
        cmdUltimo.Enabled = True
        cmdReporte.Enabled = True
        LinkLabel1.Enabled = False
    End Sub

    Private Sub DeshabilitarBotones()
        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        cmdEliminar.Enabled = False
        cmdBuscar.Enabled = False
        cmdPrimero.Enabled = False
        cmdAnterior.Enabled = False
        cmdSiguiente.Enabled = False
        cmdUltimo.Enabled = False
        cmdReporte.Enabled = False
        LinkLabel1.Enabled = True
    End Sub

    Private Sub VerificarDatos()
        ' The company's employees are loaded again only after CargarDatos is set.
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = sentEmpleado.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Empties every field; Tag 0 means no employee and no lookup chosen.
    ''' </summary>
    Private Sub Limpiar()
        Dim campo As TextBox
        For Each campo In New TextBox() {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10, TextBox11, TextBox12, TextBox13, _
                                         TextBox14, TextBox15, TextBox16, TextBox17, TextBox18, TextBox19, TextBox20, TextBox21, TextBox22, TextBox23, TextBox24, TextBox25, TextBox26}
            campo.Text = ""
            campo.Tag = 0
        Next
        Dim etiqueta As Label
        For Each etiqueta In New Label() {Label8, Label10, Label12, Label14, Label16, Label21, Label23, Label29, Label31, Label34, Label36, Label40, Label42, Label45, Label73, _
                                          Label51, Label53, Label55, Label57, Label59, Label61, Label63, Label65, Label67, Label69, Label71}
            etiqueta.Text = ""
        Next
        Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha3.ResetText()
        Fecha4.ResetText()
        Fecha5.ResetText()
        FlatCheckBox1.Checked = False
        PictureBox1.Image = Nothing
        PictureBox1.Tag = Nothing
        direccionImagen = ""
        dtHijos.Rows.Clear()
        Panel5.Visible = False
        Panel6.Visible = False
        MostrarDataGrid()
    End Sub

    Private Sub Texto()
        ' The tables must exist before Limpiar, VerificarDatos and AsignarDataBinds clear them.
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        ' The children being edited, numbered from 1 by Lin; Grabar sends them with the employee.
        dtHijos = New DataTable("HIJOS")
        dtHijos.Columns.Add("Lin", GetType(Integer))
        dtHijos.Columns.Add("NOMBRE", GetType(String))
        dtHijos.Columns.Add("CODSEXO", GetType(Decimal))
        dtHijos.Columns.Add("SEXO", GetType(String))
        dtHijos.Columns.Add("FECHANACIMIENTO", GetType(String))
        Tool1.SetToolTip(cmdNuevo, "Crea un registro nuevo")
        Tool1.SetToolTip(cmdModificar, "Modifica un registro")
        Tool1.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        Tool1.SetToolTip(cmdCancelar, "Cancela la acción actual")
        Tool1.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(cmdBuscar, "Busca registros")
        Tool1.SetToolTip(cmdReporte, "Lista los empleados")
        AddHandler KeyPress, AddressOf Salir
    End Sub

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Texto()
        Limpiar()
        Configuraciones()
        HabilitarBotones()
        VerificarDatos()
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub

    Private Sub cmdReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        infEmpleado()
    End Sub

    Private Sub cmdImagen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImagen.Click
        MostrarPanel(Panel0)
    End Sub

    Private Sub cmdGenerales_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGenerales.Click
        MostrarPanel(Panel1)
    End Sub

    Private Sub cmdEmpresa_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEmpresa.Click
        MostrarPanel(Panel2)
    End Sub

    Private Sub cmdIPS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIPS.Click
        MostrarPanel(Panel3)
    End Sub

    Private Sub cmdHijos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHijos.Click
        MostrarPanel(Panel4)
    End Sub

    ' Shows the panel of the button pressed and hides the other four.
    Private Sub MostrarPanel(ByVal panel As Panel)
        Panel0.Visible = panel Is Panel0
        Panel1.Visible = panel Is Panel1
        Panel2.Visible = panel Is Panel2
        Panel3.Visible = panel Is Panel3
        Panel4.Visible = panel Is Panel4
    End Sub

    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        MostrarPanel(Panel1)
        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' The code stays as it is. The photo shown is written to a temporary file, which Grabar sends
    ''' again unless another photo is chosen, because SentEmpleado clears the photo for an empty path.
    ''' </summary>
    Private Sub Modificar()
        DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        TextBox1.ReadOnly = True
        Panel6.Visible = False
        direccionImagen = ""
        If Not PictureBox1.Image Is Nothing Then
            direccionTemporal = Path.GetTempFileName()
            File.WriteAllBytes(direccionTemporal, datos)
            direccionImagen = direccionTemporal
        End If
        TextBox2.Focus()
    End Sub

    ''' <summary>
    ''' Shows the photo; while editing, the file chosen there becomes the one Grabar stores.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Dim elegida As String = ""
        Imagenes.MostrarImagen(TopLeftColor.Color, BottomRightColor.Color, "Código", "Empleado", TextBox1.Text, LTrim(TextBox3.Text & " " & TextBox2.Text), PictureBox1.Image, elegida)
        If elegida <> "" And cmdGrabar.Enabled Then
            direccionImagen = elegida
            datos = File.ReadAllBytes(elegida)
            MemoryFile = New MemoryStream(datos)
            PictureBox1.Image = Image.FromStream(MemoryFile)
        End If
    End Sub

    ' The list of the company's employees.
    Private Sub infEmpleado()
        Ver = New VerInformes
        reporte = New Reportes.infEmpleado
        reporte.SetDataSource(informe.infEmpleado())
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

End Class
