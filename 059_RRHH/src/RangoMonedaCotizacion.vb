''' <summary>
''' The report of the exchange rates in a range (menu Informes › Rangos); MDIStock grants cmdMostrar. Its report is the next issue's.
''' </summary>
Public Class RangoMonedaCotizacion

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub RangoMonedaCotizacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
    End Sub

End Class
