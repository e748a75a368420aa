' Maintains one numeric value per year and month for the current company (Principal.EmpCodigo),
' shown in three spinners: year, month and a day count. Rows come from sentDiasHabiles:
' DsRecorrerCodigo fills dtCodigo with the year/month rows, and AsignarDataBinds copies the
' current row into the spinners and looks up the matching day count. Grabar, Eliminar and the
' navigation buttons act on those spinner values. The CargarDatos flag and the caption of
' cmdGrabar together carry the form's state between calls. Window state and gradient colours are
' read from, and saved to, ElriVo.xml beside the assembly.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.ComponentModel

Public Class DiasHabilesMes
    Inherits System.Windows.Forms.Form

#Region " Codigo generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' When True, the next VerificarDatos reloads dtCodigo. Save, cancel and delete set it back to
    ''' True so the next navigation sees their changes; a load clears it so later navigation reuses
    ''' the cached table.
    ''' </summary>
    Private CargarDatos As Boolean = True

    ''' <summary>
    ''' Single data-access object used for every read, insert, update and delete on this form.
    ''' </summary>
    Dim sentDiasHabiles As New SentDiasHabilies.DiasHabiliesMes
    ''' <summary>
    ''' dtCodigo holds the year/month rows, and its BindingContext position is the current record
    ''' for navigation. dtDescripcion holds the day-count rows for one year and month.
    ''' </summary>
    Private dtCodigo As DataTable
    Private dtDescripcion As DataTable
    ''' <summary>
    ''' Colour names that _Closing writes back to the XML file; only ColorChanged assigns them.
    ''' </summary>
    Private Color1, Color2 As String

#End Region

    ''' <summary>
    ''' The refresh repaints the gradient with the new colours, and the names are kept so they can
    ''' be saved on close.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the client area with a diagonal gradient from TopLeftColor to BottomRightColor. An
    ''' exception while painting is caught, so the background is just left unpainted, and the brush
    ''' is disposed in Finally either way.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush
        Try
            br = New LinearGradientBrush( _
               Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        Catch
        Finally
            If Not br Is Nothing Then
                br.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so every resize has to repaint the whole
    ''' background.
    ''' </summary>
    Private Sub _Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Walks the add entries under configuration/Usuario in ElriVo.xml. A key equal to the form
    ''' name maximizes the form when its value is "1" and restores it otherwise. Keys of the form
    ''' name plus "Color1" or "Color2" give colour names for Color.FromName; for this form those
    ''' keys are DiasHabilesMesColor1 and DiasHabilesMesColor2.
    ''' </summary>
    Private Sub Configuraciones()
        Dim Nodos As Xml.XmlNode
        Dim Archivo As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim Ubicacion As String = Archivo.Location
        Dim Ubicacion2 As String = Ubicacion
        ' GetDirectoryName drops the file name, so the XML file is looked up in the folder of the
        ' running assembly.
        Ubicacion2 = System.IO.Path.GetDirectoryName(Ubicacion)
        Dim info As New System.IO.FileInfo(Ubicacion2 & "\ElriVo.xml")
        Dim oXmld As New Xml.XmlDocument
        oXmld.Load(info.FullName)

        ' Every child of Usuario is visited; the Name check skips any node that is not an add
        ' element.
        For Each Nodos In oXmld("configuration")("Usuario")
            If Nodos.Name = "add" Then
                If Nodos.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Nodos.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If Nodos.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = Color.FromName(Nodos.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If Nodos.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = Color.FromName(Nodos.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones over the same file and nodes. It writes "1" or "0" for the maximized
    ''' state and Color1/Color2 for the colour keys. Only entries that already exist are updated;
    ''' none are added.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Nodos As Xml.XmlNode
        Dim Archivo As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim Ubicacion As String = Archivo.Location
        Dim Ubicacion2 As String = Ubicacion
        Ubicacion2 = System.IO.Path.GetDirectoryName(Ubicacion)
        Dim info As New System.IO.FileInfo(Ubicacion2 & "\ElriVo.xml")
        Dim oXmld As New Xml.XmlDocument
        oXmld.Load(info.FullName)

        For Each Nodos In oXmld("configuration")("Usuario")
            If Nodos.Name = "add" Then
                If Nodos.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        Nodos.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Nodos.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If Nodos.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Nodos.Attributes.GetNamedItem("value").Value = Color1
                End If
                If Nodos.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Nodos.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Saving rewrites the whole file at the path it was loaded from.
        oXmld.Save(info.FullName)
    End Sub

    ''' <summary>
    ''' Attached to KeyPress in Texto; character code 27 (Esc) closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case 27
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Browse mode: every button is enabled except Grabar and Cancelar. DeshabilitarBotones sets
    ''' the exact opposite, and these two states are what keep navigation and delete unavailable
    ''' during an edit.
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
    ''' Reloads only when CargarDatos is set, so repeated navigation does not query the database
    ''' each time.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then  'Solo recupera los datos si CargarDatos es true
            ' Clearing the old table first needs an existing DataTable; Texto creates the empty
            ' ones, so it must run before the first call.
            dtCodigo.Rows.Clear()
            dtCodigo = sentDiasHabiles.DsRecorrerCodigo(Principal.EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Resets all three spinners to zero, which Grabar treats as "not entered", and clears the
    ''' month name.
    ''' </summary>
    Private Sub Limpiar()
        Me.NumericUpDown1.Text = 0
        Me.NumericUpDown2.Text = 0
        Me.NumericUpDown3.Text = 0
        Me.Label4.Text = ""
    End Sub

    ''' <summary>
    ''' Creates both empty DataTables that VerificarDatos and AsignarDataBinds clear before
    ''' reassigning them. It also sets captions, tooltips and the Esc handler. ReadOnly blocks
    ''' typing in the spinners, but the arrows still change their values.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Me.Label1.Text = "Año"
        Me.Label2.Text = "Mes"
        Me.Label3.Text = "Días"
        Me.NumericUpDown1.ReadOnly = True
        Me.NumericUpDown2.ReadOnly = True
        Me.NumericUpDown3.ReadOnly = True

        Me.cmdNuevo.Text = "&Nuevo"
        cmdModificar.Text = "&Modificar"
        cmdGrabar.Text = "&Grabar"
        cmdCancelar.Text = "&Cancelar"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscar.Text = "&Buscar"
        cmdPrimero.Text = "&Primero"
        cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente"
        cmdUltimo.Text = "&Ultimo"


        Tool1.SetToolTip(Me.cmdNuevo, "Crea un registro nuevo")
        Tool1.SetToolTip(cmdModificar, "Modifica un registro")
        Tool1.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        Tool1.SetToolTip(cmdCancelar, "Cancela la acción actual")
        Tool1.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(cmdBuscar, "Busca registros")

        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' The ranges allow zero as an empty value: year 0–9998, month 0–12, days 0–31. The calls run
    ''' in order so the tables exist (Texto) before the first load, and VerificarDatos ends by
    ''' showing the first row.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        NumericUpDown1.Minimum = 0
        NumericUpDown1.Maximum = 9998
        NumericUpDown2.Minimum = 0
        NumericUpDown2.Maximum = 12
        NumericUpDown3.Minimum = 0
        NumericUpDown3.Maximum = 31

        Limpiar()
        Principal.AsignarEventos(Me)
        Texto()
        Configuraciones()
        HabilitarBotones()
        VerificarDatos()
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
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
        infDiasHabiles()
    End Sub

    ''' <summary>
    ''' Enters edit mode with the current year, month 1 and one day. cmdGrabar keeps the caption
    ''' "&amp;Grabar", which Grabar reads as an insert.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        Me.NumericUpDown1.Value = Now.Year
        Me.NumericUpDown2.Value = 1
        Me.NumericUpDown3.Value = 1
        Me.NumericUpDown1.Focus()
    End Sub

    ''' <summary>
    ''' Year and month are locked because Modificar and Eliminar identify the record by year, month
    ''' and company. The "&amp;Grabar Mod." caption switches Grabar and Cancelar onto the update
    ''' path.
    ''' </summary>
    Private Sub Modificar()
        Me.NumericUpDown1.Enabled = False
        Me.NumericUpDown2.Enabled = False
        DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        Me.NumericUpDown2.Focus()
    End Sub

    ''' <summary>
    ''' Checks year, then month, then days, and reports only the first zero it finds. The caption of
    ''' cmdGrabar then chooses between insert and update.
    ''' </summary>
    Private Sub Grabar()
        If Me.NumericUpDown1.Value = 0 Then
            Principal.Mensaje("Ingrese un Año")
        Else
            If Me.NumericUpDown2.Value = 0 Then
                Principal.Mensaje("Ingrese un Mes")
            Else
                If Me.NumericUpDown3.Value = 0 Then
                    Principal.Mensaje("Ingrese los días hábiles")
                Else
                    If cmdGrabar.Text = "&Grabar" Then      'Graba un registro nuevo
                        ' Maximo takes a column and a table-plus-WHERE text built from the spinner
                        ' values and company code; a result above zero means that year and month
                        ' already exist for the company.
                        If Principal.funcion.Maximo("ANUAL", "DIASHABILESPORMES WHERE ANUAL = " & _
                            Me.NumericUpDown1.Value & " AND MES = " & _
                            Me.NumericUpDown2.Value & " AND CODEMPRESA = " & _
                            Principal.EmpCodigo & "") > 0 Then
                            Principal.Mensaje("Ya existe un registro para este año y para este mes")
                            Exit Sub
                        Else
                            ' On failure the method exits while still in edit mode, so the user
                            ' can correct the values and save again.
                            If sentDiasHabiles.Insertar(Me.NumericUpDown1.Value, Me.NumericUpDown2.Value, Me.NumericUpDown3.Value, _
                                                  Principal.UsuCodigo, Principal.EmpCodigo) Then
                                Principal.Mensaje("Registro guardado correctamente")
                            Else
                                Principal.Mensaje("El registro no se ha guardado")
                                Exit Sub
                            End If
                        End If
                    Else 'Modifica el registro actual
                        If sentDiasHabiles.Modificar(Me.NumericUpDown1.Value, Me.NumericUpDown2.Value, Me.NumericUpDown3.Value, _
                                            Principal.UsuCodigo, Principal.EmpCodigo) Then
                            Principal.Mensaje("Registro Modificado")
                        Else
                            Principal.Mensaje("Registro No se Modifico")
                            Exit Sub
                        End If
                    End If
                    ' Shared exit from edit mode after a successful save. After an update only the
                    ' caption is restored and the spinners keep the edited values; after an insert
                    ' the table is reloaded and the last row shown.
                    Me.NumericUpDown1.Enabled = True
                    Me.NumericUpDown2.Enabled = True
                    HabilitarBotones()
                    Me.cmdNuevo.Focus()
                    CargarDatos = True
                    If Me.cmdGrabar.Text = "&Grabar Mod." Then
                        cmdGrabar.Text = "&Grabar"
                    Else
                        Limpiar()
                        VerificarDatos()
                        ' Count - 1 selects the last row of the freshly loaded dtCodigo.
                        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
                        AsignarDataBinds()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves edit mode the same way a successful save does, without saving. After cancelling a new
    ''' record the form reloads and shows the current row again; after cancelling an update the
    ''' shown values stay until the next navigation reloads.
    ''' </summary>
    Private Sub Cancelar()
        Me.NumericUpDown1.Enabled = True
        Me.NumericUpDown2.Enabled = True
        HabilitarBotones()
        Me.cmdNuevo.Focus()
        CargarDatos = True
        If Me.cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
            VerificarDatos()
        End If
    End Sub

    ''' <summary>
    ''' A zero year means the form holds no record, so nothing is offered for deletion. The row is
    ''' deleted only on a Yes result, by year, month and company, and the dialog is disposed in both
    ''' cases.
    ''' </summary>
    Private Sub Eliminar()
        If Me.NumericUpDown1.Value <> 0 Then
            Dim msg As New frmMensaje
            msg.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            msg.ShowDialog()
            If msg.DialogResult = DialogResult.Yes Then
                If sentDiasHabiles.Eliminar(Me.NumericUpDown1.Value, Me.NumericUpDown2.Value, Principal.EmpCodigo) Then
                    Limpiar()
                    CargarDatos = True
                    VerificarDatos()
                    Principal.Mensaje("Registro Eliminado")
                Else
                    Principal.Mensaje("Registro no fue Eliminado")
                End If
            End If
            msg.Dispose()
        End If
        Me.cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Each move calls VerificarDatos first so any pending reload happens before the position
    ''' changes. The binding manager clamps out-of-range positions, so Anterior on the first row and
    ''' Siguiente on the last leave the position unchanged.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub

    Private Sub Anterior()
        VerificarDatos()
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
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub

    Private Sub Buscar()
        ' The key column is ANUAL and the number text is month, slash, year. For a number of "11/"
        ' followed by a year, LastIndexOf("/") is 2 and Mid(text, 1, 2) yields "11" for the month.
        MdBuscador.Buscar_Tabla("DIASHABILESPORMES", "CAST(ANUAL AS VARCHAR) +'/'+ CAST(MES AS VARCHAR) +' - ' +CAST(CODDIAS AS VARCHAR)", "ANUAL", "CAST(MES AS VARCHAR) +'/'+ CAST(ANUAL AS VARCHAR)", _
                           "Buscar Días Hábiles por Mes", "", "", "", "", "", "", "", "", "", "", "")
        ' A zero key means nothing was chosen. Only the spinners and the day count are updated;
        ' the dtCodigo position is not moved, so the next navigation continues from the earlier
        ' row.
        If MdBuscador.Campo_clave_tablas <> 0 Then
            Me.NumericUpDown1.Value = CType(MdBuscador.Campo_clave_tablas, Decimal)
            Me.NumericUpDown2.Value = CType(Mid(MdBuscador.Campo_numero_tablas, 1, MdBuscador.Campo_numero_tablas.LastIndexOf("/")), Decimal)
            AsignarDataBindsBuscar(Me.NumericUpDown1.Value, Me.NumericUpDown2.Value)
        End If
    End Sub

    ''' <summary>
    ''' Removes every binding so that adding new ones never meets an existing binding on the same
    ''' property.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        Me.NumericUpDown1.DataBindings.Clear()
        Me.NumericUpDown2.DataBindings.Clear()
        Me.NumericUpDown3.DataBindings.Clear()
    End Sub

    ''' <summary>
    ''' Binding year and month to dtCodigo copies in the current row's values, which then select the
    ''' day-count query. Clearing all bindings at the end leaves the spinners holding plain copies,
    ''' so edits never write back to either table and Grabar reads the spinner values directly.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()
        Me.NumericUpDown1.DataBindings.Add(New Binding("Value", dtCodigo, "ANUAL"))
        Me.NumericUpDown2.DataBindings.Add(New Binding("Value", dtCodigo, "MES"))
        dtDescripcion.Rows.Clear()
        dtDescripcion = sentDiasHabiles.DsRecorrerDescripcion(Me.NumericUpDown1.Value, Me.NumericUpDown2.Value, Principal.EmpCodigo)
        Me.NumericUpDown3.DataBindings.Add(New Binding("Value", dtDescripcion, "CODDIAS"))
        LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Same as AsignarDataBinds, but with year and month supplied by Buscar instead of taken from
    ''' dtCodigo.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro1 As Long, ByVal parametro2 As Long)
        LimpiarDatabinds()
        dtDescripcion.Rows.Clear()
        dtDescripcion = sentDiasHabiles.DsRecorrerDescripcion(parametro1, parametro2, Principal.EmpCodigo)
        Me.NumericUpDown3.DataBindings.Add(New Binding("Value", dtDescripcion, "CODDIAS"))
        LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Also fires when a binding or Nuevo sets the month, so the label always follows the spinner;
    ''' zero shows no name.
    ''' </summary>
    Private Sub NumericUpDown2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown2.ValueChanged
        If Me.NumericUpDown2.Value = 0 Then
            Me.Label4.Text = ""
        Else
            Me.Label4.Text = Principal.funcion.textomes(NumericUpDown2.Value)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new viewer and report object on every call and stores them in Principal's shared
    ''' fields. It loads Principal.informe.infDiasHabiles into the report, hides the group tree and
    ''' shows the viewer maximized without blocking this form.
    ''' </summary>
    Private Sub infDiasHabiles()
        Principal.Ver = New VerInformes
        Principal.reporte = New Reportes.infDiasHabiles
        Principal.reporte.SetDataSource(Principal.informe.infDiasHabiles)
        Principal.Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Principal.Ver.MyCrystalReportViewer1.ReportSource = Principal.reporte
        Principal.Ver.WindowState = FormWindowState.Maximized
        Principal.Ver.Show()
    End Sub

End Class
