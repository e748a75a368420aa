''' <summary>
''' The about box (menu Ayuda › Acerca de...): the program, its version and who is working on it.
''' </summary>
Public Class AcercaDe

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub AcercaDe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Label1.Text = "RRHH - Recursos Humanos"
        Label2.Text = "Versión " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        Label3.Text = "Empresa: " & EmpDescripcion & " - Usuario: " & UsuDescripcion
        Me.AcceptButton = cmdAceptar
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Me.Close()
    End Sub

End Class
