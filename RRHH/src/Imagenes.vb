''' <summary>
''' Shows a record's image at full size and lets the user choose another image file.
''' </summary>
Public Module Imagenes

    ' Shows imagen under the record's code and description, on the gradient color1 → color2 of
    ' the calling screen. When the user accepts another file, direccion becomes its path.
    Public Sub MostrarImagen(ByVal color1 As Color, ByVal color2 As Color, ByVal titulo1 As String, ByVal titulo2 As String, ByVal codigo As String, ByVal descripcion As String, ByVal imagen As Image, ByRef direccion As String)
        Dim ventana As New frmImagen(color1, color2)
        ventana.Label1.Text = titulo1 & ": " & codigo
        ventana.Label2.Text = titulo2 & ": " & descripcion
        ventana.PictureBox1.Image = imagen
        If ventana.ShowDialog() = DialogResult.OK AndAlso ventana.TextBox1.Text.Trim <> "" Then direccion = ventana.TextBox1.Text.Trim
        ventana.PictureBox1.Image = Nothing
        ventana.Dispose()
    End Sub

End Module

''' <summary>
''' The window of MostrarImagen: TextBox1 holds the path of the new image, typed or chosen with
''' the "..." button; Aceptar closes with OK.
''' </summary>
Public Class frmImagen
    Inherits Form
    Friend Label1 As New Label With {.Location = New Point(8, 8), .AutoSize = True, .BackColor = Color.Transparent}
    Friend Label2 As New Label With {.Location = New Point(8, 28), .AutoSize = True, .BackColor = Color.Transparent}
    Friend PictureBox1 As New PictureBox With {.Location = New Point(8, 50), .Size = New Size(464, 320), .SizeMode = PictureBoxSizeMode.Zoom}
    Friend TextBox1 As New TextBox With {.Location = New Point(8, 380), .Size = New Size(424, 20)}
    Friend WithEvents cmdExaminar As New Button With {.Location = New Point(440, 378), .Size = New Size(32, 23), .Text = "..."}
    Friend WithEvents cmdAceptar As New Button With {.Location = New Point(316, 410), .Text = "&Aceptar", .DialogResult = DialogResult.OK}
    Friend cmdCancelar As New Button With {.Location = New Point(397, 410), .Text = "&Cancelar", .DialogResult = DialogResult.Cancel}
    Private color1, color2 As Color

    Public Sub New(ByVal color1 As Color, ByVal color2 As Color)
        Me.color1 = color1
        Me.color2 = color2
        Text = "Imagen"
        ClientSize = New Size(480, 442)
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = cmdAceptar
        CancelButton = cmdCancelar
        Controls.AddRange(New Control() {Label1, Label2, PictureBox1, TextBox1, cmdExaminar, cmdAceptar, cmdCancelar})
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If ClientRectangle.Width = 0 OrElse ClientRectangle.Height = 0 Then Exit Sub
        Using br As New Drawing2D.LinearGradientBrush(ClientRectangle, color1, color2, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, ClientRectangle)
        End Using
    End Sub

    Private Sub cmdExaminar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExaminar.Click
        Dim abrir As New OpenFileDialog
        abrir.Filter = "Imágenes (*.jpg;*.bmp;*.gif;*.png)|*.jpg;*.bmp;*.gif;*.png"
        If abrir.ShowDialog() = DialogResult.OK Then TextBox1.Text = abrir.FileName
    End Sub

    ' A path to no file is refused and the window stays open.
    Private Sub cmdAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAceptar.Click
        If TextBox1.Text.Trim <> "" AndAlso Not IO.File.Exists(TextBox1.Text.Trim) Then
            Mensaje("El archivo no existe")
            DialogResult = DialogResult.None
        End If
    End Sub
End Class
