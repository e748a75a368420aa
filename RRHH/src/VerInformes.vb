''' <summary>
''' The report window: MyCrystalReportViewer1 shows the report given to its ReportSource.
''' </summary>
Public Class VerInformes

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

End Class
