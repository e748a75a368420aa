Imports System.Reflection
Imports System.Windows.Forms
Imports RRHH

' Principal.Main as the program runs it: a timer on the test's thread plays the user in the
' windows Main shows (the login, the main window, the message boxes) and writes down what it sees.
' Each action is posted to the window, so the modal windows it opens get their own ticks.
Public Class InicioTests

    ' Company 5001 with its branch, an administrator (level 1) and an operator (level 3).
    Public Sub New()
        Leer("DELETE FROM USUARIO WHERE CODEMPRESA = 5001 DELETE FROM SUCURSAL WHERE CODEMPRESA = 5001 DELETE FROM EMPRESA WHERE CODEMPRESA = 5001 " &
             "INSERT INTO EMPRESA(CODEMPRESA, NUMEMPRESA, DESEMPRESA) VALUES(5001, '5001', 'PRUEBAS RRHH') " &
             "INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(5001, '501', 'SUCURSAL PRUEBA', 5001) " &
             "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, CODEMPRESA) VALUES(5001, 'JEFE', 'clave1', 1, 5001) " &
             "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, CODEMPRESA) VALUES(5002, 'CAJERO', 'clave2', 3, 5001)")
    End Sub

    Private visto As New List(Of String)

    ' Runs Main; each tick hands the window on top to actuar, and after 30 seconds closes them all.
    Private Sub Correr(ByVal actuar As Action(Of Form))
        Dim reloj As New Timer
        Dim inicio As Date = Now
        reloj.Interval = 300
        AddHandler reloj.Tick, Sub()
                                   If Application.OpenForms.Count = 0 Then Exit Sub
                                   Dim arriba As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If Now.Subtract(inicio).TotalSeconds > 30 Then
                                       arriba.Close()
                                   ElseIf arriba.Visible Then
                                       arriba.BeginInvoke(actuar, arriba)
                                   End If
                               End Sub
        reloj.Start()
        Principal.Main()
        reloj.Dispose()
    End Sub

    Private Shared Function Campo(ByVal f As Form, ByVal nombre As String) As Object
        Return f.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f, Nothing)
    End Function

    ' Fills the login with company 5001 and clicks Aceptar.
    Private Shared Sub Ingresar(ByVal f As Form, ByVal usuario As String, ByVal clave As String)
        Dim empresas As ComboBox = Campo(f, "cboEmpresa")
        For i As Integer = 0 To empresas.Items.Count - 1
            If CType(empresas.Items(i), DataRowView)("CODIGO") = 5001 Then empresas.SelectedIndex = i
        Next
        CType(Campo(f, "txtUsuario"), TextBox).Text = usuario
        CType(Campo(f, "txtContrasena"), TextBox).Text = clave
        CType(Campo(f, "cmdAceptar"), Button).PerformClick()
    End Sub

    ' Writes down the main window's labels and whether Usuarios shows, then closes it.
    Private Sub Anotar(ByVal f As Form)
        visto.Add(CType(Campo(f, "Label1"), Label).Text & " | " & CType(Campo(f, "Label2"), Label).Text & " | Usuarios " & CType(Campo(f, "MenuUsuarios"), MenuItem).Visible)
    End Sub

    <Fact>
    Public Sub El_administrador_llega_a_la_ventana_principal_con_sucursal_y_usuario()
        Correr(Sub(f)
                   If TypeOf f Is Ingreso Then Ingresar(f, "JEFE", "clave1")
                   If TypeOf f Is MDIStock Then Anotar(f) : f.Close()
               End Sub)
        Assert.Equal({"SUCURSAL = SUCURSAL PRUEBA | USUARIO  = JEFE - ADMINISTRADOR | Usuarios True"}, visto)
        Assert.Equal(5001, Principal.EmpCodigo)
        Assert.Equal(5001, Principal.SucCodigo)
    End Sub

    <Fact>
    Public Sub Una_contrasena_equivocada_se_rechaza_con_un_mensaje()
        Correr(Sub(f)
                   If TypeOf f Is Ingreso AndAlso visto.Count = 0 Then Ingresar(f, "JEFE", "clave2") : Exit Sub
                   If TypeOf f Is Ingreso Then f.Close()
                   If TypeOf f Is MDIStock Then Anotar(f) : f.Close()
                   If f.GetType().Name.Contains("MessageBox") Then visto.Add(f.Text) : f.Close()
               End Sub)
        Assert.Equal({"Control de Acceso"}, visto)
    End Sub

    <Fact>
    Public Sub Un_operador_no_ve_el_menu_Usuarios()
        Correr(Sub(f)
                   If TypeOf f Is Ingreso Then Ingresar(f, "CAJERO", "clave2")
                   If TypeOf f Is MDIStock Then Anotar(f) : f.Close()
               End Sub)
        Assert.Equal({"SUCURSAL = SUCURSAL PRUEBA | USUARIO  = CAJERO - OPERADOR | Usuarios False"}, visto)
    End Sub

    <Fact>
    Public Sub Cambiar_de_Empresa_vuelve_al_ingreso_y_a_la_ventana_principal()
        Correr(Sub(f)
                   If TypeOf f Is Ingreso Then Ingresar(f, If(visto.Count = 0, "JEFE", "CAJERO"), If(visto.Count = 0, "clave1", "clave2"))
                   If TypeOf f Is MDIStock Then
                       Anotar(f)
                       If visto.Count = 1 Then CType(Campo(f, "MenuEmpresa"), MenuItem).PerformClick() Else f.Close()
                   End If
               End Sub)
        Assert.Equal(2, visto.Count)
        Assert.EndsWith("JEFE - ADMINISTRADOR | Usuarios True", visto(0))
        Assert.EndsWith("CAJERO - OPERADOR | Usuarios False", visto(1))
    End Sub

End Class
