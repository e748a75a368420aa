' Stands in for vbWindowsUI.VSNetMenuProvider (outside control library): draws the owner-drawn
' menu items of a form, each with its text, its shortcut (or the arrow of its submenu) and the
' image of ImageList it is given.
Public Class VSNetMenuProvider
    Inherits System.ComponentModel.Component

    Private _imageList As ImageList
    Private indices As New Hashtable

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New()
        container.Add(Me)
    End Sub

    Public Property ImageList() As ImageList
        Get
            Return _imageList
        End Get
        Set(ByVal value As ImageList)
            _imageList = value
        End Set
    End Property

    ' Called once for every item by the designer: the item is drawn from then on.
    Public Sub SetImageIndex(ByVal item As MenuItem, ByVal index As Integer)
        If Not indices.ContainsKey(item) Then
            AddHandler item.MeasureItem, AddressOf Medir
            AddHandler item.DrawItem, AddressOf Dibujar
        End If
        indices(item) = index
    End Sub

    Private Function EnBarra(ByVal item As MenuItem) As Boolean
        Return TypeOf item.Parent Is MainMenu
    End Function

    Private Function Atajo(ByVal item As MenuItem) As String
        If item.Shortcut = Shortcut.None OrElse Not item.ShowShortcut Then Return ""
        Return System.ComponentModel.TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(item.Shortcut, Keys))
    End Function

    Private Sub Medir(ByVal sender As Object, ByVal e As MeasureItemEventArgs)
        Dim item As MenuItem = CType(sender, MenuItem)
        If item.Text = "-" Then
            e.ItemHeight = 5
            e.ItemWidth = 10
            Exit Sub
        End If
        Dim tamano As SizeF = e.Graphics.MeasureString(item.Text.Replace("&", "") & "    " & Atajo(item), SystemInformation.MenuFont)
        If EnBarra(item) Then
            e.ItemWidth = CInt(tamano.Width) + 4
            e.ItemHeight = SystemInformation.MenuHeight
        Else
            e.ItemWidth = CInt(tamano.Width) + 30
            e.ItemHeight = Math.Max(22, CInt(tamano.Height) + 6)
        End If
    End Sub

    Private Sub Dibujar(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        Dim item As MenuItem = CType(sender, MenuItem)
        If Not item.Visible Then Exit Sub
        Dim r As Rectangle = e.Bounds
        Dim marcado As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected OrElse (e.State And DrawItemState.HotLight) = DrawItemState.HotLight
        Dim fondo As Color = IIf(marcado, SystemColors.Highlight, SystemColors.Menu)
        Dim letra As Color = IIf(marcado, SystemColors.HighlightText, IIf(item.Enabled, SystemColors.MenuText, SystemColors.GrayText))
        e.Graphics.FillRectangle(New SolidBrush(fondo), r)
        If item.Text = "-" Then
            e.Graphics.DrawLine(SystemPens.ControlDark, r.Left + 24, r.Top + 2, r.Right, r.Top + 2)
            Exit Sub
        End If
        Dim formato As New StringFormat
        formato.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        formato.LineAlignment = StringAlignment.Center
        Dim pincel As New SolidBrush(letra)
        If EnBarra(item) Then
            formato.Alignment = StringAlignment.Center
            e.Graphics.DrawString(item.Text, SystemInformation.MenuFont, pincel, RectangleF.op_Implicit(r), formato)
            Exit Sub
        End If
        Dim indice As Integer = CInt(indices(item))
        If Not _imageList Is Nothing AndAlso indice >= 0 AndAlso indice < _imageList.Images.Count Then
            _imageList.Draw(e.Graphics, r.Left + 3, r.Top + (r.Height - 16) \ 2, indice)
        End If
        Dim texto As New RectangleF(r.Left + 24, r.Top, r.Width - 28, r.Height)
        e.Graphics.DrawString(item.Text, SystemInformation.MenuFont, pincel, texto, formato)
        formato.Alignment = StringAlignment.Far
        e.Graphics.DrawString(IIf(item.IsParent, "►", Atajo(item)), SystemInformation.MenuFont, pincel, texto, formato)
    End Sub

End Class
