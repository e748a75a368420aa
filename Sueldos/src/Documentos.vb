' A Windows Forms screen that lets the user pick an employee, list that employee's stored
' documents in a grid, and add, change or delete documents. Each document has a description, an
' image and an RTF file. The employee list is loaded once into dtCodigo and walked through the
' form's BindingContext. Each move binds the employee fields for a moment, reloads dtDocumento
' through CargarDocumento, then removes the bindings so the fields hold plain values. A grid click
' loads one document into the edit fields and writes its image and file into the temp folder, and
' those temp files are deleted whenever the edit area is reset or the form closes.
Imports System.Drawing.Drawing2D
Imports System.IO

Public Class Documentos

    ''' <summary>
    ''' Data access object. Every query, insert, update and delete on this screen goes through it.
    ''' </summary>
    Dim sentDocumento As New SentDocumento.Documento
    ''' <summary>
    ''' Stays True until VerificarDatos has loaded the employee list once. After that, navigation
    ''' reuses dtCodigo without querying again.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' Employee list that the navigation buttons move over. The BindingContext entry is keyed by
    ''' this table instance, so replacing the table starts a new position.
    ''' </summary>
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Documents of the current employee. CargarDocumento replaces this table each time, and linea
    ''' indexes into it.
    ''' </summary>
    Dim dtDocumento As DataTable
    ''' <summary>
    ''' Colour names captured by ColorChanged and written to the configuration file by _Closing.
    ''' </summary>
    Dim Color1, Color2 As String
    ''' <summary>
    ''' Set to 2 when a grid row is picked and to 0 after a delete attempt.
    ''' </summary>
    Dim estadoDetalle As Integer
    ''' <summary>
    ''' Row index in dtDocumento from the last grid click. EliminarDocumento does nothing while it
    ''' is negative.
    ''' </summary>
    Dim linea As Integer
    Dim newRow1 As DataRow
    Dim i As Integer
    ''' <summary>
    ''' Report scope chosen by right-clicking the report button: 0 means all employees and 1 means
    ''' only the current employee.
    ''' </summary>
    Dim tipo As Integer
    ''' <summary>
    ''' Temp JPG path of the shown image. This path is what AgregarDocumento sends as the document
    ''' image, and it is empty when there is no image.
    ''' </summary>
    Dim direccionImagen As String = ""
    Dim direccionTemporal As String = ""
    ''' <summary>
    ''' Temp RTF path written by CargarLineaDocumento. Each reset deletes the file at this path.
    ''' </summary>
    Dim direccionArchivo As String = ""
    ''' <summary>
    ''' An Image created by Image.FromStream needs its stream to stay open while the image is used,
    ''' so the stream is kept in a field and not in a local variable.
    ''' </summary>
    Dim MemoryFile As MemoryStream
    Dim datos() As Byte

    ''' <summary>
    ''' Refresh repaints through OnPaintBackground, so the gradient follows the new colour at once.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Si el color cambio haremos un Refresh para repintar el Formulario.
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ' Pinta el fondo del formulario a modo de degrade.
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Brocha As Brush = Nothing
        ' Creating a LinearGradientBrush throws on an empty rectangle, for example when the form
        ' is minimized. The empty Catch then skips painting for that pass.
        Try
            ' Creamos la Brocha 
            Brocha = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)

            ' Pintamos el Rectangulo.
            e.Graphics.FillRectangle(Brocha, Me.ClientRectangle)
        Catch
        Finally
            ' Siempre destruimos la brocha.
            If Not Brocha Is Nothing Then
                Brocha.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the table style so that the description column width follows the new grid width.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
        MakeStyleDocumento()
        dgDocumento.Refresh()
    End Sub

    Private Sub Configuraciones()
        Dim ass As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim xmlPath As String
        xmlPath = ass.Location
        Dim nuevoArchivo As String = xmlPath
        nuevoArchivo = System.IO.Path.GetDirectoryName(xmlPath)
        Dim PathCfg As New IO.FileInfo(nuevoArchivo & "\ElriVo.xml")
        Dim xDoc As New Xml.XmlDocument
        xDoc.Load(PathCfg.FullName)
        Dim item As Xml.XmlNode
        ' Settings live in ElriVo.xml beside the executing assembly, as add elements under
        ' configuration/Usuario keyed by the form name. "Documentos" holds "1" for maximized, and
        ' "DocumentosColor1" and "DocumentosColor2" hold colour names. The file and both elements
        ' must exist or loading the form throws.
        For Each item In xDoc("configuration")("Usuario")
            ' Keys are compared case-sensitively with the form name. An add element without a key
            ' or value attribute makes GetNamedItem return Nothing, and the .Value access then
            ' throws.
            If item.Name = "add" Then
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If item.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    TopLeftColor.Color = Drawing.Color.FromName(item.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    BottomRightColor.Color = Drawing.Color.FromName(item.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies the reverse of Configuraciones: it writes the window state as "1" or "0" and the two
    ''' colour names, and saves the whole file. After that it drops the image and deletes both temp
    ''' files, ignoring any failure.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim ass As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim xmlPath As String
        xmlPath = ass.Location
        Dim nuevoArchivo As String = xmlPath
        nuevoArchivo = System.IO.Path.GetDirectoryName(xmlPath)
        Dim PathCfg As New IO.FileInfo(nuevoArchivo & "\ElriVo.xml")
        Dim xDoc As New Xml.XmlDocument
        xDoc.Load(PathCfg.FullName)
        Dim item As Xml.XmlNode
        For Each item In xDoc("configuration")("Usuario")
            If item.Name = "add" Then
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' A minimized window is saved as "0", so the next load opens it as Normal.
                    If Me.WindowState = FormWindowState.Maximized Then
                        item.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        item.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    item.Attributes.GetNamedItem("value").Value = Color1
                End If
                If item.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    item.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        xDoc.Save(PathCfg.FullName)
        Try
            PictureBox1.Image.Dispose()
            File.Delete(direccionTemporal)
        Catch ex As Exception
        Finally
            PictureBox1.Image = Nothing
        End Try
        Try
            File.Delete(direccionArchivo)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Texto attaches this as a KeyPress handler. Character code 27 is Escape.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Tecla As Short = Asc(e.KeyChar)
        If Tecla = 27 Then Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the employee list only on the first call. AsignarDataBinds then shows the first
    ''' employee and that employee's documents.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos = True Then
            dtCodigo.Rows.Clear()
            dtCodigo = sentDocumento.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' A Tag of 0 means that no employee is chosen for TextBox1 and that the edit area holds a new
    ''' document for TextBox2. AgregarDocumento inserts when TextBox2.Tag is 0.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Tag = 0
        TextBox2.Text = ""
        Label2.Text = ""
        direccionImagen = ""
        direccionTemporal = ""
        direccionArchivo = ""

        ' dtDocumento must already exist here, so Texto has to run before this method.
        dtDocumento.Rows.Clear()
        dgDocumento.DataSource = Nothing
        dgDocumento.TableStyles.Clear()
        Try
            File.Delete(direccionTemporal)
        Catch ex As Exception
        Finally
            PictureBox1.Image = Nothing
        End Try
        Try
            File.Delete(direccionArchivo)
        Catch ex As Exception
        Finally
            TextBox3.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Creates the two empty tables that Limpiar and VerificarDatos later clear. This is why _Load
    ''' calls this method first.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDocumento = New DataTable("DOCUMENTO")

        Label1.Text = "Empleado"
        Label3.Text = "Descripción"
        Label4.Text = "Archivo"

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

        ' Si toca ESC cierra el formulario
        AddHandler KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' The order matters. Texto creates the tables, Limpiar resets the fields, and Configuraciones
    ''' applies the saved window state and colours. VerificarDatos then loads the employees and the
    ''' first employee's documents.
    ''' </summary>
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
        infDocumento()
    End Sub
    ''' <summary>
    ''' Any answer other than "2" selects all employees, and that includes Cancel, which makes
    ''' InputBox return an empty string.
    ''' </summary>
    Private Sub cmdReporte_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdReporte.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim opciones As String
            opciones = InputBox("Ingrese el tipo de reporte" & vbCrLf & "1 De todos los Empleados" & vbCrLf & "2 Sólo de este Empleado")
            If opciones = "2" Then
                tipo = 1
            Else
                tipo = 0
            End If
        End If
    End Sub

    Private Sub Volcar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Volcar2.Click
        AgregarDocumento()
    End Sub
    Private Sub Borrar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Borrar2.Click
        EliminarDocumento()
    End Sub

    ''' <summary>
    ''' Returns at once when the current employee has no documents loaded. Otherwise, after
    ''' confirmation, it calls sentDocumento.Eliminar with document code 0, where EliminarDocumento
    ''' passes the selected code. The prompt asks about deleting all records.
    ''' </summary>
    Private Sub Eliminar()
        If dtDocumento.Rows.Count = 0 Then : Exit Sub : End If

        If Val(TextBox1.Tag) <> 0 Then
            Dim mensaje As New frmMensaje
            mensaje.lblMensaje.Text = "¿Está seguro de eliminar todos los registros?"
            mensaje.ShowDialog()
            If mensaje.DialogResult = Windows.Forms.DialogResult.Yes Then
                If sentDocumento.Eliminar(Val(TextBox1.Tag), 0) = True Then
                    Principal.Mensaje("Registros Eliminados")
                    Me.CargarDocumento()
                Else
                    Principal.Mensaje("Registro no fue Eliminado")
                End If
            End If
            mensaje.Dispose()
        End If
        ' Runs on every path past the first guard, so the edit area is reset even when the user
        ' answers No.
        AgregarNuevoDocumento()
    End Sub
    Private Sub Primero()
        VerificarDatos()
        ' Setting the position and then calling AsignarDataBinds is what copies the new current
        ' row into the fields.
        Me.BindingContext.Item(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub
    Private Sub Anterior()
        VerificarDatos()
        ' CurrencyManager clamps Position to the valid range. Pressing Anterior on row 0 stays on
        ' row 0, and pressing Siguiente on the last row stays there.
        Me.BindingContext.Item(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub
    Private Sub Siguiente()
        VerificarDatos()
        Me.BindingContext.Item(dtCodigo).Position += 1
        AsignarDataBinds()
    End Sub
    Private Sub Ultimo()
        VerificarDatos()
        Me.BindingContext.Item(dtCodigo).Position = Me.BindingContext.Item(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub
    ''' <summary>
    ''' Buscar_Tabla reports its choice in Campo_clave_tablas, and 0 leaves the current employee in
    ''' place.
    ''' </summary>
    Private Sub Buscar()
        Buscar_Tabla("EMPLEADO", "APELLIDO", "CODEMPLEADO", "NUMEMPLEADO", "Buscar Empleado", "", "", "", "NOMBRE", "Nombre", "DOCUMENTOIDENTIDAD", "DNI", "NUMEROIPS", "Número IPS", "", "")
        If Campo_clave_tablas = 0 Then : Exit Sub : End If

        TextBox1.Tag = Campo_clave_tablas
        ' Fills the fields by lookup and does not move the dtCodigo position, so the navigation
        ' buttons continue from where they were.
        AsignarDataBindsBuscar()
    End Sub

    ''' <summary>
    ''' Besides removing the bindings, this drops the shown image and deletes the temp files.
    ''' Calling it before and after a load therefore also clears the previous document's files.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        TextBox3.DataBindings.Clear()
        Label2.DataBindings.Clear()
        Try
            File.Delete(direccionTemporal)
        Catch ex As Exception
        Finally
            PictureBox1.Image = Nothing
        End Try
        Try
            File.Delete(direccionArchivo)
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adding each binding pulls the value from dtCodigo's current row. Removing the bindings after
    ''' CargarDocumento means later typing in TextBox1 is not written back into the employee list.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()
        TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODEMPLEADO"))
        TextBox1.DataBindings.Add(New Binding("Text", dtCodigo, "NUMEMPLEADO"))
        Label2.DataBindings.Add(New Binding("Text", dtCodigo, "EMPLEADO"))

        CargarDocumento()
        LimpiarDatabinds()
    End Sub
    Private Sub AsignarDataBindsBuscar()
        LimpiarDatabinds()
        ' Val turns an empty or non-numeric Tag into 0 before the code is passed as text.
        TextBox1.Text = funcion.Descripcion_Tabla("NUMEMPLEADO", "EMPLEADO", "CODEMPLEADO", CStr(Val(TextBox1.Tag)), Principal.EmpCodigo)
        Label2.Text = funcion.Descripcion_Tabla("LTRIM(APELLIDO +' '+ NOMBRE)", "EMPLEADO", "CODEMPLEADO", CStr(Val(TextBox1.Tag)), Principal.EmpCodigo)
        CargarDocumento()
        LimpiarDatabinds()
    End Sub


    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim Tecla As Short = Asc(e.KeyChar)
        ' Characters that StringCadena does not contain are swallowed through Tecla = 0. Enter
        ' moves to the description box, and "*" (code 42) opens the employee lookup.
        If InStr(StringCadena, Chr(Tecla)) = 0 Then
            Tecla = 0
        Else
            If Tecla = 13 Then TextBox2.Focus()
            If Tecla = 42 Then
                Dim Buscar As New BuscarCodigo
                ' The lookup dialog takes its table and column names from these shared variables,
                ' so they must be set before ShowDialog.
                CodigoBus = "CODEMPLEADO"
                DescripcionBus = "LTRIM(APELLIDO +' '+ NOMBRE)"
                NumCodigoBus = "NUMEMPLEADO"
                NombretablaBus = "EMPLEADO"
                Buscar.ShowDialog()
                If Buscar.DialogResult = DialogResult.OK Then
                    Dim Resultado As parametros = Buscar.ResultadoBusqueda
                    TextBox1.Tag = Resultado.CodBuscar
                    TextBox1.Text = funcion.Descripcion_Tabla("NUMEMPLEADO", "EMPLEADO", "CODEMPLEADO", Resultado.CodBuscar, Principal.EmpCodigo)
                    Label2.Text = funcion.Descripcion_Tabla("LTRIM(APELLIDO +' '+ NOMBRE)", "EMPLEADO", "CODEMPLEADO", Resultado.CodBuscar, Principal.EmpCodigo)
                    CargarDocumento()
                End If
                Buscar.Dispose()
                ' Marks "*" as handled so that it is never typed into the box.
                Tecla = 0
            End If
        End If
        If Tecla = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim Tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Tecla)) = 0 Then
            Tecla = 0
        Else
            ' Enter in the description box saves the document, and Tecla = 0 keeps the key from
            ' reaching the control.
            If Tecla = 13 Then
                Tecla = 0
                AgregarDocumento()
            End If
        End If
        If Tecla = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Up and Down both just move focus to the description box. TextBox2_KeyDown does the reverse.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Dim Tecla As Keys = e.KeyCode
        If Tecla = Keys.Up Then
            TextBox2.Focus()
            e.Handled = True
        End If
        If Tecla = Keys.Down Then
            TextBox2.Focus()
            e.Handled = True
        End If

    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Dim Tecla As Keys = e.KeyCode
        If Tecla = Keys.Up Then
            TextBox1.Focus()
            e.Handled = True
        End If
        If Tecla = Keys.Down Then
            TextBox1.Focus()
            e.Handled = True
        End If

    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim resultado As String = funcion.validacion_codigo_tabla_dependiente(Me.cmdEliminar, TextBox1, Label2, "CODEMPLEADO", "EMPLEADO", "LTRIM(APELLIDO +' '+ NOMBRE)", "NUMEMPLEADO", EmpCodigo)
        Mensaje(resultado)
    End Sub

    ''' <summary>
    ''' tipo chooses the scope, and the current employee code is passed in both cases. The report
    ''' opens maximized and non-modal, so this form stays usable.
    ''' </summary>
    Private Sub infDocumento()
        Ver = New VerInformes
        reporte = New Reportes.infDocumentos
        reporte.SetDataSource(informe.infDocumentos(tipo, Val(TextBox1.Tag)))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub
    ''' <summary>
    ''' Queries with Val(TextBox1.Tag), so an employee Tag of 0 asks for the documents of code 0.
    ''' </summary>
    Private Sub CargarDocumento()
        dtDocumento.Rows.Clear()
        dtDocumento = sentDocumento.DsRecorrerDocumento(Val(TextBox1.Tag))
        Try
            dgDocumento.DataSource = dtDocumento
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Runs inside Finally, so the grid is restyled and the edit area is reset even when
            ' the DataSource assignment throws.
            MakeStyleDocumento()
            If dtDocumento.Rows.Count <> 0 Then
                dgDocumento.DataSource = dtDocumento
                Dim gl As Integer
                ' Puts the cursor on the newest row. With 3 documents, gl is 2 and the cell is (2,
                ' 0).
                gl = dtDocumento.Rows.Count - 1
                Dim pp As New DataGridCell(gl, 0)
                dgDocumento.CurrentCell = pp
            Else
                ' With no rows, the style and the source are removed so that the grid shows
                ' nothing from the previous employee.
                dgDocumento.TableStyles.Clear()
                dgDocumento.DataSource = Nothing
            End If

            AgregarNuevoDocumento()
        End Try
    End Sub
    Private Sub MakeStyleDocumento()
        Dim ts As New DataGridTableStyle

        ' A DataGrid applies a table style only to a table whose name matches MappingName, so the
        ' loaded table must be named DOCUMENTO.
        ts.MappingName = "DOCUMENTO"
        ts.AlternatingBackColor = System.Drawing.Color.LightGray
        ts.AllowSorting = False
        ts.ReadOnly = True

        Dim gc1 As New DataGridTextBoxColumn
        gc1.MappingName = "FECHA"
        gc1.HeaderText = "FECHA"
        gc1.Width = 100
        ts.GridColumnStyles.Add(gc1)

        Dim gc2 As New DataGridImagenColumn
        gc2.MappingName = "IMAGEN"
        gc2.HeaderText = "IMAGEN"
        gc2.Width = 80
        ts.GridColumnStyles.Add(gc2)

        Dim gc3 As New DataGridTextBoxColumn
        gc3.MappingName = "CARCHIVO"
        gc3.HeaderText = "ARCHIVO"
        gc3.Width = 80
        ts.GridColumnStyles.Add(gc3)

        Dim gc4 As New DataGridTextMultiColumn
        gc4.MappingName = "DESCRIPCION"
        gc4.HeaderText = "DESCRIPCION"
        ' The description takes whatever width is left. A 600-pixel grid gives 600 − 80 − 80 − 80
        ' − 80 = 280.
        gc4.Width = dgDocumento.Width - gc3.Width - gc2.Width - 80 - 80
        ts.GridColumnStyles.Add(gc4)
        ts.SelectionBackColor = Color.PaleGreen
        ts.PreferredRowHeight = 80
        dgDocumento.ReadOnly = True
        dgDocumento.TableStyles.Clear()
        dgDocumento.TableStyles.Add(ts)
    End Sub


    ''' <summary>
    ''' Requires an employee number and a description. A TextBox2.Tag of 0 inserts a new document,
    ''' and any other value modifies the document with that code. Both paths send the temp image
    ''' path and the RTF path as they stand. On failure it returns and leaves the fields filled so
    ''' the user can retry. On success it resets the edit area and reloads the grid.
    ''' </summary>
    Private Sub AgregarDocumento()
        If TextBox1.Text.Trim = "" Then
            Principal.Mensaje("Ingrese un Empleado")
            TextBox1.Focus()
            Exit Sub
        End If
        If TextBox2.Text.Trim = "" Then
            Principal.Mensaje("Ingrese una descripción")
            TextBox2.Focus()
            Exit Sub
        End If
        ' Errors here, such as when no image is shown, are ignored. The disposed image leaves the
        ' box before the messages below let it paint.
        Try
            PictureBox1.Image.Dispose()
            PictureBox1.Image = Nothing
        Catch ex As Exception
        End Try

        If Val(TextBox2.Tag) = 0 Then
            ' The image is sent as the file path in direccionImagen, not as the picture shown,
            ' which was disposed just above. A document opened from the grid and saved unchanged
            ' sends back its own temp JPG.
            If sentDocumento.Insertar(Val(TextBox1.Tag), TextBox2.Text, Principal.UsuCodigo, Principal.EmpCodigo, direccionImagen, TextBox3.Text) = True Then
                Principal.Mensaje("Registro guardado correctamente")
            Else
                Principal.Mensaje("El registro no se ha guardado")
                Exit Sub
            End If
        Else
            If sentDocumento.Modificar(CStr(Val(TextBox2.Tag)), TextBox2.Text, Principal.UsuCodigo, direccionImagen, TextBox3.Text) = True Then
                Principal.Mensaje("Registro Modificado")
            Else
                Principal.Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If
        AgregarNuevoDocumento()
        CargarDocumento()
    End Sub
    ''' <summary>
    ''' Puts the edit area back into new-document mode with Tag 0. The temp files are deleted before
    ''' their paths are cleared, because clearing the paths first would lose the names of the files
    ''' to delete.
    ''' </summary>
    Private Sub AgregarNuevoDocumento()
        TextBox2.Tag = 0
        TextBox2.Text = ""
        TextBox3.Text = ""
        Try
            PictureBox1.Image.Dispose()
        Catch ex As Exception
        Finally
            PictureBox1.Image = Nothing
        End Try
        Try
            File.Delete(direccionTemporal)
        Catch ex As Exception
        Finally
        End Try
        Try
            File.Delete(direccionArchivo)
        Catch ex As Exception
        Finally
        End Try
        direccionImagen = ""
        direccionTemporal = ""
        direccionArchivo = ""
        TextBox2.Focus()
    End Sub
    ''' <summary>
    ''' CODIGO and DESCRIPCION are read outside any Try, so a bad linea throws to the caller.
    ''' dgDocumento_MouseUp catches that and restores the previous linea.
    ''' </summary>
    Private Sub CargarLineaDocumento()
        TextBox2.Tag = dtDocumento.Rows(linea).Item("CODIGO")
        TextBox2.Text = dtDocumento.Rows(linea).Item("DESCRIPCION")
        Try
            If Not PictureBox1.Image Is Nothing Then
                ' The old image is disposed before the new one is read. If the read then fails,
                ' the Catch clears the box so that it never holds a disposed image.
                PictureBox1.Image.Dispose()
            End If
            datos = dtDocumento.Rows(linea).Item("IMAGEN")
            MemoryFile = New MemoryStream(datos)
            PictureBox1.Image = Image.FromStream(MemoryFile)
            If PictureBox1.Image IsNot Nothing Then
                ' For example, employee "123" gives <temp folder>123.jpg. direccionTemporal holds
                ' the same path so that the next reset deletes this file.
                direccionImagen = IO.Path.GetTempPath() & TextBox1.Text & ".jpg"
                direccionTemporal = direccionImagen
                PictureBox1.Image.Save(direccionImagen)
            End If
        Catch ex As Exception
            PictureBox1.Image = Nothing
        Finally
        End Try
        Try
            datos = dtDocumento.Rows(linea).Item("ARCHIVO")
            ' Example: employee "123" with document code 45 gives <temp folder>123-45.rtf. A
            ' DBNull ARCHIVO fails the cast and a zero-length one fails File.Create, whose buffer
            ' size must be positive. Both leave TextBox3 empty.
            TextBox3.Text = IO.Path.GetTempPath() & TextBox1.Text & "-" & TextBox2.Tag & ".rtf"
            direccionArchivo = IO.Path.GetTempPath() & TextBox1.Text & "-" & TextBox2.Tag & ".rtf"
            Dim ofile As FileStream
            ofile = File.Create(direccionArchivo, datos.Length)
            ofile.Write(datos, 0, datos.Length)
            ofile.Close()
        Catch ex As Exception
            TextBox3.Text = ""
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' When no document is loaded in the edit area, it only deselects the grid row and returns
    ''' focus. Otherwise it asks for confirmation and deletes by employee code and document code,
    ''' and it shows any exception as a message.
    ''' </summary>
    Private Sub EliminarDocumento()
        If linea < 0 Then : Exit Sub : End If

        Dim mensaje As frmMensaje
        If TextBox2.Text = "" Then
            Try
                dgDocumento.UnSelect(dgDocumento.CurrentRowIndex)
            Catch
            Finally
                TextBox2.Focus()
            End Try
            Exit Sub
        Else
            mensaje = New frmMensaje
            mensaje.lblMensaje.Text = "Desea eliminar este detalle?"
        End If
        mensaje.ShowDialog()
        If mensaje.DialogResult = Windows.Forms.DialogResult.Yes Then
            Try
                If sentDocumento.Eliminar(Val(TextBox1.Tag), Val(TextBox2.Tag)) = True Then
                    AgregarNuevoDocumento()
                    CargarDocumento()
                    Principal.Mensaje("Registro Eliminado")
                Else
                    Principal.Mensaje("Registro no fue Eliminado")
                End If
            Catch ex As Exception
                Principal.Mensaje(ex.Message)
            End Try
            estadoDetalle = 0
        Else
            ' On No, the selection is removed but the document stays loaded in the edit fields.
            dgDocumento.UnSelect(dgDocumento.CurrentRowIndex)
        End If
        mensaje.Dispose()
    End Sub

    Private Sub dgDocumento_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDocumento.MouseUp
        Dim saveField As Integer
        Try
            Dim myDataGrid As DataGrid
            myDataGrid = sender

            Dim myHitTest As DataGrid.HitTestInfo
            ' Clicking a header or empty grid space gives row −1. Rows(−1) then throws inside
            ' CargarLineaDocumento, and the Catch restores the previous linea.
            myHitTest = myDataGrid.HitTest(e.X, e.Y)
            saveField = linea
            linea = myHitTest.Row
            dgDocumento.Select(myHitTest.Row)
            estadoDetalle = 2
            CargarLineaDocumento()
        Catch
            linea = saveField
        Finally
            TextBox2.Focus()
        End Try

    End Sub
    ''' <summary>
    ''' Volcar2 and Borrar2 carry the click handlers. Each one becomes visible only while the
    ''' pointer is over its button, and it swaps back on MouseLeave.
    ''' </summary>
    Private Sub Volcar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Volcar1.MouseMove
        Volcar1.Visible = False
        Volcar2.Visible = True
    End Sub

    Private Sub Volcar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Volcar2.MouseLeave
        Volcar1.Visible = True
        Volcar2.Visible = False
    End Sub

    Private Sub Borrar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Borrar1.MouseMove
        Borrar1.Visible = False
        Borrar2.Visible = True
    End Sub

    Private Sub Borrar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Borrar2.MouseLeave
        Borrar1.Visible = True
        Borrar2.Visible = False
    End Sub

    ''' <summary>
    ''' Repaints the picture each time the form becomes active again.
    ''' </summary>
    Private Sub Documentos_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        PictureBox1.Refresh()
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Imagenes.MostrarImagen(TopLeftColor.Color, BottomRightColor.Color, "Código", "Descripción", TextBox1.Text, Label2.Text, PictureBox1.Image, direccionImagen)
    End Sub

    Private Sub dgDocumento_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDocumento.Scroll
        TextBox2.Focus()
    End Sub

    ''' <summary>
    ''' Opens the current RTF path in the Texto form. After the form closes, an empty direccion
    ''' clears the field, and any other value replaces it. AgregarDocumento then saves the file at
    ''' the resulting path.
    ''' </summary>
    Private Sub TextBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.Click
        Dim abrir As New Texto
        abrir.direccion = TextBox3.Text
        abrir.MenuItem4.Visible = False
        abrir.ShowDialog()
        If abrir.direccion = "" Then
            TextBox3.Text = ""
        Else
            TextBox3.Text = abrir.direccion
        End If
        TextBox2.Focus()
    End Sub
End Class
