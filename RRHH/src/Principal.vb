''' <summary>
''' The program's start and the values every screen shares: who is logged in, on which company and
''' branch, and the company's configuration.
''' </summary>
Public Module Principal
    Public UsuCodigo As Long
    Public UsuDescripcion As String
    ' 1 ADMINISTRADOR, 2 SUPERVISOR, 3 OPERADOR
    Public UsuNivel As Integer
    Public EmpCodigo As Long
    Public EmpDescripcion As String
    Public SucCodigo As Long
    ' This program's NUMSISTEMAS, as ElriVo.xml lists it under Sistemas.
    Public NumSistemas As String = "1"
    Public ModuloCodigo As String
    ' The characters the screens' KeyPress filters let through (Backspace, Enter, "*" included).
    Public StringCadena As String = Chr(8) & Chr(13) & " *-.,/:0123456789ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyzÁÉÍÓÚáéíóúÜü@#()_+'"""
    ' Object: the screens add a Single to it when they build fonts.
    Public TAMANO1 As Object = 8
    Public CANDECIMALESIMPORTE As Integer
    Public funcion As New Funcion.Funcion
    ' The table and columns the search dialog (BuscarCodigo) lists.
    Public CodigoBus As String
    Public DescripcionBus As String
    Public NumCodigoBus As String
    Public NombretablaBus As String

    Private enMarcha As Boolean
    Private cambiarEmpresa As Boolean

    ''' <summary>
    ''' Logs in (company, branch, user and password), loads the company's configuration and runs
    ''' the main window until it closes. "Cambiar de Empresa" closes the window and calls Main again
    ''' from its menu: that call only asks the running Main to log in again once the window is gone.
    ''' </summary>
    Public Sub Main()
        If enMarcha Then
            cambiarEmpresa = True
            Exit Sub
        End If
        enMarcha = True
        Try
            Do
                cambiarEmpresa = False
                Dim ingreso As New Ingreso
                Dim resultado As DialogResult = ingreso.ShowDialog()
                ingreso.Dispose()
                If resultado <> DialogResult.OK Then Exit Do
                CargarConfiguracion()
                Application.Run(New MDIStock)
            Loop While cambiarEmpresa
        Finally
            enMarcha = False
        End Try
    End Sub

    ' The company's CANDECIMALESIMPORTE and TAMANO1; without a configuration row they keep 0 and 8.
    Private Sub CargarConfiguracion()
        Dim configuracion As New SentConfiguracion.Configuracion
        CANDECIMALESIMPORTE = 0
        TAMANO1 = 8
        Dim dr As SqlClient.SqlDataReader = configuracion.BuscarConfiguracion(EmpCodigo)
        If dr Is Nothing Then Exit Sub
        If dr.Read() Then
            CANDECIMALESIMPORTE = Val(dr("CANDECIMALESIMPORTE"))
            TAMANO1 = Val(dr("TAMANO1"))
        End If
        dr.Close()
    End Sub

    ' Shows a message; "0" and "" (what the checks return when all is well) show nothing.
    Public Sub Mensaje(ByVal texto As String)
        If texto Is Nothing OrElse texto = "" OrElse texto = "0" Then Exit Sub
        MsgBox(texto, MsgBoxStyle.Information, "Mensaje")
    End Sub

    ' Every text box of the form selects its text when it gets the focus.
    Public Sub AsignarEventos(ByVal formulario As Control)
        For Each control As Control In formulario.Controls
            If TypeOf control Is TextBox Then AddHandler control.Enter, AddressOf SeleccionarTexto
            AsignarEventos(control)
        Next
    End Sub

    Private Sub SeleccionarTexto(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, TextBox).SelectAll()
    End Sub

End Module
