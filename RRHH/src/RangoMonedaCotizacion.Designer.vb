Partial Class RangoMonedaCotizacion
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Fecha1 As Fecha
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Fecha2 As Fecha
    Friend WithEvents cmdMostrar As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Fecha1 = New Fecha
        Me.Label2 = New System.Windows.Forms.Label
        Me.Fecha2 = New Fecha
        Me.cmdMostrar = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Desde"
        '
        'Fecha1
        '
        Me.Fecha1.Location = New System.Drawing.Point(72, 8)
        Me.Fecha1.Name = "Fecha1"
        Me.Fecha1.Size = New System.Drawing.Size(100, 20)
        Me.Fecha1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Hasta"
        '
        'Fecha2
        '
        Me.Fecha2.Location = New System.Drawing.Point(72, 40)
        Me.Fecha2.Name = "Fecha2"
        Me.Fecha2.Size = New System.Drawing.Size(100, 20)
        Me.Fecha2.TabIndex = 3
        '
        'cmdMostrar
        '
        Me.cmdMostrar.Location = New System.Drawing.Point(8, 72)
        Me.cmdMostrar.Name = "cmdMostrar"
        Me.cmdMostrar.Size = New System.Drawing.Size(80, 24)
        Me.cmdMostrar.TabIndex = 4
        Me.cmdMostrar.Text = "&Mostrar"
        '
        'RangoMonedaCotizacion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(240, 104)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Fecha1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Fecha2)
        Me.Controls.Add(Me.cmdMostrar)
        Me.KeyPreview = True
        Me.Name = "RangoMonedaCotizacion"
        Me.Text = "Rango de Monedas y Cotizaciones"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
