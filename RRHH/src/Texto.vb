''' <summary>
''' Editor of an RTF file. direccion is the file opened on Load and, after Guardar, the file
''' written: a new text without a file is written to a new file in the temporary folder. Abrir
''' opens another file, Nuevo starts an empty text with no file.
''' </summary>
Public Class Texto
    Public direccion As String = ""

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub Texto_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If direccion <> "" AndAlso IO.File.Exists(direccion) Then RichTextBox1.LoadFile(direccion)
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Dim abrir As New OpenFileDialog
        abrir.Filter = "Texto enriquecido (*.rtf)|*.rtf"
        If abrir.ShowDialog() = DialogResult.OK Then
            direccion = abrir.FileName
            RichTextBox1.LoadFile(direccion)
        End If
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        If direccion = "" Then direccion = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".rtf")
        RichTextBox1.SaveFile(direccion)
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        direccion = ""
        RichTextBox1.Clear()
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Me.Close()
    End Sub

End Class
