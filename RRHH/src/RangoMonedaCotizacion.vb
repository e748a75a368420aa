''' <summary>
''' The report of the exchange rates in a range of dates (menu Informes › Rangos); MDIStock grants
''' cmdMostrar. The rates of the company's currencies from Fecha1 to Fecha2 open in VerInformes.
''' </summary>
Public Class RangoMonedaCotizacion

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub RangoMonedaCotizacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Fecha1.Text = Today.ToString("dd/MM/yyyy")
        Fecha2.Text = Today.ToString("dd/MM/yyyy")
    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Not IsDate(Fecha1.Text) Or Not IsDate(Fecha2.Text) Then
            Mensaje("Fecha no valida")
            Exit Sub
        End If
        If Fecha1.FechaDate > Fecha2.FechaDate Then
            Mensaje("La fecha desde debe ser menor a la fecha hasta")
            Exit Sub
        End If
        Ver = New VerInformes
        reporte = New Reportes.infRangoMonedaCotizacion
        reporte.SetDataSource(informe.infRangoMonedaCotizacion(Fecha1.FechaDate, Fecha2.FechaDate))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

End Class
