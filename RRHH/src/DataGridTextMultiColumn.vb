''' <summary>
''' Grid column of long text: the cell shows its text wrapped over several lines, as far as the
''' row height allows.
''' </summary>
Public Class DataGridTextMultiColumn
    Inherits DataGridTextBoxColumn

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        Dim valor As Object = GetColumnValueAtRow(source, rowNum)
        If IsDBNull(valor) OrElse valor Is Nothing Then Exit Sub
        g.DrawString(valor.ToString, DataGridTableStyle.DataGrid.Font, foreBrush, New RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height))
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Paint(g, bounds, source, rowNum, Brushes.White, Brushes.Black, alignToRight)
    End Sub
End Class
