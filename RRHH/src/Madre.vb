''' <summary>
''' The parent companies that the companies belong to (menu Stock › Madre): number and description.
''' The code of the row on screen travels in TextBox1.Tag (0 when none is shown).
''' </summary>
Public Class Madre
    Dim sentMadre As New SentMadre.Madre
    Dim CargarDatos As Boolean = True
    Dim dtCodigo As New DataTable("CODIGO")

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub Madre_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        AddHandler Me.KeyPress, AddressOf Salir
        Limpiar()
        HabilitarBotones()
        VerificarDatos()
    End Sub

    ' Esc (27) closes the form; KeyPreview lets the form see it from any control.
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = 27 Then Me.Close()
    End Sub

    ' Browse state. The buttons that DeshabilitarBotones turned off come back as they were, so the
    ' rights MDIStock gave them stay.
    Private Sub HabilitarBotones()
        For Each boton As Button In New Button() {cmdNuevo, cmdModificar, cmdEliminar, cmdBuscar, cmdPrimero, cmdAnterior, cmdSiguiente, cmdUltimo}
            If Not boton.Tag Is Nothing Then boton.Enabled = boton.Tag
        Next
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        TextBox1.ReadOnly = True
        TextBox2.ReadOnly = True
    End Sub

    Private Sub DeshabilitarBotones()
        For Each boton As Button In New Button() {cmdNuevo, cmdModificar, cmdEliminar, cmdBuscar, cmdPrimero, cmdAnterior, cmdSiguiente, cmdUltimo}
            boton.Tag = boton.Enabled
            boton.Enabled = False
        Next
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        TextBox1.ReadOnly = False
        TextBox2.ReadOnly = False
    End Sub

    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
    End Sub

    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo = sentMadre.DsRecorrerCodigo()
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    ' Shows the row at dtCodigo's current position.
    Private Sub AsignarDataBinds()
        Limpiar()
        If Me.BindingContext(dtCodigo).Count > 0 Then TextBox1.Tag = CType(Me.BindingContext(dtCodigo).Current, DataRowView)("CODMADRE")
        Mostrar(Val(TextBox1.Tag))
    End Sub

    Private Sub Mostrar(ByVal codigo As Long)
        Dim dt As DataTable = sentMadre.DsRecorrerDescripcion(codigo)
        If dt.Rows.Count = 0 Then Exit Sub
        TextBox1.Tag = codigo
        TextBox1.Text = dt.Rows(0)("NUMMADRE")
        TextBox2.Text = dt.Rows(0)("DESMADRE")
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        DeshabilitarBotones()
        Limpiar()
        cmdGrabar.Text = "&Grabar"
        TextBox1.Focus()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        If Val(TextBox1.Tag) = 0 Then Exit Sub
        DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        TextBox2.Focus()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        If TextBox1.Text.Trim = "" Or TextBox2.Text.Trim = "" Then
            Mensaje("Ingrese el número y la descripción")
            Exit Sub
        End If
        If cmdGrabar.Text = "&Grabar" Then
            If Not sentMadre.Insertar(TextBox1.Text.Trim, TextBox2.Text.Trim, UsuCodigo) Then
                Mensaje("El registro no se ha guardado")
                Exit Sub
            End If
            Mensaje("Registro guardado correctamente")
        Else
            If Not sentMadre.Modificar(Val(TextBox1.Tag), TextBox1.Text.Trim, TextBox2.Text.Trim, UsuCodigo) Then
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If
            Mensaje("Registro Modificado")
        End If
        HabilitarBotones()
        CargarDatos = True
        ' After an insert the new row, the last one, is shown; after a change the same row, and the
        ' next move reloads the list.
        If cmdGrabar.Text = "&Grabar" Then
            cmdUltimo_Click(sender, e)
        Else
            cmdGrabar.Text = "&Grabar"
            Mostrar(Val(TextBox1.Tag))
        End If
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        HabilitarBotones()
        cmdGrabar.Text = "&Grabar"
        CargarDatos = True
        VerificarDatos()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        If Val(TextBox1.Tag) = 0 Then Exit Sub
        Dim msg As New frmMensaje
        msg.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
        msg.ShowDialog()
        If msg.DialogResult = DialogResult.Yes Then
            If sentMadre.Eliminar(Val(TextBox1.Tag)) Then
                CargarDatos = True
                VerificarDatos()
                Mensaje("Registro Eliminado")
            Else
                Mensaje("Registro no fue Eliminado")
            End If
        End If
        msg.Dispose()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        ' MADRE has no company: the condition that the search ends with the company keeps every row.
        MdBuscador.Buscar_Tabla("MADRE", "DESMADRE", "CODMADRE", "NUMMADRE", "Buscar Madre", "CODMADRE <> 0 OR 0 = ", "", "", "", "", "", "", "", "", "", "")
        If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then Mostrar(MdBuscador.Campo_clave_tablas)
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position += 1
        AsignarDataBinds()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub

End Class
