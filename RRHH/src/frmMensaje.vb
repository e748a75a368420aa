''' <summary>
''' Asks the question of lblMensaje; closes with DialogResult Yes or No.
''' </summary>
Public Class frmMensaje

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

End Class
