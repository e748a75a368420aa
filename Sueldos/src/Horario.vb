' A Windows form for keeping the entry and exit time lines of one employee at a time. Employees
' are chosen from the current company's list, by search or by code, and their saved lines appear
' in a grid where they can be added, changed, deleted or printed. The form holds its state in
' control tags: TextBox1.Tag carries the employee key, and DateTimePicker1.Tag carries the code of
' the selected line, where 0 means a new line. CargarHorario rebuilds the grid table from the data
' layer after every change. Window state and the gradient colours are read from an XML settings
' file on load and written back on close.
Imports System.ComponentModel
Imports MSComctlLib
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports Reportes

Public Class Horario
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Data-access object behind every read, insert, update and delete on this form.
    ''' </summary>
    Dim sentHorario As New SentHorario.Horario
    ''' <summary>
    ''' True until the employee list has been fetched once; VerificarDatos clears it so later
    ''' navigation reuses dtCodigo.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' Employee list for the current company, navigated through BindingContext; it is created empty
    ''' in Texto so that VerificarDatos can clear it before the first fetch.
    ''' </summary>
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Grid source rebuilt by CargarHorario; its columns come from MakeTableHorario.
    ''' </summary>
    Dim dtHorario As DataTable
    ''' <summary>
    ''' Colour names saved by _Closing under the keys Name &amp; "Color1" and Name &amp; "Color2".
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        'Refresh the Form when the Color is Changed to Reflect the Change.
        Me.Refresh()
        ' Kept as names so _Closing can store them, and so Configuraciones can turn them back into
        ' colours with Color.FromName.
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The empty Catch absorbs the exception the gradient brush constructor raises when the
        ' client area has zero width or height, as happens when the form is minimised.
        Try
            'Create a Gradient Brush and Fill the Form's Background.
            Using GradBrush As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
                e.Graphics.FillRectangle(GradBrush, Me.ClientRectangle)
            End Using
        Catch
            'Catch any exceptions...
        End Try
    End Sub
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Repaints so the diagonal gradient is stretched over the new client size instead of only
        ' the newly exposed area.
        Me.Refresh()
    End Sub

#Region "Funciones Generales"
    ''' <summary>
    ''' Reads ElriVo.xml beside the assembly, which must exist; under configuration/Usuario an
    ''' "add" keyed by the form Name holds "1" for maximized, and keys Name &amp; "Color1" /
    ''' "Color2" hold colour names for Color.FromName.
    ''' </summary>
    Private Sub Configuraciones()
        Dim thisAssembly As System.Reflection.Assembly
        thisAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim assemblyFolder As String = thisAssembly.Location
        Dim fileXML As New FileInfo(Path.GetDirectoryName(assemblyFolder) + "\ElriVo.xml")
        Dim objNode As XmlNode
        Dim objXML As New XmlDocument
        objXML.Load(fileXML.FullName)
        ' Only "add" nodes whose key matches are applied; a key missing from the file leaves that
        ' setting at its designer value.
        For Each objNode In objXML("configuration")("Usuario")
            If objNode.Name = "add" Then
                If objNode.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    If objNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If objNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color1" Then
                    TopLeftColor.Color = System.Drawing.Color.FromName(objNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If objNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color2" Then
                    BottomRightColor.Color = System.Drawing.Color.FromName(objNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors Configuraciones. It only overwrites the values of "add" nodes that already exist,
    ''' and creates none, then rewrites the whole file.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim thisAssembly As System.Reflection.Assembly
        thisAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim assemblyFolder As String = thisAssembly.Location
        Dim fileXML As New FileInfo(Path.GetDirectoryName(assemblyFolder) + "\ElriVo.xml")
        Dim objNode As XmlNode
        Dim objXML As New XmlDocument
        objXML.Load(fileXML.FullName)
        For Each objNode In objXML("configuration")("Usuario")
            If objNode.Name = "add" Then
                If objNode.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        objNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        objNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If objNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color1" Then
                    objNode.Attributes.GetNamedItem("value").Value = Color1
                End If
                If objNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color2" Then
                    objNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        objXML.Save(fileXML.FullName)
    End Sub
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' 27 is the Escape character. Texto attaches this handler to the form's KeyPress.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Fetches the company's employees on the first call only and binds the current one, which also
    ''' loads that employee's lines. Every navigation routine calls it first so that dtCodigo is
    ''' filled before its position is moved.
    ''' </summary>
    Private Sub VerificarDatos()

        If CargarDatos = True Then
            dtCodigo.Rows.Clear()
            dtCodigo = sentHorario.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub
    Private Sub Limpiar()
        ' Tags reset to 0 mean no employee and no selected line.
        TextBox1.Tag = 0 : TextBox1.Text = "" : DateTimePicker1.Tag = 0 : Label2.Text = ""
        FlatRadioButton1.Checked = True
        ' The pickers are checked while the default times are set and then unchecked. Unchecked
        ' marks "no time entered", which AgregarHorario refuses to save and which Fuente shows
        ' struck out.
        DateTimePicker1.Checked = True : DateTimePicker2.Checked = True
        DateTimePicker1.Value = "01/01/1900 00:00:00" : DateTimePicker2.Value = "01/01/1900 12:00:00"
        DateTimePicker1.Checked = False : DateTimePicker2.Checked = False
        Call Fuente()
    End Sub
    Private Sub Texto()
        ' dtCodigo and dtHorario must exist before VerificarDatos and CargarHorario clear them, so
        ' _Load calls this before VerificarDatos.
        dtCodigo = New DataTable("CODIGO")
        Call MakeTableHorario()
        Label1.Text = "Empleado"
        Label3.Text = "Entrada"
        Label4.Text = "Salida"
        GroupBox1.Text = "Tipo"
        FlatRadioButton1.Text = "AM"
        FlatRadioButton2.Text = "PM"
        FlatRadioButton3.Text = "AM/PM"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscar.Text = "&Buscar"
        cmdPrimero.Text = "&Primero" : cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente" : cmdUltimo.Text = "&Ultimo"
        Tool1.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(cmdBuscar, "Busca registros")
        Tool1.SetToolTip(cmdReporte, "Haga clik derecho para seleccionar el tipo de informe")
        ' Attached in code rather than with Handles, so Escape closes the form only once Texto has
        ' run.
        AddHandler KeyPress, AddressOf Salir
    End Sub

#End Region

#Region "Eventos de Controles"
    ''' <summary>
    ''' Order matters here: the tables are created in Texto before VerificarDatos loads data, and
    ''' the saved settings are applied before the first employee is shown.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        Call Texto()
        Call Configuraciones()
        VerificarDatos()
    End Sub
    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Call Eliminar()
    End Sub
    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Call Primero()
    End Sub
    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Call Anterior()
    End Sub
    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Call Siguiente()
    End Sub
    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Call Ultimo()
    End Sub
    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Call Buscar()
    End Sub
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        Call infHorario()
    End Sub
    Dim tipo As Integer
    ''' <summary>
    ''' A right click asks which report to print. An answer of "2" sets tipo to 1, meaning this
    ''' employee only. Any other answer, including a cancelled box that returns an empty string,
    ''' sets tipo to 0, meaning all employees. The value stays in force for later left-click prints.
    ''' </summary>
    Private Sub cmdReporte_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdReporte.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim rp1 As String = InputBox("Ingrese el tipo de reporte" & vbCrLf & "1 De todos los Empleados" & vbCrLf & "2 Sólo de este Empleado")
            If rp1 = CStr(2) Then tipo = 1 Else tipo = 0
        End If
    End Sub
    Private Sub Volcar2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Volcar2.Click
        Call AgregarHorario()
    End Sub
    Private Sub Borrar2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Borrar2.Click
        Call EliminarHorario()
    End Sub

#End Region

#Region "Rutinas del Programador"
    Private Sub Eliminar()
        ' Nothing is deleted when the grid is empty or when no employee is loaded (Tag 0).
        ' Whatever the outcome, the entry fields are reset to the new-line state at the end.
        If dtHorario.Rows.Count = 0 Then Exit Sub
        If Val(TextBox1.Tag) <> 0 Then
            Dim formulario As New frmMensaje
            formulario.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            formulario.ShowDialog()
            If formulario.DialogResult = Windows.Forms.DialogResult.Yes Then
                ' Deletes by employee key plus the code of the currently selected line; the grid
                ' is reloaded only on success.
                If sentHorario.Eliminar(Val(TextBox1.Tag), Val(DateTimePicker1.Tag)) Then
                    Call Mensaje("Registros Eliminados")
                    CargarHorario()
                Else
                    Call Mensaje("Registro no fue Eliminado")
                End If
            End If
            formulario.Dispose()
        End If
        AgregarNuevosHorarios()
    End Sub
    Private Sub Primero()
        VerificarDatos()
        ' The binding manager keeps Position within 0 to Count-1, so Anterior on the first row and
        ' Siguiente on the last row stay where they are.
        BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub
    Private Sub Anterior()
        VerificarDatos()
        BindingContext(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub
    Private Sub Siguiente()
        VerificarDatos()
        BindingContext(dtCodigo).Position += 1
        AsignarDataBinds()
    End Sub
    Private Sub Ultimo()
        VerificarDatos()
        BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub
    Private Sub Buscar()
        ' Opens the shared table-search dialog over EMPLEADO. A nonzero Campo_clave_tablas
        ' afterwards is taken as the chosen employee key.
        Buscar_Tabla("EMPLEADO", "APELLIDO", "CODEMPLEADO", "NUMEMPLEADO", "Buscar Empleado", "", "", "", "NOMBRE", "Nombre", "DOCUMENTOIDENTIDAD", "DNI", "NUMEROIPS", "Número IPS", "", "")
        If Campo_clave_tablas <> 0 Then
            TextBox1.Tag = Campo_clave_tablas
            AsignarDataBindsBuscar(Campo_clave_tablas)
        End If
    End Sub
    Private Sub LimpiarDatabinds()
        TextBox1.DataBindings.Clear()
        Label2.DataBindings.Clear()
        DateTimePicker1.DataBindings.Clear()
        DateTimePicker2.DataBindings.Clear()
        ' Fuente is re-run after the bindings change, so the pickers' strike-out state matches
        ' their Checked flag.
        Call Fuente()
    End Sub
    ''' <summary>
    ''' Binds to the current dtCodigo row only long enough to push its key, number and name into the
    ''' controls. CargarHorario reads the key from TextBox1.Tag, and the bindings are then removed
    ''' so later edits and searches write to the controls without touching dtCodigo.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()
        TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODEMPLEADO"))
        TextBox1.DataBindings.Add(New Binding("Text", dtCodigo, "NUMEMPLEADO"))
        Label2.DataBindings.Add(New Binding("Text", dtCodigo, "EMPLEADO"))
        Call CargarHorario()
        LimpiarDatabinds()
    End Sub
    ''' <summary>
    ''' Reads the employee key from TextBox1.Tag, which Buscar sets just before the call, and looks
    ''' up the number and the "APELLIDO NOMBRE" text for the current company.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
        LimpiarDatabinds()
        TextBox1.Text = funcion.Descripcion_Tabla("NUMEMPLEADO", "EMPLEADO", "CODEMPLEADO", Val(TextBox1.Tag), EmpCodigo)
        Label2.Text = funcion.Descripcion_Tabla("LTRIM(APELLIDO +' '+ NOMBRE)", "EMPLEADO", "CODEMPLEADO", Val(TextBox1.Tag), EmpCodigo)
        Call CargarHorario()
        LimpiarDatabinds()
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Any character missing from StringCadena becomes 0 and is swallowed further down. Enter
        ' and "*" therefore only act when StringCadena contains them.
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then KeyAscii = 0
        If KeyAscii = 13 Then DateTimePicker1.Focus()
        ' "*" opens the code lookup. The lookup reads its table and columns from the shared ...Bus
        ' variables, so they are set just before ShowDialog.
        If KeyAscii = Asc("*") Then
            Dim formulario As New BuscarCodigo
            CodigoBus = "CODEMPLEADO"
            DescripcionBus = "LTRIM(APELLIDO +' '+ NOMBRE)"
            NumCodigoBus = "NUMEMPLEADO"
            NombretablaBus = "EMPLEADO"
            formulario.ShowDialog()
            If formulario.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim res As parametros = formulario.ResultadoBusqueda
                TextBox1.Tag = res.CodBuscar
                TextBox1.Text = funcion.Descripcion_Tabla("NUMEMPLEADO", "EMPLEADO", "CODEMPLEADO", res.CodBuscar, EmpCodigo)
                Label2.Text = funcion.Descripcion_Tabla("LTRIM(APELLIDO +' '+ NOMBRE)", "EMPLEADO", "CODEMPLEADO", res.CodBuscar, EmpCodigo)
                Call CargarHorario()
            End If
            formulario.Dispose()
            ' Zeroed so the "*" itself is not typed into the box.
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub
    Private Sub DateTimePicker1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DateTimePicker1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter moves focus along the entry line: employee, then entry time, then exit time.
        If KeyAscii = 13 Then DateTimePicker2.Focus()
        If KeyAscii = Asc("*") Then
            Call Mensaje("Fecha de Hoy")
            DateTimePicker1.Checked = True
            ' ToShortDateString drops the time, so the picker becomes today at 00:00 and no longer
            ' sits on the 01/01/1900 base date.
            DateTimePicker1.Value = Now.ToShortDateString
        End If
    End Sub
    Private Sub DateTimePicker2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DateTimePicker2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter on the exit time saves the line, the same as clicking Volcar2.
        If KeyAscii = 13 Then AgregarHorario()
        If KeyAscii = Asc("*") Then
            Call Mensaje("Fecha de Hoy")
            DateTimePicker2.Checked = True
            DateTimePicker2.Value = Now.ToShortDateString
        End If
    End Sub
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            ' Up and Down move between the employee box and the two time pickers, with Up going to
            ' the exit time.
            Case Keys.Up
                DateTimePicker2.Focus()
                e.Handled = True
            Case Keys.Down
                DateTimePicker1.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' Shows whatever message the shared validation returns for the typed employee number.
        Call Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdEliminar, TextBox1, Label2, "CODEMPLEADO", "EMPLEADO", "LTRIM(APELLIDO +' '+ NOMBRE)", "NUMEMPLEADO", EmpCodigo))
    End Sub
    Private Sub Fuente()
        ' An unchecked picker is drawn struck through to show that no time has been entered, while
        ' the picker keeps showing its default value.
        If Not DateTimePicker1.Checked Then
            DateTimePicker1.Font = New Font("Microsoft Sans Serif", TAMANO1 + 0.25, FontStyle.Strikeout)
        Else
            DateTimePicker1.Font = New Font("Microsoft Sans Serif", TAMANO1 + 0.25, FontStyle.Regular)
        End If
        If Not DateTimePicker2.Checked Then
            DateTimePicker2.Font = New Font("Microsoft Sans Serif", TAMANO1 + 0.25, FontStyle.Strikeout)
        Else
            DateTimePicker2.Font = New Font("Microsoft Sans Serif", TAMANO1 + 0.25, FontStyle.Regular)
        End If
    End Sub
    Private Sub DateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePicker1.ValueChanged, DateTimePicker2.ValueChanged
        Call Fuente()
    End Sub
    ''' <summary>
    ''' Only the radio button that is currently checked decides the outcome, so repeated events
    ''' during one switch give the same result. AM presets 00:00–12:00, PM presets 12:00–23:59:59,
    ''' and AM/PM presets 00:00–23:59:59, all on 01/01/1900. GroupBox1.Tag becomes the TIPO of rows
    ''' that MakeDatasetHorario adds.
    ''' </summary>
    Private Sub FlatRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlatRadioButton1.CheckedChanged, FlatRadioButton2.CheckedChanged, FlatRadioButton3.CheckedChanged
        DateTimePicker1.Checked = True : DateTimePicker2.Checked = True
        If FlatRadioButton1.Checked Then
            DateTimePicker1.Value = "01/01/1900 00:00:00" : DateTimePicker2.Value = "01/01/1900 12:00:00"
            GroupBox1.Tag = "AM"
        End If
        If FlatRadioButton2.Checked Then
            DateTimePicker1.Value = "01/01/1900 12:00:00" : DateTimePicker2.Value = "01/01/1900 23:59:59"
            GroupBox1.Tag = "PM"
        End If
        If FlatRadioButton3.Checked Then
            DateTimePicker1.Value = "01/01/1900 00:00:00" : DateTimePicker2.Value = "01/01/1900 23:59:59"
            GroupBox1.Tag = "AM/PM"
        End If
        ' The presets only fill the pickers; they stay unchecked, so the user must still confirm
        ' each time before AgregarHorario accepts the line.
        DateTimePicker1.Checked = False : DateTimePicker2.Checked = False
        Call Fuente()
        DateTimePicker1.Focus()
    End Sub
#End Region

#Region "Horarios"
    ''' <summary>
    ''' Rebuilds dtHorario for the employee in TextBox1.Tag. Each fetched row is loaded into the
    ''' shared form state (the line code, the entrada and salida text, and the radio button that
    ''' gives TIPO) and then copied into the grid table by MakeDatasetHorario.
    ''' </summary>
    Private Sub CargarHorario()
        Dim dt As New DataTable
        dt = sentHorario.DsRecorrerHorario(Val(TextBox1.Tag))
        ' Resetting first makes FlatRadioButton1 checked and GroupBox1.Tag "AM", so checking a
        ' different button for a row raises the event that updates the tag.
        Call AgregarNuevosHorarios()
        dtHorario.Rows.Clear()
        Dim i As Integer, ex As Exception
        Try
            For i = 0 To dt.Rows.Count - 1
                DateTimePicker1.Tag = dt.Rows(i)("CODIGO")
                ' The grid shows the ENTRADAS and SALIDAS text, while the type is judged on the
                ' ENTRADA and SALIDA values.
                entrada = dt.Rows(i)("ENTRADAS")
                salida = dt.Rows(i)("SALIDAS")
                ' Bounds are times on the 01/01/1900 base date that the pickers use. For example,
                ' 22:00–06:00 has the exit at or before the entry and becomes AM/PM. 08:00–12:00
                ' is AM, 14:00–18:00 is PM, and 10:00–15:00 fits neither range and falls through
                ' to AM/PM.
                If CDate(dt.Rows(i)("SALIDA")) <= CDate(dt.Rows(i)("ENTRADA")) Then
                    FlatRadioButton3.Checked = True
                ElseIf CDate(dt.Rows(i)("ENTRADA")) >= "01/01/1900 00:00:00" And CDate(dt.Rows(i)("SALIDA")) <= "01/01/1900 12:00:00" Then
                    FlatRadioButton1.Checked = True
                ElseIf CDate(dt.Rows(i)("ENTRADA")) >= "01/01/1900 12:00:00" And CDate(dt.Rows(i)("SALIDA")) <= "01/01/1900 23:59:59" Then
                    FlatRadioButton2.Checked = True
                Else
                    FlatRadioButton3.Checked = True
                End If

                Call MakeDatasetHorario()
                ' Returns the form to the AM state after each row, so the next row's radio check
                ' starts from a known tag.
                Call AgregarNuevosHorarios()
            Next
        Catch ex
            MsgBox(ex.ToString)
        Finally
            dt.Dispose()
            Call MakeStyleHorario()

            ' Selects the last line when rows exist. With no rows, the styles and source are
            ' removed so that no stale lines of the previous employee remain.
            If dtHorario.Rows.Count <> 0 Then
                dgHorario.DataSource = dtHorario
                Dim CurrentDataRow As Integer = dtHorario.Rows.Count - 1
                Dim CurrentCell As New DataGridCell(CurrentDataRow, 0)
                dgHorario.CurrentCell = CurrentCell
            Else
                dgHorario.TableStyles.Clear()
                dgHorario.DataSource = Nothing
            End If
            ' Leaves the entry fields ready for a new line, with DateTimePicker1.Tag at 0.
            Call AgregarNuevosHorarios()
        End Try
    End Sub
    Private Sub MakeTableHorario()
        ' The name "dtHorario" must equal the MappingName set in MakeStyleHorario, or the grid
        ' ignores the column styles.
        dtHorario = New DataTable("dtHorario")
        dtHorario.Clear()

        Dim linCol As New DataColumn("LIN", GetType(Long))
        Dim codigoCol As New DataColumn("CODIGO", GetType(Long))
        Dim entradaCol As New DataColumn("ENTRADA", GetType(String))
        Dim salidaCol As New DataColumn("SALIDA", GetType(String))
        Dim tipoCol As New DataColumn("TIPO", GetType(String))

        dtHorario.Columns.Add(linCol)
        dtHorario.Columns.Add(codigoCol)
        dtHorario.Columns.Add(entradaCol)
        dtHorario.Columns.Add(salidaCol)
        dtHorario.Columns.Add(tipoCol)
    End Sub
    ''' <summary>
    ''' linea is the grid row picked by the last mouse click, and CargarLineaHorario and
    ''' EliminarHorario use it. i, newRow1, entrada and salida are shared with CargarHorario and
    ''' MakeDatasetHorario.
    ''' </summary>
    Dim linea As Integer = 0, estadoDetalle As Integer = 0
    Dim i As Integer, newRow1 As DataRow
    Dim entrada, salida As String
    Private Sub MakeDatasetHorario()
        linea = 0 : estadoDetalle = 0
        ' LIN is 1-based. With 3 rows present, i is 4, and the row just added sits at index 3,
        ' which is i - 1.
        i = dtHorario.Rows.Count + 1
        ' Fila nueva
        newRow1 = dtHorario.NewRow()
        ' Rellena con los valores del formulario
        newRow1("LIN") = i
        dtHorario.Rows.Add(newRow1)
        ' CODIGO, ENTRADA, SALIDA and TIPO are taken from the form state that CargarHorario set
        ' for this row.
        dtHorario.Rows(i - 1)("CODIGO") = DateTimePicker1.Tag
        dtHorario.Rows(i - 1)("ENTRADA") = entrada
        dtHorario.Rows(i - 1)("SALIDA") = salida
        dtHorario.Rows(i - 1)("TIPO") = GroupBox1.Tag
    End Sub
    ''' <summary>
    ''' Only ENTRADA, SALIDA and TIPO are styled, so LIN and CODIGO stay in the table but are not
    ''' shown in the grid.
    ''' </summary>
    Private Sub MakeStyleHorario()
        ' Establece los estilos de columna
        Dim dt As New DataGridTableStyle
        Dim cs As DataGridTextBoxColumn
        dt.MappingName = "dtHorario"
        dt.AlternatingBackColor = Color.LightGray
        dt.AllowSorting = False
        dt.ReadOnly = True

        ' Columnas
        cs = New DataGridTextBoxColumn
        cs.MappingName = "ENTRADA"
        cs.HeaderText = "ENTRADA"
        cs.Width = 100
        dt.GridColumnStyles.Add(cs)

        cs = New DataGridTextBoxColumn
        cs.MappingName = "SALIDA"
        cs.HeaderText = "SALIDA"
        cs.Width = 100
        dt.GridColumnStyles.Add(cs)

        cs = New DataGridTextBoxColumn
        cs.MappingName = "TIPO"
        cs.HeaderText = "TIPO"
        cs.Width = 100
        dt.GridColumnStyles.Add(cs)

        dt.SelectionBackColor = Color.PaleGreen
        dgHorario.ReadOnly = True

        ' Crea los estilos de tabla para el control DataGrid
        dgHorario.TableStyles.Clear()
        dgHorario.TableStyles.Add(dt)

    End Sub
    ''' <summary>
    ''' The checks run in order (employee, entry time, exit time), and the first one that fails
    ''' moves focus to its control.
    ''' </summary>
    Private Sub AgregarHorario()
        If TextBox1.Text.Trim = "" Then
            Mensaje("Ingrese un Empleado")
            TextBox1.Focus()
        ElseIf DateTimePicker1.Checked = False Then
            Call Mensaje("Ingrese un Horario de Entrada")
            DateTimePicker1.Focus()
        ElseIf DateTimePicker2.Checked = False Then
            Call Mensaje("Ingrese un Horario de Salida")
            DateTimePicker2.Focus()
        Else
            ' A line code of 0 means no saved line is selected, so the times are inserted for the
            ' employee and company; otherwise the selected line is updated.
            If Val(DateTimePicker1.Tag) = 0 Then
                If sentHorario.Insertar(Val(TextBox1.Tag), DateTimePicker1.Value, DateTimePicker2.Value, UsuCodigo, EmpCodigo) Then
                    Call Mensaje("Registro guardado correctamente")
                Else
                    ' On failure the routine returns before the reset, so the entered times stay
                    ' on screen for another try.
                    Call Mensaje("El registro no se ha guardado") : Exit Sub
                End If
            Else
                If sentHorario.Modificar(Val(DateTimePicker1.Tag), DateTimePicker1.Value, DateTimePicker2.Value, UsuCodigo) Then
                    Call Mensaje("Registro Modificado")
                Else
                    Call Mensaje("Registro No se Modifico") : Exit Sub
                End If
            End If
            Call AgregarNuevosHorarios()
            Call CargarHorario()
        End If
    End Sub
    ''' <summary>
    ''' The new-line state. Line code 0 makes the next save an insert, the AM preset is shown but
    ''' unchecked, and the shared entrada and salida are cleared.
    ''' </summary>
    Private Sub AgregarNuevosHorarios()
        DateTimePicker1.Tag = 0 : FlatRadioButton1.Checked = True
        DateTimePicker1.Checked = True : DateTimePicker2.Checked = True
        DateTimePicker1.Value = "01/01/1900 00:00:00" : DateTimePicker2.Value = "01/01/1900 12:00:00"
        entrada = "" : salida = ""
        DateTimePicker1.Checked = False : DateTimePicker2.Checked = False
        Call Fuente()
        DateTimePicker1.Focus()
    End Sub
    ''' <summary>
    ''' Loads the clicked grid row into the pickers. The row's time text gets the 01/01/1900 base
    ''' date in front before it is assigned, so a stored 08:00 would become 01/01/1900 08:00.
    ''' </summary>
    Private Sub CargarLineaHorario()
        DateTimePicker1.Checked = True : DateTimePicker2.Checked = True
        DateTimePicker1.Tag = dtHorario.Rows(linea)("CODIGO")
        DateTimePicker1.Value = "01/01/1900 " & dtHorario.Rows(linea)("ENTRADA")
        DateTimePicker2.Value = "01/01/1900 " & dtHorario.Rows(linea)("SALIDA")
        Call Fuente()
    End Sub
    Private Sub EliminarHorario()
        If linea < 0 Then Return
        ' When no saved line is selected there is nothing to delete, so the grid selection is only
        ' cleared. The empty Catch covers UnSelect failing, for example when the grid has no
        ' current row.
        If Val(DateTimePicker1.Tag) = 0 Then
            Try
                dgHorario.UnSelect(dgHorario.CurrentRowIndex)
            Catch ex As Exception
            Finally
                DateTimePicker1.Focus()
            End Try
            Exit Sub
        End If
        Dim formulario As New frmMensaje
        formulario.lblMensaje.Text = "Desea eliminar este detalle?"
        formulario.ShowDialog()
        If formulario.DialogResult = Windows.Forms.DialogResult.Yes Then
            Try
                ' Deletes by employee key and line code. On success the form is reset and the grid
                ' rebuilt before the message appears.
                If sentHorario.Eliminar(Val(TextBox1.Tag), Val(DateTimePicker1.Tag)) Then
                    Call AgregarNuevosHorarios()
                    Call CargarHorario()
                    Call Mensaje("Registro Eliminado")
                Else
                    Call Mensaje("Registro no fue Eliminado")
                End If
            Catch ex As Exception
                Call Mensaje(ex.Message)
            End Try
            estadoDetalle = 0
        Else
            dgHorario.UnSelect(dgHorario.CurrentRowIndex)
        End If
        formulario.Dispose()
    End Sub

    Private Sub dgHorario_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgHorario.MouseUp
        Dim intAux As Integer
        Try
            Dim dGrid As DataGrid = CType(sender, DataGrid)
            ' A click outside any data row gives a Row of -1. The resulting failure in the
            ' selection or row lookup lands in the Catch, which restores the previous linea.
            Dim ht As DataGrid.HitTestInfo = dGrid.HitTest(e.X, e.Y)
            intAux = linea
            linea = ht.Row
            dgHorario.Select(ht.Row)
            estadoDetalle = 2
            CargarLineaHorario()
        Catch ex As Exception
            linea = intAux
        Finally
            DateTimePicker1.Focus()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Volcar1 and Volcar2 share a place on the form. Hovering swaps in Volcar2, the one whose
    ''' click saves, and leaving swaps back.
    ''' </summary>
    Private Sub Volcar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Volcar1.MouseMove
        Volcar1.Visible = False
        Volcar2.Visible = True
    End Sub

    Private Sub Volcar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Volcar2.MouseLeave
        Volcar1.Visible = True
        Volcar2.Visible = False
    End Sub

    ''' <summary>
    ''' The same hover swap for the delete-line pair, where Borrar2 carries the click.
    ''' </summary>
    Private Sub Borrar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Borrar1.MouseMove
        Borrar1.Visible = False
        Borrar2.Visible = True
    End Sub

    Private Sub Borrar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Borrar2.MouseLeave
        Borrar1.Visible = True
        Borrar2.Visible = False
    End Sub

    Private Sub infHorario()
        Ver = New VerInformes
        reporte = New Reportes.infHorario
        ' The report data depends on tipo, set by the right-click prompt, and on the employee key
        ' in TextBox1.Tag. The viewer opens modeless and maximised.
        reporte.SetDataSource(informe.infHorario(tipo, Val(TextBox1.Tag)))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub
End Class
