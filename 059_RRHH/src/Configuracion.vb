''' <summary>
''' The company's configuration (menu Stock › Configuración › Sistema), shown modally. Its fields are the next issue's.
''' </summary>
Public Class Configuracion

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub Configuracion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
    End Sub

End Class
