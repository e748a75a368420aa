' Maintains vacation scales (from-years, to-years, days) through a Windows form that shows one
' record at a time and saves, edits, deletes, searches and reports them through
' SentEscalaVacaciones.EscalaVacaciones. dtCodigo holds the key list and drives navigation through
' the form's BindingContext. AsignarDataBinds reads the current key and fetches that record's
' values into the three NumericUpDown controls. The CargarDatos flag makes VerificarDatos reload
' the key list only after a save, cancel or delete. The Grabar button's caption selects insert or
' update. Window state and the two gradient colors are read from ElriVo.xml on load and written
' back on closing.
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Imports System.Resources
Imports SentEscalaVacaciones

Public Class EscalaVacaciones
    Dim objEscalaVacaciones As New SentEscalaVacaciones.EscalaVacaciones
    ''' <summary>
    ''' When True, the next VerificarDatos call reloads dtCodigo. It starts True so the first load
    ''' fetches data, and is set back to True after any change so navigation sees fresh rows.
    ''' </summary>
    Dim CargarDatos As Boolean = True

    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

#Region " Propiedades    "
    'PROPIEDADES DEL FONDO DEL FORMULARIO
    Dim Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Repaints the gradient and keeps the current color names in Color1 and Color2. These two
    ''' fields are filled only here, and _Closing writes them to the XML file.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' The brush is disposed in Finally, and any drawing error is swallowed so painting never
    ''' throws.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As Drawing.Brush
        Try
            b = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch
        Finally
            If (Not b Is Nothing) Then
                b.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A gradient brush is sized to the client rectangle, so each resize needs a full repaint to
    ''' stretch the gradient to the new size.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from beside the running assembly. Under configuration/Usuario, the add
    ''' entry whose key is the form name holds "1" for maximized. The keys with "Color1" and
    ''' "Color2" appended hold color names. Entries with other keys are ignored.
    ''' </summary>
    Private Sub Configuraciones()
        ' The file path is built from the executing assembly's folder, so the settings file is
        ' expected next to the program. Load throws if the file is missing or is not valid XML.
        ' Each add node must carry both key and value attributes.
        Dim asm As Reflection.Assembly
        Dim doc As XmlDocument
        Dim InfoArchivo As FileInfo
        Dim NodoInfo, currentNode As XmlNode

        asm = Reflection.Assembly.GetExecutingAssembly()

        'Levantamos el archivo donde se guarda si esta maximizado o no
        Dim Ruta As String = asm.Location
        Dim App As String = Ruta
        App = System.IO.Path.GetDirectoryName(Ruta)
        InfoArchivo = New FileInfo(App & "\ElriVo.xml")

        doc = New XmlDocument
        doc.Load(InfoArchivo.FullName)
        For Each currentNode In doc("configuration")("Usuario")
            NodoInfo = currentNode
            If NodoInfo.Name = "add" Then
                If NodoInfo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If NodoInfo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If NodoInfo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(NodoInfo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If NodoInfo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(NodoInfo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones. It reloads ElriVo.xml, overwrites the value attribute of the
    ''' matching add entries and saves the file. Only existing entries are updated, so a key missing
    ''' from the file is never created. Any state other than Maximized, including minimized, is
    ''' stored as "0".
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim asm As Reflection.Assembly
        Dim doc As XmlDocument
        Dim InfoArchivo As FileInfo
        Dim NodoInfo, currentNode As XmlNode

        asm = Reflection.Assembly.GetExecutingAssembly()

        'Levantamos el archivo donde se guarda si esta maximizado o no
        Dim Ruta As String = asm.Location
        Dim App As String = Ruta
        App = System.IO.Path.GetDirectoryName(Ruta)
        InfoArchivo = New FileInfo(App & "\ElriVo.xml")

        doc = New XmlDocument
        doc.Load(InfoArchivo.FullName)
        For Each currentNode In doc("configuration")("Usuario")
            NodoInfo = currentNode
            If NodoInfo.Name = "add" Then
                If NodoInfo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        NodoInfo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        NodoInfo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If NodoInfo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    NodoInfo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If NodoInfo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    NodoInfo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        doc.Save(InfoArchivo.FullName)
    End Sub
#End Region

    ''' <summary>
    ''' Closes the form on Escape (character code 27). Texto attaches it to the form's KeyPress
    ''' event.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If tecla = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Browse mode: everything except Grabar and Cancelar is enabled.
    ''' </summary>
    Private Sub HabilitarBotones()
        Me.cmdNuevo.Enabled = True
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

    End Sub

    ''' <summary>
    ''' Edit mode: the exact inverse of HabilitarBotones. Navigation, search and report are blocked
    ''' so the record being edited cannot change underneath it.
    ''' </summary>
    Private Sub DeshabilitarBotones()
        Me.cmdNuevo.Enabled = False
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
    End Sub

    ''' <summary>
    ''' dtCodigo is the navigable list of keys (CODVACACION). dtDescripcion holds the single record
    ''' fetched for the current key. Texto creates both, and they must exist before VerificarDatos
    ''' or AsignarDataBinds run.
    ''' </summary>
    Dim dtCodigo As DataTable
    Dim dtDescripcion As DataTable

    ''' <summary>
    ''' Reloads the key list for Principal.EmpCodigo only when CargarDatos is set, then shows the
    ''' current row and clears the flag. Each navigation method calls it first, so a pending reload
    ''' happens before the position moves.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos = True Then
            dtCodigo.Rows.Clear()
            dtCodigo = objEscalaVacaciones.DsRecorrerCodigo(Principal.EmpCodigo)
            AsignarDataBinds() 'Refrescamos los datos que se muestran a medida que nos movemos por el DataTable
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Resets the three inputs to zero and clears the year label for Desde.
    ''' </summary>
    Private Sub Limpiar()
        NumericUpDown1.Text = 0
        NumericUpDown2.Text = 0
        NumericUpDown3.Text = 0
        Label4.Text = ""
    End Sub

    ''' <summary>
    ''' Creates the two empty DataTables and sets the captions, tooltips and read-only inputs. It
    ''' must run before VerificarDatos, which clears dtCodigo's rows. The Grabar caption set here is
    ''' the "insert" mode that Grabar tests for.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Me.Label1.Text = "Desde"
        Label2.Text = "Hasta"
        Label3.Text = "Días"
        Label4.Text = ""
        Label5.Text = ""

        NumericUpDown1.ReadOnly = True
        NumericUpDown2.ReadOnly = True
        NumericUpDown3.ReadOnly = True

        Me.cmdNuevo.Text = "&Nuevo"
        Me.cmdModificar.Text = "&Modificar"
        Me.cmdGrabar.Text = "&Grabar"
        Me.cmdCancelar.Text = "&Cancelar"
        Me.cmdEliminar.Text = "&Eliminar"
        Me.cmdBuscar.Text = "&Buscar"
        Me.cmdPrimero.Text = "&Primero"
        Me.cmdAnterior.Text = "&Anterior"
        Me.cmdSiguiente.Text = "&Siguiente"
        Me.cmdUltimo.Text = "&Ultimo"

        Me.Tool1.SetToolTip(Me.cmdNuevo, "Crea un registro nuevo")
        Me.Tool1.SetToolTip(Me.cmdModificar, "Modifica un registro")
        Me.Tool1.SetToolTip(Me.cmdGrabar, "Graba los datos introducidos")
        Me.Tool1.SetToolTip(Me.cmdCancelar, "Cancela la acción actual")
        Me.Tool1.SetToolTip(Me.cmdEliminar, "Elimina un registro")
        Me.Tool1.SetToolTip(Me.cmdPrimero, "Se ubica en el primer registro")
        Me.Tool1.SetToolTip(Me.cmdAnterior, "Se ubica en el registro anterior al actual")
        Me.Tool1.SetToolTip(Me.cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Me.Tool1.SetToolTip(Me.cmdUltimo, "Se ubica en el último registro")
        Me.Tool1.SetToolTip(Me.cmdBuscar, "Busca registros")

        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' The order matters: limits come first, then Limpiar and Texto prepare the controls and
    ''' tables. Configuraciones applies the saved window state and colors, and VerificarDatos loads
    ''' and shows the first record.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        NumericUpDown1.Minimum = 0
        NumericUpDown1.Maximum = 9998

        NumericUpDown2.Minimum = 0
        NumericUpDown2.Maximum = 9998

        NumericUpDown3.Minimum = 0
        NumericUpDown3.Maximum = 9998

        Limpiar()
        Call Principal.AsignarEventos(Me)
        Texto()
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

    Private Sub cmdBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        infEscalaVacaciones()
    End Sub

    ''' <summary>
    ''' Enters edit mode with empty fields. cmdGrabar keeps the "&amp;Grabar" caption, so Grabar
    ''' will insert.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        NumericUpDown1.Focus()

    End Sub

    ''' <summary>
    ''' The changed caption "&amp;Grabar Mod." is what makes Grabar call Modificar instead of
    ''' Insertar. The key used is the one already stored in NumericUpDown1.Tag.
    ''' </summary>
    Private Sub Modificar()
        DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        NumericUpDown1.Focus()

    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure. Desde and Hasta must be nonzero and Desde
    ''' may not exceed Hasta; equal values pass, for example 5 to 5. Days must be nonzero. For
    ''' example, Desde 5 with Hasta 3 shows the range message and nothing is saved.
    ''' </summary>
    Private Sub Grabar()
        If Me.NumericUpDown1.Value = 0 Then
            Principal.Mensaje("Ingrese una Escala")
            Exit Sub
        End If
        If Me.NumericUpDown2.Value = 0 Then
            Principal.Mensaje("Ingrese una Escala")
            Exit Sub
        End If
        If Me.NumericUpDown1.Value > Me.NumericUpDown2.Value Then
            Principal.Mensaje("El hasta debe ser mayor al desde")
            Exit Sub
        End If
        If Me.NumericUpDown3.Value = 0 Then
            Principal.Mensaje("Ingrese un día")
            Exit Sub
        End If

        ' The caption decides insert or update. On a failed save the method exits while still in
        ' edit mode, so the user can correct the values and retry.
        If cmdGrabar.Text = "&Grabar" Then
            If objEscalaVacaciones.Insertar(Convert.ToInt64(NumericUpDown1.Value),
                                             Convert.ToInt64(NumericUpDown2.Value),
                                             Convert.ToInt64(NumericUpDown3.Value),
                                             Principal.UsuCodigo, Principal.EmpCodigo) Then

                Principal.Mensaje("Registro guardado correctamente")
            Else
                Principal.Mensaje("El registro no se ha guardado")
                Exit Sub
            End If
        Else
            If objEscalaVacaciones.Modificar(Val(NumericUpDown1.Tag),
                                              Convert.ToInt64(NumericUpDown1.Value),
                                              Convert.ToInt64(NumericUpDown2.Value),
                                              Convert.ToInt64(NumericUpDown3.Value),
                                              Principal.UsuCodigo) Then

                Principal.Mensaje("Registro Modificado")
            Else
                Principal.Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If


        ' After a successful save the form returns to browse mode and marks the key list stale.
        ' After an update only the caption is restored and the reload waits for the next
        ' navigation. After an insert the list is reloaded at once and the form moves to its last
        ' row.
        HabilitarBotones()

        Me.cmdNuevo.Focus()

        CargarDatos = True

        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else

            Limpiar()
            VerificarDatos()
            Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
            AsignarDataBinds()
        End If
    End Sub

    ''' <summary>
    ''' Discards the edit the same way a save ends: browse mode, stale list and caption reset. After
    ''' a cancelled insert the fields are cleared and the current row is shown again.
    ''' </summary>
    Private Sub Cancelar()
        HabilitarBotones()
        Me.cmdNuevo.Focus()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
            VerificarDatos()
        End If
    End Sub

    ''' <summary>
    ''' Runs only when a record appears loaded (Desde nonzero) and the user answers Yes. The key
    ''' comes from NumericUpDown1.Tag. After a successful delete the list is reloaded and the
    ''' current row is shown.
    ''' </summary>
    Private Sub Eliminar()
        If Me.NumericUpDown1.Value <> 0 Then
            Dim frm As New frmMensaje
            frm.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            frm.ShowDialog()
            If frm.DialogResult = DialogResult.Yes Then
                If objEscalaVacaciones.Eliminar(Val(NumericUpDown1.Tag)) Then
                    Limpiar()
                    CargarDatos = True
                    VerificarDatos()
                    Principal.Mensaje("Registro Eliminado")
                Else
                    Principal.Mensaje("Registro no fue Eliminado")
                End If
            End If
            frm.Dispose()
        End If
        Me.cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' The navigation methods move the CurrencyManager of dtCodigo and then redisplay. The manager
    ''' keeps Position within 0 to Count - 1, so Anterior on the first row stays on row 0.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = 0
        AsignarDataBinds() 'Refrescamos los datos que se muestran a medida que nos movemos por el DataTable
    End Sub

    Private Sub Anterior()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Position - 1
        AsignarDataBinds()
    End Sub

    Private Sub Siguiente()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Position + 1
        AsignarDataBinds()
    End Sub

    Private Sub Ultimo()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub

    ''' <summary>
    ''' Opens the shared search over ESCALAVACACIONES, listing entries by days and year range with
    ''' CODVACACION as the key. The chosen key is read back from MdBuscador.Campo_clave_tablas, and
    ''' zero leaves the form unchanged. The key is stored in Tag so that Modificar and Eliminar act
    ''' on the found record.
    ''' </summary>
    Private Sub Buscar()
        MdBuscador.Buscar_Tabla("ESCALAVACACIONES", "CAST(CANTIDADDIAS AS VARCHAR) +' Dias - ' + CAST(DESDE AS VARCHAR) +' a '+ CAST(HASTA AS VARCHAR) + ' Años'", "CODVACACION", "CANTIDADDIAS", "Buscar Escala de Vacación", "", "", "", "", "", "", "", "", "", "", "")
        If MdBuscador.Campo_clave_tablas <> 0 Then
            NumericUpDown1.Tag = MdBuscador.Campo_clave_tablas
            AsignarDataBindsBuscar(MdBuscador.Campo_clave_tablas)
        End If
    End Sub

    Private Sub LimpiarDatabinds()
        NumericUpDown1.DataBindings.Clear()
        NumericUpDown2.DataBindings.Clear()
        NumericUpDown3.DataBindings.Clear()
    End Sub

    ''' <summary>
    ''' Binding Tag to dtCodigo copies the current row's CODVACACION into Tag, which is then used to
    ''' fetch that record. The three value bindings copy DESDE, HASTA and CANTIDADDIAS into the
    ''' controls. The final LimpiarDatabinds detaches them, so the displayed values stay but later
    ''' edits are not tied to the tables.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()

        NumericUpDown1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODVACACION"))
        dtDescripcion.Rows.Clear()
        dtDescripcion = objEscalaVacaciones.DsRecorrerDescripcion(Val(NumericUpDown1.Tag))

        NumericUpDown1.DataBindings.Add(New Binding("Value", dtDescripcion, "DESDE"))
        NumericUpDown2.DataBindings.Add(New Binding("Value", dtDescripcion, "HASTA"))
        NumericUpDown3.DataBindings.Add(New Binding("Value", dtDescripcion, "CANTIDADDIAS"))


        LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Same as AsignarDataBinds, but for a key given directly from the search instead of the
    ''' current navigation row. The dtCodigo position is not moved.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)

        LimpiarDatabinds()

        dtDescripcion.Rows.Clear()
        dtDescripcion = objEscalaVacaciones.DsRecorrerDescripcion(parametro)

        NumericUpDown1.DataBindings.Add(New Binding("Value", dtDescripcion, "DESDE"))
        NumericUpDown2.DataBindings.Add(New Binding("Value", dtDescripcion, "HASTA"))
        NumericUpDown3.DataBindings.Add(New Binding("Value", dtDescripcion, "CANTIDADDIAS"))

        LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Chooses the singular or plural year label for Desde and Hasta: 0 clears the label, 1 gives
    ''' "Año" and 3 gives "Años". The days field is not handled here.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged, NumericUpDown2.ValueChanged

        Select Case NumericUpDown1.Value
            Case Is = 0
                Label4.Text = ""
            Case Is = 1
                Label4.Text = "Año"
            Case Is > 1
                Label4.Text = "Años"
        End Select

        Select Case NumericUpDown2.Value
            Case Is = 0
                Label5.Text = ""
            Case Is = 1
                Label5.Text = "Año"
            Case Is > 1
                Label5.Text = "Años"
        End Select
    End Sub

    ''' <summary>
    ''' Discards any character not found in Principal.StringCadena by setting Handled. Enter (code
    ''' 13), when allowed by that string, moves focus on to Hasta.
    ''' </summary>
    Private Sub NumericUpDown1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumericUpDown1.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(Principal.StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                NumericUpDown2.Focus()
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub

    Private Sub NumericUpDown2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumericUpDown2.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(Principal.StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                NumericUpDown3.Focus()
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter moves to Grabar while editing, and otherwise to Nuevo, since Grabar is disabled in
    ''' browse mode.
    ''' </summary>
    Private Sub NumericUpDown3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumericUpDown3.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(Principal.StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                If cmdGrabar.Enabled = True Then
                    cmdGrabar.Focus()
                Else
                    cmdNuevo.Focus()
                End If
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Builds a new viewer and report each time and fills the report from
    ''' Principal.informe.infEscalaVacaciones(). The viewer is shown maximized without the group
    ''' tree and non-modal, so this form stays usable.
    ''' </summary>
    Private Sub infEscalaVacaciones()
        Principal.Ver = New VerInformes
        Principal.reporte = New Reportes.infEscalaVacaciones
        Principal.reporte.SetDataSource(Principal.informe.infEscalaVacaciones())
        Principal.Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Principal.Ver.MyCrystalReportViewer1.ReportSource = Principal.reporte
        Principal.Ver.WindowState = FormWindowState.Maximized
        Principal.Ver.Show()
    End Sub
End Class
