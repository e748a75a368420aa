' Main MDI window of the stock application: each menu handler builds a child form, asks
' sentFuncion whether the current user may enter the module and opens it through AbreForm. For
' maintenance and report modules it then hands the form's buttons to sentFuncion to apply per-user
' permissions. User, company, branch and system codes come from shared variables such as
' UsuCodigo, EmpCodigo, UsuNivel and NumSistemas. ModuloCodigo is set by each handler just before
' the access check that reads it. Load fills the status labels and starts a timer that shows
' Panel2 only while no child is open.
Imports System.Data.OleDb
Imports WinPopup
Public Class MDIStock
    ''' <summary>
    ''' One helper instance shared by every handler for both the access check and the button
    ''' permissions.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de llamar a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Callers pass a freshly built form. If a child with the same Name is already open, that new
    ''' instance is disposed and the existing child gets focus instead, so only one child per Name
    ''' is shown.
    ''' </summary>
    Sub AbreForm(ByVal formulario As Form)
        'Recorro los formularios
        Dim Temp As Form
        Dim i As Integer
        For i = 0 To MdiChildren.Length - 1
            Temp = MdiChildren(i)
            ' Is compares the two Name strings as references, not with string equality.
            If Temp.Name Is formulario.Name Then
                'Si existe descargo el que se ha pasado para abrir
                formulario.Dispose()
                'Hago que tome el foco el formulario que ya esta cargado
                Temp.Focus()
                ' Leaving here skips the MdiParent and Show steps, so the disposed instance is
                ' never displayed.
                Exit Sub
            End If
        Next
        'Configuro el formulario como hijo
        formulario.MdiParent = Me
        'Lo muestro
        formulario.Show()
        Me.Refresh()
    End Sub

    Private Sub MDIStock_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    Private Sub MenuMadre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMadre.Click
        Dim sent As New Madre
        ModuloCodigo = "Madre"
        ' A result of 0 means access is denied and the form built above is not opened; any other
        ' value lets it open.
        If sentFuncion.Entrar_OpciondeMenu(UsuCodigo, ModuloCodigo, EmpCodigo, NumSistemas) = 0 Then
            MsgBox("Acceso Denegado", MsgBoxStyle.Critical, "Control de Acceso")
            Exit Sub
        End If
        AbreForm(sent)
    End Sub

    Private Sub MenuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSalir.Click
        ' End terminates the process right after disposing this window, so no later code in the
        ' handler runs.
        GC.Collect()
        Dispose()
        End
    End Sub

    Private Sub MenuUsuarios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsuarios.Click
        Dim sent As New Usuario
        ' Only level 1, shown as ADMINISTRADOR in Load, opens Usuario; there is no module check
        ' here.
        If UsuNivel = 1 Then AbreForm(sent)
    End Sub

    Private Sub MenuConfiguracion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfiguracion.Click
        Dim sent As New Configuracion
        ' Configuracion is shown modally rather than through AbreForm, so it never becomes an MDI
        ' child.
        If UsuNivel = 1 Then sent.ShowDialog()
    End Sub

    Private Sub MenuEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEmp.Click
        Dim sent As New Empresa
        ModuloCodigo = "Empresa"
        If sentFuncion.Entrar_OpciondeMenu(UsuCodigo, ModuloCodigo, EmpCodigo, NumSistemas) = 0 Then
            MsgBox("Acceso Denegado", MsgBoxStyle.Critical, "Control de Acceso")
            Exit Sub
        End If
        AbreForm(sent)
        Dim Bien As Boolean
        ' The navigation and edit buttons of sent are passed with the table names used to look up
        ' rights. A False result only shows a warning and the form stays open.
        Bien = sentFuncion.Otorgarpermisos_sin_reporte(ModuloCodigo, NumSistemas, UsuCodigo, _
        "MODULOS", "USUARIO", "SISTEMAS", "MODULOUSUARIO", sent.cmdAnterior, sent.cmdPrimero, _
        sent.cmdSiguiente, sent.cmdUltimo, sent.cmdEliminar, sent.cmdBuscar, sent.cmdNuevo, _
        sent.cmdModificar, EmpCodigo)
        If Bien = False Then
            MsgBox("Usuario no tiene Permiso", MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub

    Private Sub MenuEmpresa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEmpresa.Click
        Me.Close()
        Me.Dispose()
        ' This window is closed and disposed first, then Main runs the startup routine again.
        Main()
    End Sub

    Private Sub MenuCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCerrar.Click
        Dim f As Integer
        For f = 0 To MdiChildren.Length - 1
            ' Closing a child removes it from MdiChildren and shifts the rest down, so index 0 is
            ' closed each time. For example, with 3 children the loop closes index 0 three times.
            MdiChildren(0).Close()
        Next
        Me.Refresh()
    End Sub

    Private Sub MenuCascada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCascada.Click
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub MenuHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHorizontal.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub MenuVertical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVertical.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub MenuAcercaDe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAcercaDe.Click
        Dim sent As New AcercaDe
        sent.ShowDialog()
    End Sub

    Private Sub MDIStock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WinPopup1.BringToFront()
        ' The user-administration menus are visible only to level 1.
        If UsuNivel = 1 Then
            MenuItem39.Visible = True
            MenuUsuarios.Visible = True
        Else
            MenuItem39.Visible = False
            MenuUsuarios.Visible = False
        End If
        Text = "Stock - " & EmpDescripcion
        ' The branch description is looked up in the SUCURSAL table by SucCodigo and EmpCodigo.
        Label1.Text = "SUCURSAL = " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", SucCodigo, EmpCodigo)
        Label2.Text = "USUARIO  = " & UsuDescripcion & " - "
        ' A level other than 1 to 3 leaves the label ending in " - ".
        Select Case UsuNivel
            Case 1
                Label2.Text = Label2.Text & "ADMINISTRADOR"
            Case 2
                Label2.Text = Label2.Text & "SUPERVISOR"
            Case 3
                Label2.Text = Label2.Text & "OPERADOR"
        End Select
        Timer1.Enabled = True
    End Sub

    Private Sub MenuMonedas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMonedas.Click
        Dim sent As New Moneda
        ModuloCodigo = "Monedas y Cotización"
        If sentFuncion.Entrar_OpciondeMenu(UsuCodigo, ModuloCodigo, EmpCodigo, NumSistemas) = 0 Then
            MsgBox("Acceso Denegado", MsgBoxStyle.Critical, "Control de Acceso")
            Exit Sub
        End If
        AbreForm(sent)
        Dim Bien As Boolean
        Bien = sentFuncion.Otorgarpermisos_sin_reporte(ModuloCodigo, NumSistemas, UsuCodigo, _
        "MODULOS", "USUARIO", "SISTEMAS", "MODULOUSUARIO", sent.cmdAnterior, sent.cmdPrimero, _
        sent.cmdSiguiente, sent.cmdUltimo, sent.cmdEliminar, sent.cmdBuscar, sent.cmdNuevo, _
        sent.cmdModificar, EmpCodigo)
        If Bien = False Then
            MsgBox("Usuario no tiene Permiso", MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub

    Private Sub MenuItem31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem31.Click
        Dim sent As New RangoMonedaCotizacion
        ModuloCodigo = "Rango de Monedas y Cotizaciones"
        If sentFuncion.Entrar_OpciondeMenu(UsuCodigo, ModuloCodigo, EmpCodigo, NumSistemas) = 0 Then
            MsgBox("Acceso Denegado", MsgBoxStyle.Critical, "Control de Acceso")
            Exit Sub
        End If
        AbreForm(sent)
        Dim bien As Boolean
        ' Report modules get permission applied only to their cmdMostrar button.
        bien = sentFuncion.Otorgarpermisos_reportes(ModuloCodigo, NumSistemas, UsuCodigo, "MODULOS", "USUARIO", "SISTEMAS", "MODULOUSUARIO", sent.cmdMostrar, EmpCodigo)
        If bien = False Then
            MsgBox("Usuario no tiene Permiso", MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer polls the child count, so Panel2 reappears at the next tick after the last
        ' child closes.
        If MdiChildren.Length = 0 Then
            Panel2.Visible = True
        Else
            Panel2.Visible = False
        End If
    End Sub

End Class
