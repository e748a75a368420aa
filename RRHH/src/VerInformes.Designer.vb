Partial Class VerInformes
    Inherits System.Windows.Forms.Form

    Friend WithEvents MyCrystalReportViewer1 As CrystalDecisions.Windows.Forms.CrystalReportViewer

    Private Sub InitializeComponent()
        Me.MyCrystalReportViewer1 = New CrystalDecisions.Windows.Forms.CrystalReportViewer
        Me.SuspendLayout()
        '
        'MyCrystalReportViewer1
        '
        Me.MyCrystalReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyCrystalReportViewer1.Name = "MyCrystalReportViewer1"
        '
        'VerInformes
        '
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Controls.Add(Me.MyCrystalReportViewer1)
        Me.Name = "VerInformes"
        Me.Text = "Informe"
        Me.ResumeLayout(False)
    End Sub

End Class
