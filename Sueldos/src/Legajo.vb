' Maintains the notes kept on an employee's file. The employee is chosen by stepping through the
' company's employee list, by a search dialog, or by typing a number, and that employee's notes
' are loaded into a read-only grid where they can be added, edited, deleted or printed through the
' SentLegajo data object. The code in TextBox1.Tag (the employee) and TextBox2.Tag (the note being
' edited, 0 for a new one) is the state that every load and save reads. _Load must run Texto
' before Limpiar and VerificarDatos, because Texto creates the two tables they clear. Window state
' and gradient colours are read from ElriVo.xml on load and written back on closing.
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports SentLegajo
Public Class Legajo
	''' <summary>
	''' Every read and write of employees and notes goes through this object.
	''' </summary>
	Dim datosLegajo As New SentLegajo.Legajo
	''' <summary>
	''' True until the employee list has been fetched once; VerificarDatos clears it so later
	''' navigation reuses dtCodigo.
	''' </summary>
	Dim CargarDatos As Boolean = True
	''' <summary>
	''' Employee list for the company; the form's BindingContext on this table drives
	''' first/previous/next/last.
	''' </summary>
	Dim dtCodigo As DataTable
	''' <summary>
	''' In-memory copy of the current employee's notes, bound to dgLegajo; its columns come from
	''' MakeTableLegajo.
	''' </summary>
	Dim dtLegajo As DataTable
	''' <summary>
	''' Colour names set only in ColorChanged and written to ElriVo.xml in _Closing.
	''' </summary>
	Dim Color1 As String
	Dim Color2 As String
	''' <summary>
	''' Set to 2 when a grid row is clicked and back to 0 when a row is added or a note deleted.
	''' </summary>
	Dim estadoDetalle As Integer
	''' <summary>
	''' Index in dtLegajo of the note that CargarLineaLegajo copies into TextBox2.
	''' </summary>
	Dim linea As Integer
	Dim newRow1 As DataRow
	''' <summary>
	''' Class-level counter used by MakeDatasetLegajo for the LIN value; CargarLegajo and
	''' cmdReporte_MouseDown declare their own local i.
	''' </summary>
	Dim i As Integer
    ''' <summary>
    ''' Report scope passed to informe.infLegajo: 1 for the current employee, 0 (the default) for
    ''' all; only a right click on the report button changes it.
    ''' </summary>
    Dim tipo As Integer

Public Sub New()
	MyBase.New()

	'El Diseñador de Windows Forms requiere esta llamada.
	InitializeComponent()
End Sub

	''' <summary>
	''' Refresh repaints through OnPaintBackground with the new gradient; the colour names are
	''' stored so Configuraciones can rebuild them with Color.FromName.
	''' </summary>
	Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
		Me.Refresh()
		Color1 = TopLeftColor.Color.Name.ToString
		Color2 = BottomRightColor.Color.Name.ToString
	End Sub
	''' <summary>
	''' Fills the whole client area with a diagonal gradient between the two colour pickers. If
	''' creating the brush throws, br stays Nothing and the Finally check skips Dispose.
	''' </summary>
	Protected Overloads Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
		Dim br As Brush
		Try
			br = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
			e.Graphics.FillRectangle(br, Me.ClientRectangle)
		Catch
		Finally
			If Not br Is Nothing Then br.Dispose()
		End Try
	End Sub
    ''' <summary>
    ''' MakeStyleLegajo derives the OBSERVACION column width from dgLegajo.Width, so the style is
    ''' rebuilt on every resize.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
        MakeStyleLegajo()
        dgLegajo.Refresh()
    End Sub
    ''' <summary>
    ''' Settings live in ElriVo.xml beside the assembly, as add entries under
    ''' configuration/Usuario. The key equal to the form name holds "1" for maximized; the keys with
    ''' Color1 and Color2 suffixes hold colour names.
    ''' </summary>
    Private Sub Configuraciones()
        ' The settings file is looked up in the folder of the running assembly; XmlDocument.Load
        ' throws if it is not there.
        Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim AssemblyPath As String = objAssembly.Location
        Dim PathInfo As String = AssemblyPath
        PathInfo = System.IO.Path.GetDirectoryName(AssemblyPath)
        Dim fi As New System.IO.FileInfo(PathInfo & "\ElriVo.xml")
        Dim xdoc As New System.Xml.XmlDocument
        xdoc.Load(fi.FullName)
        Dim child As Xml.XmlNode
        ' Only add entries whose key matches one of the three expected keys have an effect; if the
        ' form-name key is missing, WindowState keeps its designer value.
        For Each child In xdoc.Item("configuration").Item("Usuario")
            If child.Name = "add" Then
                If child.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If child.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(child.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(child.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes back only into entries that already exist; no add entry is created, so a key missing
    ''' from the file is never saved.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim AssemblyPath As String = objAssembly.Location
        Dim PathInfo As String = AssemblyPath
        PathInfo = System.IO.Path.GetDirectoryName(AssemblyPath)
        Dim fi As New System.IO.FileInfo(PathInfo & "\ElriVo.xml")
        Dim xdoc As New System.Xml.XmlDocument
        xdoc.Load(fi.FullName)
        Dim child As Xml.XmlNode
        For Each child In xdoc.Item("configuration").Item("Usuario")
            If child.Name = "add" Then
                If child.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        child.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        child.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    child.Attributes.GetNamedItem("value").Value = Color1
                End If
                If child.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    child.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' The whole document is saved over the same file.
        xdoc.Save(fi.FullName)
    End Sub
	''' <summary>
	''' Wired to the form's KeyPress in Texto; character 27 is Escape and closes the form.
	''' </summary>
	Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If KeyAscii = 27 Then
			Me.Close()
		End If
	End Sub
    ''' <summary>
    ''' Loads the employees of company EmpCodigo on the first call only, then binds the current row
    ''' and loads that employee's notes. dtCodigo must already exist, which Texto ensures.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = datosLegajo.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub
    ''' <summary>
    ''' A Tag of 0 means no employee on TextBox1 and a new note on TextBox2; the grid loses both its
    ''' data and its style.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Tag = 0
        TextBox2.Text = ""
        label2.Text = ""
        dtLegajo.Rows.Clear()
        dgLegajo.dataSource = Nothing
        dgLegajo.TableStyles.Clear()
    End Sub
    ''' <summary>
    ''' Creates the employee and note tables before anything clears them, then sets the captions,
    ''' tooltips and Escape handler.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        MakeTableLegajo()
        label1.Text = "Empleado"
        label3.Text = "Observación"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscar.Text = "&Buscar"
        cmdPrimero.Text = "&Primero"
        cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente"
        cmdUltimo.Text = "&Ultimo"
        Tool1.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(cmdBuscar, "Busca registros")
        AddHandler KeyPress, AddressOf Salir
    End Sub
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		AsignarEventos(Me)
		Texto()
		Limpiar()
		Configuraciones()
		VerificarDatos()
	End Sub
	Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub
    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub
    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub
    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub
    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub
    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        infLegajo()
    End Sub
    Private Sub cmdReporte_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdReporte.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim i As String = InputBox("Ingrese el tipo de reporte" & vbNewLine & _
            "1 De todos los Empleados" & vbNewLine & _
            "2 Sólo de este Empleado")
            If i = "2" Then
                tipo = 1
            Else
                tipo = 0
            End If
        End If
    End Sub
    Private Sub Volcar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Volcar2.Click
        AgregarLegajo()
	End Sub
	Private Sub Borrar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Borrar2.Click
		EliminarLegajo()
	End Sub
	''' <summary>
	''' Does nothing when the grid is empty. With an employee chosen, it asks for confirmation and
	''' deletes all that employee's notes, reloading the grid on success.
	''' </summary>
	Private Sub Eliminar()
		If dtLegajo.Rows.Count = 0 Then
		Else
			If Val(TextBox1.Tag) <> 0 Then
				Dim msg As frmMensaje
				msg = New frmMensaje
				msg.lblMensaje.Text = "¿Está seguro de eliminar todos los registros?"
				msg.ShowDialog()
				If msg.DialogResult = Windows.Forms.DialogResult.Yes Then
					' The second argument is 0, so every note of the employee is deleted.
					If datosLegajo.Eliminar(Val(TextBox1.Tag), 0) Then
						Mensaje("Registros Eliminados")
						Me.CargarLegajo()
					Else
						Mensaje("Registro no fue Eliminado")
					End If
				End If
				msg.Dispose()
			End If
			' Runs whether or not anything was deleted, leaving the editor ready for a new note.
			Me.AgregarNuevoLegajo()
		End If
	End Sub
	''' <summary>
	''' Each navigation step makes sure the list is loaded, moves the CurrencyManager, then copies
	''' the new current row into the controls.
	''' </summary>
	Private Sub Primero()
		VerificarDatos()
		Me.BindingContext(dtCodigo).Position = 0
		AsignarDataBinds()
	End Sub
	Private Sub Anterior()
		VerificarDatos()
		' CurrencyManager clamps the position, so at the first employee Position 0 - 1 stays 0 and
		' the same employee is reloaded.
		Me.BindingContext(dtCodigo).Position -= 1
		AsignarDataBinds()
	End Sub
	Private Sub Siguiente()
		VerificarDatos()
		Me.BindingContext(dtCodigo).Position += 1
		AsignarDataBinds()
	End Sub
	Private Sub Ultimo()
		VerificarDatos()
		' With 5 employees, Count - 1 gives position 4, the last row.
		Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
		AsignarDataBinds()
	End Sub
	''' <summary>
	''' Opens the shared search over EMPLEADO, with name, DNI and IPS number as extra columns; a key
	''' of 0 means nothing was chosen and the form is left as it was.
	''' </summary>
	Private Sub Buscar()
		MdBuscador.Buscar_Tabla("EMPLEADO", "APELLIDO", "CODEMPLEADO", "NUMEMPLEADO", "Buscar Empleado", "", "", "", "NOMBRE", "Nombre", "DOCUMENTOIDENTIDAD", "DNI", "NUMEROIPS", "Número IPS", "", "")
		If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then
			TextBox1.Tag = MdBuscador.Campo_clave_tablas
			AsignarDataBindsBuscar()
		End If
	End Sub
	Private Sub LimpiarDatabinds()
		Me.DataBindings.Clear()
		TextBox1.DataBindings.Clear()
		TextBox2.DataBindings.Clear()
		label2.DataBindings.Clear()
	End Sub
	''' <summary>
	''' Bindings are added only to copy the current dtCodigo row into TextBox1 and label2, so that
	''' CargarLegajo can read TextBox1.Tag. They are then removed, so later typing or searches in
	''' these controls stay unlinked from dtCodigo.
	''' </summary>
	Private Sub AsignarDataBinds()
		LimpiarDatabinds()
		TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODEMPLEADO"))
		TextBox1.DataBindings.Add(New Binding("Text", dtCodigo, "NUMEMPLEADO"))
		label2.DataBindings.Add(New Binding("Text", dtCodigo, "EMPLEADO"))
		CargarLegajo()
		LimpiarDatabinds()
	End Sub
	''' <summary>
	''' A searched employee need not be the current dtCodigo row, so the number and full name are
	''' looked up by code instead of bound.
	''' </summary>
	Private Sub AsignarDataBindsBuscar()
		LimpiarDatabinds()
		TextBox1.Text = funcion.Descripcion_Tabla("NUMEMPLEADO", "EMPLEADO", "CODEMPLEADO", Val(TextBox1.Tag), EmpCodigo)
		label2.Text = funcion.Descripcion_Tabla("LTRIM(APELLIDO +' '+ NOMBRE)", "EMPLEADO", "CODEMPLEADO", Val(TextBox1.Tag), EmpCodigo)
		CargarLegajo()
		LimpiarDatabinds()
	End Sub
	''' <summary>
	''' Characters not found in StringCadena are swallowed, so Enter and '*' act only if
	''' StringCadena contains them. Enter moves to the note box, and '*' opens the employee lookup.
	''' </summary>
	Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			If KeyAscii = 13 Then TextBox2.Focus()
			If KeyAscii = 42 Then
				Dim buscador As New BuscarCodigo
				' BuscarCodigo reads these shared settings, so they must be set before ShowDialog.
				CodigoBus = "CODEMPLEADO"
				DescripcionBus = "LTRIM(APELLIDO +' '+ NOMBRE)"
				NumCodigoBus = "NUMEMPLEADO"
				NombretablaBus = "EMPLEADO"

				buscador.ShowDialog()

				If buscador.DialogResult = DialogResult.OK Then
					Dim res As parametros = buscador.ResultadoBusqueda
					TextBox1.Tag = res.CodBuscar
					TextBox1.Text = funcion.Descripcion_Tabla("NUMEMPLEADO", "EMPLEADO", "CODEMPLEADO", res.CodBuscar, EmpCodigo)
					label2.Text = funcion.Descripcion_Tabla("LTRIM(APELLIDO +' '+ NOMBRE)", "EMPLEADO", "CODEMPLEADO", res.CodBuscar, EmpCodigo)
					CargarLegajo()
				End If

				buscador.Dispose()
				' Keeps the '*' itself from being typed into the box.
				KeyAscii = 0
			End If
		End If
		' Setting KeyAscii to 0 marks the key as handled, which stops it from reaching the text
		' box.
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	''' <summary>
	''' Same character filter as TextBox1; Enter saves the note instead of inserting a line break.
	''' </summary>
	Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			If KeyAscii = 13 Then
				KeyAscii = 0
				AgregarLegajo()
			End If
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	''' <summary>
	''' 38 and 40 are the Up and Down arrow key codes; with only two boxes, either arrow moves focus
	''' to the other one.
	''' </summary>
	Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
		' los KeyCode basados en constantes numéricas se encuentran en msdn.microsoft.com/library/en-us/winui/winui/windowsuserinterface/userinput/keyboardinput/virtualkeycodes.asp
		Select Case e.KeyCode
			Case 38
				TextBox2.Focus()
				e.Handled = True
			Case 40
				TextBox2.Focus()
				e.Handled = True
		End Select
	End Sub
	Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
		' los KeyCode basados en constantes numéricas se encuentran en msdn.microsoft.com/library/en-us/winui/winui/windowsuserinterface/userinput/keyboardinput/virtualkeycodes.asp
		Select Case e.KeyCode
			Case 38
				TextBox1.Focus()
				e.Handled = True
			Case 40
				TextBox1.Focus()
				e.Handled = True
		End Select
	End Sub
	''' <summary>
	''' The lookup validates the typed employee number against EMPLEADO for the company, and its
	''' returned text is passed to Mensaje.
	''' </summary>
	Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
		Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdEliminar, TextBox1, label2, "CODEMPLEADO", "EMPLEADO", "LTRIM(APELLIDO +' '+ NOMBRE)", "NUMEMPLEADO", EmpCodigo))
	End Sub
    ''' <summary>
    ''' Builds the notes report for all employees or only the current one, depending on tipo, and
    ''' shows it maximized in a separate viewer window.
    ''' </summary>
    Private Sub infLegajo()
        ver = New VerInformes
        reporte = New Reportes.infLegajo
        reporte.SetDataSource(informe.infLegajo(tipo, CLng(Val(TextBox1.Tag))))
        ver.MyCrystalReportViewer1.DisplayGroupTree = False
        ver.MyCrystalReportViewer1.ReportSource = reporte
        ver.WindowState = FormWindowState.Maximized
        ver.Show()
    End Sub
	''' <summary>
	''' Rebuilds dtLegajo from the database for the employee in TextBox1.Tag. Each fetched row is
	''' placed in TextBox2 and dgLegajo.Tag, then MakeDatasetLegajo copies those into a new dtLegajo
	''' row.
	''' </summary>
	Private Sub CargarLegajo()
		Dim rstLegajo As New DataTable
		rstLegajo = datosLegajo.DsRecorrerLegajo(CLng(Val(TextBox1.Tag)))
		' Clears the editor before the loop so that it starts from a new-note state.
		Me.AgregarNuevoLegajo()
		Dim i As Integer
		dtLegajo.Rows.Clear()
		Try
			For i = 0 To rstLegajo.Rows.Count - 1
				TextBox2.Tag = rstLegajo.Rows(i).Item("CODIGO")
				TextBox2.Text = CType(rstLegajo.Rows(i).Item("OBSERVACION"), String)
                dgLegajo.Tag = rstLegajo.Rows(i).Item("FECHA")
                Me.MakeDatasetLegajo()
				Me.AgregarNuevoLegajo()
			Next
		Catch ex As Exception
			MsgBox(ex.ToString)
		Finally
			rstLegajo.Dispose()
			MakeStyleLegajo()
			If dtLegajo.Rows.Count <> 0 Then
				dgLegajo.DataSource = dtLegajo
				' Selects the last note; with 3 rows this is DataGridCell(2, 0).
				Dim i3 As Integer = dtLegajo.Rows.Count - 1
				Dim dgc As New DataGridCell(i3, 0)
				dgLegajo.CurrentCell = dgc
			Else
				dgLegajo.TableStyles.Clear()
				dgLegajo.DataSource = Nothing
			End If
			' The loop left the last note in TextBox2, so the editor is reset to a new note.
			AgregarNuevoLegajo()
		End Try
	End Sub
	''' <summary>
	''' The table name must equal the MappingName set in MakeStyleLegajo, or the grid ignores the
	''' style. FECHA is kept as text.
	''' </summary>
	Private Sub MakeTableLegajo()
		dtLegajo = New DataTable("dtLegajo")
		dtLegajo.Clear()
		Dim col0 As New DataColumn("LIN", GetType(System.Int64))
		Dim col1 As New DataColumn("CODIGO", GetType(System.Int64))
        Dim col2 As New DataColumn("OBSERVACION", GetType(String))
		Dim col3 As New DataColumn("FECHA", GetType(String))
		dtLegajo.Columns.Add(col0)
		dtLegajo.Columns.Add(col1)
        dtLegajo.Columns.Add(col2)
		dtLegajo.Columns.Add(col3)
	End Sub
	''' <summary>
	''' LIN is 1-based and equals the new row's position. With two rows already present, i = 3 and
	''' the values are written to index 2, the row just added. It also resets linea to 0.
	''' </summary>
	Private Sub MakeDatasetLegajo()
		linea = 0
		estadoDetalle = 0
		i = dtLegajo.Rows.Count + 1
		newRow1 = dtLegajo.NewRow()
		newRow1("LIN") = i
		dtLegajo.Rows.Add(newRow1)
		dtLegajo.Rows(i - 1)("CODIGO") = TextBox2.Tag
        dtLegajo.Rows(i - 1)("OBSERVACION") = TextBox2.Text
		dtLegajo.Rows(i - 1)("FECHA") = Me.dgLegajo.Tag
	End Sub
	''' <summary>
	''' Only FECHA and OBSERVACION get column styles, so LIN and CODIGO stay hidden. Sorting is off,
	''' which keeps grid row numbers equal to dtLegajo indexes; the mouse handler relies on that.
	''' </summary>
	Private Sub MakeStyleLegajo()
		Dim TableStyle As New DataGridTableStyle
		TableStyle.MappingName = "dtLegajo"
		TableStyle.AlternatingBackColor = Color.LightGray

		TableStyle.AllowSorting = False
		TableStyle.ReadOnly = True

		Dim TextCol As New DataGridTextBoxColumn
		TextCol.MappingName = "FECHA"
		TextCol.HeaderText = "FECHA"
		TextCol.Width = 100
		TableStyle.GridColumnStyles.Add(TextCol)


		Dim TextCol2 As New DataGridTextMultiColumn
		TextCol2.MappingName = "OBSERVACION"
		TextCol2.HeaderText = "OBSERVACION"
		' OBSERVACION fills the width left after FECHA and an 80-pixel margin; for a 600-pixel
		' grid that is 600 - 100 - 80 = 420.
		TextCol2.Width = Me.dgLegajo.Width - TextCol.Width - 80
		TableStyle.GridColumnStyles.Add(TextCol2)

		TableStyle.SelectionBackColor = Color.PaleGreen
		TableStyle.PreferredRowHeight = 60
		dgLegajo.ReadOnly = True
		dgLegajo.TableStyles.Clear()
		dgLegajo.TableStyles.Add(TableStyle)
	End Sub
	''' <summary>
	''' Requires an employee number and a non-blank note. A TextBox2.Tag of 0 inserts a note for the
	''' employee, user and company; otherwise it updates the note with that code. A failure exits
	''' before the reload.
	''' </summary>
	Private Sub AgregarLegajo()
		If TextBox1.Text.Trim = "" Then
			Mensaje("Ingrese un Empleado")
			TextBox1.Focus()
		ElseIf TextBox2.Text.Trim = "" Then
			Mensaje("Ingrese una observación")
			TextBox2.Focus()
		Else
			If Val(TextBox2.Tag) = 0 Then
				If datosLegajo.Insertar(CLng(Val(TextBox1.Tag)), TextBox2.Text, Principal.UsuCodigo, EmpCodigo) Then
					Mensaje("Registro guardado correctamente")
				Else
					Mensaje("El registro no se ha guardado")
					Exit Sub
				End If
			Else
				If datosLegajo.Modificar(Val(TextBox2.Tag), TextBox2.Text, Principal.UsuCodigo) Then
					Mensaje("Registro Modificado")
				Else
					Mensaje("Registro No se Modifico")
					Exit Sub
				End If
			End If
			AgregarNuevoLegajo()
			CargarLegajo()
		End If
    End Sub
    ''' <summary>
    ''' Tag 0 makes the next save an insert rather than an update.
    ''' </summary>
    Private Sub AgregarNuevoLegajo()
        TextBox2.Tag = 0
        TextBox2.Text = ""
        TextBox2.Focus()
    End Sub
    ''' <summary>
    ''' Taking the note's code into the Tag makes the next save in AgregarLegajo modify this note.
    ''' </summary>
    Private Sub CargarLineaLegajo()
        TextBox2.Tag = dtLegajo.Rows(linea)("CODIGO")
        TextBox2.Text = CType(dtLegajo.Rows(linea)("OBSERVACION"), String)
    End Sub
	''' <summary>
	''' An empty editor means no note is selected, so it only clears the grid selection. Otherwise
	''' it confirms and deletes the single note TextBox2.Tag of the current employee.
	''' </summary>
	Private Sub EliminarLegajo()
		If linea >= 0 Then
			If TextBox2.Text = "" Then
				Try
					dgLegajo.UnSelect(dgLegajo.CurrentRowIndex)
				Catch ex As Exception
				Finally
					TextBox2.Focus()
				End Try
			Else
				Dim msg As frmMensaje
				msg = New frmMensaje
				msg.lblMensaje.Text = "Desea eliminar este detalle?"
				msg.ShowDialog()
				If msg.DialogResult = Windows.Forms.DialogResult.Yes Then
					Try
						If datosLegajo.Eliminar(Val(TextBox1.Tag), Val(TextBox2.Tag)) Then
							AgregarNuevoLegajo()
							CargarLegajo()
							Mensaje("Registro Eliminado")
						Else
							Mensaje("Registro no fue Eliminado")
						End If
					Catch ex As Exception
						Mensaje(ex.Message)
					End Try
					estadoDetalle = 0
				Else
					dgLegajo.UnSelect(dgLegajo.CurrentRowIndex)
				End If
				msg.Dispose()
			End If
		End If
	End Sub
	''' <summary>
	''' Finds the clicked row, selects it and loads that note into the editor. Focus goes to
	''' TextBox2, so Enter saves the edit.
	''' </summary>
	Private Sub dgLegajo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgLegajo.MouseUp
		Dim lineaAnterior As Integer
		Try
			Dim myDataGrid As DataGrid = CType(sender, DataGrid)
			Dim myHitTest As DataGrid.HitTestInfo = myDataGrid.HitTest(e.X, e.Y)
			lineaAnterior = linea
			linea = myHitTest.Row
			dgLegajo.Select(myHitTest.Row)
			estadoDetalle = 2
            CargarLineaLegajo()
        Catch ex As Exception
			' por si hizo click fuera del datagrid, recupera el último número de fila
			' (algo similar a hacer click afuera de las filas en vba)
			linea = lineaAnterior
		Finally
			TextBox2.Focus()
		End Try
	End Sub
	''' <summary>
	''' Volcar1 and Volcar2 swap on hover, and only Volcar2 saves on click, so saving happens only
	''' while the pointer is over the image.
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
	''' Same hover swap for deletion: Borrar2, which deletes the selected note on click, is visible
	''' only while the pointer is over it.
	''' </summary>
	Private Sub Borrar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Borrar1.MouseMove
		Borrar1.Visible = False
		Borrar2.Visible = True
	End Sub

	Private Sub Borrar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Borrar2.MouseLeave
		Borrar1.Visible = True
		Borrar2.Visible = False
	End Sub

End Class
