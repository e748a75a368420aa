''' <summary>
''' Grid column of images stored as bytes (image columns of the database): the cell shows the
''' image scaled into it; an empty cell shows nothing.
''' </summary>
Public Class DataGridImagenColumn
    Inherits DataGridTextBoxColumn

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        Dim datos As Byte() = TryCast(GetColumnValueAtRow(source, rowNum), Byte())
        If datos Is Nothing OrElse datos.Length = 0 Then Exit Sub
        Try
            Using imagen As Image = Image.FromStream(New IO.MemoryStream(datos))
                g.DrawImage(imagen, bounds)
            End Using
        Catch ex As Exception
            ' Bytes that are no image leave the cell empty.
        End Try
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Paint(g, bounds, source, rowNum, Brushes.White, Brushes.Black, alignToRight)
    End Sub
End Class
