' Maintains one company's minimum-salary records, each with a start date, an end date, a currency
' and an amount. A list of record codes is loaded into dtCodigo, and the navigation buttons move
' the BindingContext position over it. For each position the detail row is fetched and copied into
' the controls through bindings that are then removed, so the controls can be edited without
' writing back to the tables. Nuevo and Modificar switch the buttons into edit mode, and the
' caption of cmdGrabar tells Grabar and Cancelar whether the edit is an insert or an update.
' Window state and gradient colours are read from ElriVo.xml on load and written back on close.
Imports SentSalariosMinimos
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports System.ComponentModel
Public Class SalariosMinimos
    ''' <summary>
    ''' Data-layer object behind the code list, the detail lookup, and inserts, updates and deletes.
    ''' </summary>
    Dim datSalariosMinimos As New SentSalariosMinimos.SalariosMinimos
    ''' <summary>
    ''' When True, the next VerificarDatos call reloads the code list. It starts True so the first
    ''' load fills it, and it is set again after saving, cancelling or deleting.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' List of CODSALARIO values. Its BindingContext position is the record being shown.
    ''' </summary>
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Detail row for the current code, replaced on every AsignarDataBinds or
    ''' AsignarDataBindsBuscar call.
    ''' </summary>
    Dim dtDescripcion As DataTable
    ''' <summary>
    ''' Colour names stored by ColorChanged and written to the XML file by _Closing.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' Decimal places for the amount: either 0 or CANDECIMALESIMPORTE, chosen from the selected
    ''' currency.
    ''' </summary>
    Dim canDecimales As Integer

    ''' <summary>
    ''' Repaints so the gradient uses the new colours, and keeps their names for saving on close.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged _
     , BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString

    End Sub

    ''' <summary>
    ''' Fills the background with a diagonal gradient (mode value 2, ForwardDiagonal) from
    ''' TopLeftColor to BottomRightColor. Any painting exception is swallowed, and the brush is
    ''' disposed in Finally whether or not the fill succeeded.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush

        Try
            br = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, _
             TopLeftColor.Color, BottomRightColor.Color, &H2)

            e.Graphics.FillRectangle(br, Me.ClientRectangle)

        Catch
        Finally
            If br IsNot Nothing Then br.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Forces a repaint so the gradient is recomputed for the new client rectangle.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the executable's folder and scans the add entries under
    ''' configuration/Usuario whose key starts with this form's Name. For example, with Name
    ''' "SalariosMinimos", key "SalariosMinimos" with value "1" maximizes the window, and key
    ''' "SalariosMinimosColor1" sets the top-left colour from a colour name. The file and both
    ''' elements must exist, or Load and Item raise an exception.
    ''' </summary>
    Private Sub Configuraciones()
        Dim Dom As New System.Xml.XmlDocument

        Dim Ruta As String = Assembly.GetExecutingAssembly().Location()
        Dim Carpeta As String = Ruta
        Carpeta = IO.Path.GetDirectoryName(Ruta)
        Dim ConfArchivo As New FileInfo(Carpeta & "\ElriVo.xml")

        Dom.Load(ConfArchivo.FullName)
        Dim Conf As XmlNode
        For Each Conf In Dom.Item("configuration").Item("Usuario")

            If Conf.Name = "add" Then
                ' Any value other than "1" gives a normal window.
                If Conf.Attributes.GetNamedItem("key").Value = (Me.Name).ToString Then
                    If Conf.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If Conf.Attributes.GetNamedItem("key").Value = (Me.Name).ToString & "Color1" Then
                    TopLeftColor.Color = Color.FromName(Conf.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If Conf.Attributes.GetNamedItem("key").Value = (Me.Name).ToString & "Color2" Then
                    BottomRightColor.Color = Color.FromName(Conf.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of Configuraciones: it updates only add entries that already exist for this form, so
    ''' a key missing from the file is never created, and then saves the whole document back.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Dom As New System.Xml.XmlDocument


        Dim Ruta As String = Assembly.GetExecutingAssembly().Location()
        Dim Carpeta As String = Ruta
        Carpeta = IO.Path.GetDirectoryName(Ruta)
        Dim ConfArchivo As New FileInfo(Carpeta & "\ElriVo.xml")

        Dom.Load(ConfArchivo.FullName)
        Dim Conf As XmlNode
        For Each Conf In Dom.Item("configuration").Item("Usuario")

            If Conf.Name = "add" Then
                If Conf.Attributes.GetNamedItem("key").Value = (Me.Name).ToString Then
                    ' Stores "1" for maximized and "0" otherwise, the same convention
                    ' Configuraciones reads.
                    If Me.WindowState = FormWindowState.Maximized Then
                        Conf.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Conf.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If Conf.Attributes.GetNamedItem("key").Value = (Me.Name).ToString & "Color1" Then
                    Conf.Attributes.GetNamedItem("value").Value = Color1
                End If
                If Conf.Attributes.GetNamedItem("key").Value = (Me.Name).ToString & "Color2" Then
                    Conf.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        Dom.Save(ConfArchivo.FullName)
    End Sub

    ''' <summary>
    ''' Closes the form on Escape (character 27). It is attached to the form's KeyPress in Texto.
    ''' </summary>
    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Browse mode: everything except Grabar and Cancelar is enabled.
    ''' </summary>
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
    End Sub

    ''' <summary>
    ''' Edit mode: only Grabar and Cancelar are enabled, so the position cannot change while a
    ''' record is being edited.
    ''' </summary>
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
    End Sub

    ''' <summary>
    ''' Reloads the code list only when CargarDatos is set, rebinds the current position, and then
    ''' clears the flag. dtCodigo must already exist (created in Texto) because its rows are cleared
    ''' before it is replaced.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = datSalariosMinimos.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Resets the tags as well as the text. Fecha1.Tag holds the current CODSALARIO and
    ''' TextBox1.Tag the currency code, and Eliminar, Grabar and DecimalMoneda read them.
    ''' </summary>
    Private Sub Limpiar()
        Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha1.Tag = 0
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TxtMoneda1.Text = ""
        Label4.Text = ""
    End Sub

    ''' <summary>
    ''' Creates both tables, so it must run before VerificarDatos or AsignarDataBinds, which clear
    ''' their rows. It also sets captions and tooltips and hooks Escape.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Fecha desde"
        Label2.Text = "Fecha hasta"
        Label3.Text = "Moneda"
        Label5.Text = "Importe"
        cmdNuevo.Text = "&Nuevo"
        cmdModificar.Text = "&Modificar"
        cmdGrabar.Text = "&Grabar"
        cmdCancelar.Text = "&Cancelar"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscar.Text = "&Buscar"
        cmdPrimero.Text = "&Primero"
        cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente"
        cmdUltimo.Text = "&Ultimo"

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
        AddHandler KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Looks up DECIMALES for the currency code in TextBox1.Tag. For example, a currency whose
    ''' DECIMALES is 0 makes the amount control take whole numbers, and any other value gives
    ''' CANDECIMALESIMPORTE places.
    ''' </summary>
    Private Sub DecimalMoneda()
        If CDbl(funcion.Descripcion_Tabla("DECIMALES", "MONEDA", "CODMONEDA", Val(TextBox1.Tag), EmpCodigo)) = 0 Then
            canDecimales = 0
        Else
            canDecimales = CANDECIMALESIMPORTE
        End If
        TxtMoneda1.TxtMonedaDecimales = canDecimales
    End Sub

    ''' <summary>
    ''' Order matters: Texto creates the tables that VerificarDatos fills, and HabilitarBotones puts
    ''' the form in browse mode before the first record is shown.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        Texto()
        Configuraciones()
        HabilitarBotones()
        VerificarDatos()
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Me.Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Me.Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Me.Grabar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Me.Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Me.Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Me.Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Me.Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Me.Ultimo()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Me.Buscar()
    End Sub

    Private Sub cmdReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        Me.infSalarioMinimo()
    End Sub

    ''' <summary>
    ''' Starts an insert. Limpiar sets Fecha1.Tag to 0, and the dates default to today through the
    ''' same date one year later.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.Text = Now.Date.AddYears(1)
        Fecha1.Focus()
    End Sub

    ''' <summary>
    ''' Starts an update. The start date is locked because updates are keyed by Fecha1.Tag and do
    ''' not send FECHADESDE. The changed caption is what Grabar and Cancelar check to treat this as
    ''' an update.
    ''' </summary>
    Private Sub Modificar()
        Fecha1.Enabled = False
        DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        Fecha2.Focus()
    End Sub

    ''' <summary>
    ''' Validates in order: start date, duplicate start date (inserts only), end date, date order,
    ''' currency and amount. Each failure focuses the field and exits, leaving the form in edit
    ''' mode.
    ''' </summary>
    Private Sub Grabar()
        'Verificamos que los datos se ingresen
        If Fecha1.FechaCadena = "" Then
            Mensaje("Ingrese una fecha")
            Fecha1.Focus()
            Exit Sub
        End If
        If cmdGrabar.Text = "&Grabar" Then
            If funcion.Validar_Tabla("CODSALARIO", "SALARIOSMINIMOS", "FECHADESDE", Fecha1.FechaCadena, EmpCodigo) <> 0 Then
                Mensaje("Ya existe un registro con esta fecha de vigencia")
                Fecha1.Focus()
                Exit Sub
            End If
        End If

        If Fecha2.FechaCadena = "" Then
            Mensaje("Ingrese una fecha")
            Fecha2.Focus()
            Exit Sub
        End If

        ' Equal start and end dates pass; only a start after the end is rejected.
        If Fecha1.FechaDate > Fecha2.FechaDate Then
            Mensaje("La fecha hasta debe ser mayor")
            Fecha2.Focus()
            Exit Sub
        End If

        If TextBox1.Text.Trim() = "" Then
            Mensaje("Ingrese una Moneda")
            TextBox1.Focus()
            Exit Sub
        End If

        If TxtMoneda1.Text.Trim() = "" Then
            Mensaje("Ingrese un Importe")
            TxtMoneda1.Focus()
            Exit Sub
        End If

        ' The caption still reads "&Grabar" for an insert and "&Grabar Mod." for an update. A
        ' failed save exits and keeps edit mode so the user can retry or cancel.
        If cmdGrabar.Text = "&Grabar" Then
            If datSalariosMinimos.Insertar(Fecha1.FechaCadena, Fecha2.FechaCadena, _
             Val(TextBox1.Tag), TxtMoneda1.TxtMonedaBase, UsuCodigo, EmpCodigo) Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no se ha guardado")
                Exit Sub
            End If
        Else
            If datSalariosMinimos.Modificar(Val(Fecha1.Tag), Fecha2.FechaCadena, Val(TextBox1.Tag), TxtMoneda1.TxtMonedaBase, UsuCodigo) Then
                Mensaje("Registro Modificado")
            Else
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If
        ' Success returns to browse mode and marks the list for reload.
        Fecha1.Enabled = True
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        ' After an update only the caption is restored, and the list reloads on the next
        ' navigation. After an insert the list reloads now and moves to its last row.
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Me.Limpiar()
            VerificarDatos()
            BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
            AsignarDataBinds()
        End If
    End Sub

    ''' <summary>
    ''' Leaves edit mode without saving. After a cancelled update the controls keep the edited text
    ''' until the next navigation, which reloads because CargarDatos is set.
    ''' </summary>
    Private Sub Cancelar()
        Fecha1.Enabled = True
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Me.Limpiar()
            VerificarDatos()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when Fecha1.Tag holds a non-zero code, so nothing happens on an empty form or a
    ''' new unsaved record. Deletion needs a Yes answer in the confirmation dialog, which is
    ''' disposed afterwards in either case.
    ''' </summary>
    Private Sub Eliminar()
        If Val(Fecha1.Tag) Then
            Dim frm As New frmMensaje
            frm.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            frm.ShowDialog()
            If frm.DialogResult = Windows.Forms.DialogResult.Yes Then
                If datSalariosMinimos.Eliminar(Val(Fecha1.Tag)) Then
                    Me.Limpiar()
                    ' Reloads the list so the deleted code is no longer navigable.
                    CargarDatos = True
                    VerificarDatos()
                    Mensaje("Registro Eliminado")
                Else
                    Mensaje("Registro no fue Eliminado")
                End If
            End If
            frm.Dispose()
        End If
        cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Each navigation first reloads the list if CargarDatos is set, then moves the position and
    ''' copies the row into the controls.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub

    Private Sub Anterior()
        VerificarDatos()
        ' BindingContext keeps the position within range, so pressing Anterior at position 0 stays
        ' at 0 and Siguiente on the last row stays there.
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

    ''' <summary>
    ''' Opens the search dialog over salaries joined with currencies. It lists the date range as
    ''' dd/mm/yyyy (style 103), keyed by CODSALARIO, with the amount shown using 0 or
    ''' CANDECIMALESIMPORTE decimals depending on the currency. A key of 0 means nothing was chosen.
    ''' </summary>
    Private Sub Buscar()
        MdBuscador.Buscar_Tabla("SALARIOSMINIMOS S INNER JOIN MONEDA M ON S.CODMONEDA = M.CODMONEDA", "CONVERT(VARCHAR(10), FECHADESDE, 103) +' - '+ CONVERT(VARCHAR(10), FECHAHASTA, 103)", "CODSALARIO", "CASE DECIMALES WHEN 0 THEN LTRIM(STR(IMPORTE, 18, 0)) ELSE LTRIM(STR(IMPORTE, 18, " & CANDECIMALESIMPORTE & ")) END", _
            "Buscar Salario", "S.CODEMPRESA = ", "", "", "", "", "", "", "", "", "", "")
        If (CDbl(MdBuscador.Campo_clave_tablas) <> 0) Then
            ' The tag is set before loading because AsignarDataBindsBuscar only fills controls
            ' when Fecha1.Tag is non-zero. The BindingContext position is not moved, so later
            ' navigation continues from the previous position.
            Fecha1.Tag = MdBuscador.Campo_clave_tablas
            AsignarDataBindsBuscar(MdBuscador.Campo_clave_tablas)
        End If

    End Sub

    ''' <summary>
    ''' Removes every binding the Asignar methods add, so later edits never write back to the
    ''' tables.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Fecha1.DataBindings.Clear()
        Fecha2.DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TxtMoneda1.DataBindings.Clear()
        Label4.DataBindings.Clear()
        Fecha1.Refresh()
        Fecha2.Refresh()
    End Sub

    ''' <summary>
    ''' Binds Fecha1.Tag to the current position just long enough to read the CODSALARIO, then
    ''' fetches that record's detail. With an empty list the tag value is 0, nothing more is bound,
    ''' and the controls keep whatever they held.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()
        Fecha1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODSALARIO"))
        dtDescripcion.Rows.Clear()

        dtDescripcion = datSalariosMinimos.DsRecorrerDescripcion(Val(Fecha1.Tag))
        If Val(Fecha1.Tag) Then
            Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHADESDE"))
            Fecha2.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHAHASTA"))
            TextBox1.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODMONEDA"))
            TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMMONEDA"))
            Label4.DataBindings.Add(New Binding("Text", dtDescripcion, "DESMONEDA"))
            ' The amount binding never writes back (DataSourceUpdateMode.Never), even while
            ' attached.
            TxtMoneda1.DataBindings.Add(New Binding("Text", dtDescripcion, "IMPORTE", False, DataSourceUpdateMode.Never))
        End If

        ' Unbinding leaves the copied values in the controls as plain text, ready for editing.
        LimpiarDatabinds()
        ' The decimal count is refreshed from the newly loaded currency tag before the amount text
        ' is passed to TextoSQL.
        Me.DecimalMoneda()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
    End Sub

    ''' <summary>
    ''' Same as AsignarDataBinds, but the record code comes from the search result instead of the
    ''' list position.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
        LimpiarDatabinds()
        dtDescripcion.Rows.Clear()
        dtDescripcion = datSalariosMinimos.DsRecorrerDescripcion(parametro)
        If Val(Fecha1.Tag) Then
            Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHADESDE"))
            Fecha2.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHAHASTA"))
            TextBox1.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODMONEDA"))
            TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMMONEDA"))
            Label4.DataBindings.Add(New Binding("Text", dtDescripcion, "DESMONEDA"))
            TxtMoneda1.DataBindings.Add(New Binding("Text", dtDescripcion, "IMPORTE", False, DataSourceUpdateMode.Never))
        End If

        LimpiarDatabinds()
        Me.DecimalMoneda()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
    End Sub

    ''' <summary>
    ''' Enter moves to the end date, and any message the date control has produced is shown.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            Fecha2.Focus()
        End If
        Mensaje(Fecha1.Mensaje)
    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            TextBox1.Focus()
        End If
        Mensaje(Fecha2.Mensaje)
    End Sub

    ''' <summary>
    ''' Only characters found in StringCadena get through; everything else is swallowed by setting
    ''' KeyAscii to 0 and Handled. Enter moves to the amount field. An asterisk (42), if it is
    ''' allowed by StringCadena, opens the currency search and fills the code, tag and description,
    ''' and the asterisk itself is swallowed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        'CODIGO MONEDA
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TxtMoneda1.Focus()
            End If
            If KeyAscii = 42 Then
                MdBuscador.Buscar_Tabla("MONEDA", "DESMONEDA", "CODMONEDA", "NUMMONEDA", "Buscar Moneda", "", "", "", "", "", "", "", "", "", "", "")
                If (CDbl(MdBuscador.Campo_clave_tablas) <> 0) Then
                    TextBox1.Tag = MdBuscador.Campo_clave_tablas
                    TextBox1.Text = MdBuscador.Campo_numero_tablas
                    Label4.Text = MdBuscador.Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same character filter. Enter goes to Grabar while editing, otherwise to Nuevo.
    ''' </summary>
    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                If cmdGrabar.Enabled = True Then
                    cmdGrabar.Focus()
                Else
                    cmdNuevo.Focus()
                End If
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Up and Down cycle focus in a ring: Fecha1, Fecha2, TextBox1, TxtMoneda1 and back to Fecha1.
    ''' </summary>
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda1.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha2.Focus()
                e.Handled = True
            Case Keys.Down
                TxtMoneda1.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha1.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Checks the typed currency code and shows the resulting message, then recomputes the amount's
    ''' decimals for the currency now in TextBox1.Tag.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdGrabar, TextBox1, Label4, "CODMONEDA", _
         "MONEDA", "DESMONEDA", "NUMMONEDA", EmpCodigo))
        Me.DecimalMoneda()
    End Sub

    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)
    End Sub

    ''' <summary>
    ''' Loads the salary report with data from informe.infSalarioMinimo and shows it in a maximized,
    ''' non-modal viewer with the group tree hidden.
    ''' </summary>
    Private Sub infSalarioMinimo()
        Ver = New VerInformes
        reporte = New Reportes.infSalarioMinimo
        reporte.SetDataSource(informe.infSalarioMinimo)
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()

    End Sub

End Class
