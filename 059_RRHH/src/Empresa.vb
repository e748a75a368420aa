''' <summary>
''' The companies (menu Stock › Empresa), with the eight buttons whose rights MDIStock grants. Their jobs are the next issue's.
''' </summary>
Public Class Empresa

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub Empresa_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
    End Sub

End Class
