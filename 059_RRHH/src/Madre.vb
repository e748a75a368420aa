''' <summary>
''' The parent company the companies belong to (menu Stock › Madre). Its data and buttons are the next issue's.
''' </summary>
Public Class Madre

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub Madre_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
    End Sub

End Class
