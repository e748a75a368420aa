' Stands in for LaMarvin.Windows.Forms.ColorPicker (outside control): a swatch of its colour
' that opens the colour dialog when clicked and takes the named colour nearest to the one chosen,
' so that its Name comes back through Color.FromName. ColorChanged fires on every change of
' Color, also one made in code.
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
        If dlg.ShowDialog() = DialogResult.OK Then Color = Nombrado(dlg.Color)
    End Sub

    Private Shared Function Nombrado(ByVal c As Color) As Color
        Dim elegido As Color = Color.Black, distancia As Integer = Integer.MaxValue
        For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
            Dim n As Color = Color.FromKnownColor(k)
            Dim d As Integer = (CInt(n.R) - c.R) ^ 2 + (CInt(n.G) - c.G) ^ 2 + (CInt(n.B) - c.B) ^ 2
            If Not n.IsSystemColor AndAlso n.A = 255 AndAlso d < distancia Then elegido = n : distancia = d
        Next
        Return elegido
    End Function
End Class
