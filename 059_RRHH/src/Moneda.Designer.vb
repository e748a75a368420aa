Partial Class Moneda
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

    Friend WithEvents cmdPrimero As System.Windows.Forms.Button
    Friend WithEvents cmdAnterior As System.Windows.Forms.Button
    Friend WithEvents cmdSiguiente As System.Windows.Forms.Button
    Friend WithEvents cmdUltimo As System.Windows.Forms.Button
    Friend WithEvents cmdNuevo As System.Windows.Forms.Button
    Friend WithEvents cmdModificar As System.Windows.Forms.Button
    Friend WithEvents cmdEliminar As System.Windows.Forms.Button
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdPrimero = New System.Windows.Forms.Button
        Me.cmdAnterior = New System.Windows.Forms.Button
        Me.cmdSiguiente = New System.Windows.Forms.Button
        Me.cmdUltimo = New System.Windows.Forms.Button
        Me.cmdNuevo = New System.Windows.Forms.Button
        Me.cmdModificar = New System.Windows.Forms.Button
        Me.cmdEliminar = New System.Windows.Forms.Button
        Me.cmdBuscar = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdPrimero
        '
        Me.cmdPrimero.Location = New System.Drawing.Point(8, 8)
        Me.cmdPrimero.Name = "cmdPrimero"
        Me.cmdPrimero.Size = New System.Drawing.Size(80, 24)
        Me.cmdPrimero.TabIndex = 0
        Me.cmdPrimero.Text = "<<"
        '
        'cmdAnterior
        '
        Me.cmdAnterior.Location = New System.Drawing.Point(96, 8)
        Me.cmdAnterior.Name = "cmdAnterior"
        Me.cmdAnterior.Size = New System.Drawing.Size(80, 24)
        Me.cmdAnterior.TabIndex = 1
        Me.cmdAnterior.Text = "<"
        '
        'cmdSiguiente
        '
        Me.cmdSiguiente.Location = New System.Drawing.Point(184, 8)
        Me.cmdSiguiente.Name = "cmdSiguiente"
        Me.cmdSiguiente.Size = New System.Drawing.Size(80, 24)
        Me.cmdSiguiente.TabIndex = 2
        Me.cmdSiguiente.Text = ">"
        '
        'cmdUltimo
        '
        Me.cmdUltimo.Location = New System.Drawing.Point(272, 8)
        Me.cmdUltimo.Name = "cmdUltimo"
        Me.cmdUltimo.Size = New System.Drawing.Size(80, 24)
        Me.cmdUltimo.TabIndex = 3
        Me.cmdUltimo.Text = ">>"
        '
        'cmdNuevo
        '
        Me.cmdNuevo.Location = New System.Drawing.Point(360, 8)
        Me.cmdNuevo.Name = "cmdNuevo"
        Me.cmdNuevo.Size = New System.Drawing.Size(80, 24)
        Me.cmdNuevo.TabIndex = 4
        Me.cmdNuevo.Text = "&Nuevo"
        '
        'cmdModificar
        '
        Me.cmdModificar.Location = New System.Drawing.Point(448, 8)
        Me.cmdModificar.Name = "cmdModificar"
        Me.cmdModificar.Size = New System.Drawing.Size(80, 24)
        Me.cmdModificar.TabIndex = 5
        Me.cmdModificar.Text = "&Modificar"
        '
        'cmdEliminar
        '
        Me.cmdEliminar.Location = New System.Drawing.Point(536, 8)
        Me.cmdEliminar.Name = "cmdEliminar"
        Me.cmdEliminar.Size = New System.Drawing.Size(80, 24)
        Me.cmdEliminar.TabIndex = 6
        Me.cmdEliminar.Text = "&Eliminar"
        '
        'cmdBuscar
        '
        Me.cmdBuscar.Location = New System.Drawing.Point(624, 8)
        Me.cmdBuscar.Name = "cmdBuscar"
        Me.cmdBuscar.Size = New System.Drawing.Size(80, 24)
        Me.cmdBuscar.TabIndex = 7
        Me.cmdBuscar.Text = "&Buscar"
        '
        'Moneda
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(712, 120)
        Me.Controls.Add(Me.cmdPrimero)
        Me.Controls.Add(Me.cmdAnterior)
        Me.Controls.Add(Me.cmdSiguiente)
        Me.Controls.Add(Me.cmdUltimo)
        Me.Controls.Add(Me.cmdNuevo)
        Me.Controls.Add(Me.cmdModificar)
        Me.Controls.Add(Me.cmdEliminar)
        Me.Controls.Add(Me.cmdBuscar)
        Me.KeyPreview = True
        Me.Name = "Moneda"
        Me.Text = "Monedas y Cotización"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
