' Stands in for LaMarvin.Windows.Forms.ColorPicker (outside control): a swatch of its colour
' that opens the colour dialog when clicked. ColorChanged fires on every change of Color, also
' one made in code.
Public Class ColorPicker
    Inherits Control

    Private _color As Color = Color.Black
    Public TextDisplayed As Boolean

    Public Event ColorChanged As EventHandler

    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
            Invalidate()
            RaiseEvent ColorChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.FillRectangle(New SolidBrush(_color), ClientRectangle)
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Width - 1, Height - 1)
        If TextDisplayed Then TextRenderer.DrawText(e.Graphics, _color.Name, Font, ClientRectangle, ForeColor)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Dim dlg As New ColorDialog
        dlg.Color = _color
        If dlg.ShowDialog() = DialogResult.OK Then Color = dlg.Color
    End Sub
End Class
