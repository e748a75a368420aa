' Provides a date-entry text box that accepts only digits, "*", backspace and Enter, and inserts
' the separator after the day and month digits. Whenever the text parses as a date, on change,
' validation or refresh, any non-digit character is rewritten to the chosen separator. Empty or
' unparsable text is replaced by a blank mask built from the separator, and Mensaje reports "0" or
' a short status after each action. An optional MonthCalendar attached through AsignaCalendario
' opens on the "c" key and writes its chosen date back. FechaCadena, FechaANSI and FechaDate read
' the text back as a string, a "yyyyMMdd 00:00:00" string or a DateTime.
Imports System.ComponentModel
Partial Public Class Fecha
    ''' <summary>
    ''' Blank placeholder with the separator at positions 2 and 5, for example "  /  /    " when the
    ''' separator is "/".
    ''' </summary>
    Dim strMascara As String
    ''' <summary>
    ''' Keys the KeyPress handler lets through; every other key is swallowed.
    ''' </summary>
    Dim strCadena As String
    Dim strSeparador As String
    ''' <summary>
    ''' Status exposed by Mensaje, where "0" means there is nothing to report.
    ''' </summary>
    Dim strMensaje As String
    Dim utilizaCalendario As Boolean

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        strCadena = "0123456789*" & vbBack & vbCr
        strSeparador = "/"
        strMensaje = "0"
        strMascara = ""
        utilizaCalendario = False
        Me.BorderStyle = BorderStyle.FixedSingle
        ' Ten characters fit dd/mm/yyyy with a one-character separator.
        Me.MaxLength = 10
        ' The mask must be built after strSeparador is set, because CrearMascara reads the field
        ' rather than its argument.
        CrearMascara(strSeparador)
    End Sub

    Public Overrides Sub Refresh()
        MyBase.Refresh()
        If IsDate(Text) Then
            Dim i As Integer
            For i = 0 To Text.Length - 1
                ' Each foreign character is replaced everywhere at once; with separator "-", the
                ' "/" at index 2 turns "05/03/2024" into "05-03-2024".
                If Not IsNumeric(Text.Substring(i, 1)) Then
                    If Text.Substring(i, 1) <> strSeparador Then
                        Text = Text.Replace(Text.Substring(i, 1), strSeparador)
                    End If
                End If
            Next
        Else
            ' The mask itself does not parse as a date, so refreshing a blank control just puts
            ' the mask back.
            ResetText()
        End If
    End Sub

    ''' <summary>
    ''' Evento que se controla para validar el ingreso de datos
    ''' </summary>
    Private Sub Fecha_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim NumeroAscii As Int16
        NumeroAscii = Asc(e.KeyChar)
        strMensaje = "0"
        ' InStr returns 0 when the typed key is absent from the allowed set.
        If InStr(strCadena, e.KeyChar) = 0 Then
            If NumeroAscii = 99 And utilizaCalendario = True Then 'Tecla "c" presionada. Abre el calendario
                MiCalendario.Top = Me.Top + Me.Height
                MiCalendario.Left = Me.Left
                MiCalendario.SetDate(FechaDate)
                MiCalendario.Visible = True
                MiCalendario.Focus()
            End If
            e.Handled = True
        Else
            ' Rutina para ingresar y editar la fecha, usando el separador definido
            If Text = strMascara Then Text = ""
            ' Key 42 is "*", which inserts today's date; setting Handled keeps the asterisk itself
            ' out of the text.
            If NumeroAscii = 42 Then
                Text = Now.ToShortDateString()
                Text = Text.Replace("/", strSeparador)
                Me.SelectionStart = Text.Length
                strMensaje = "Fecha de hoy"
                e.Handled = True
            End If


            ' KeyPress runs before the key is inserted, so after "05" the separator is appended
            ' first and the next digit lands after it. Backspace and Enter skip this so editing
            ' does not re-add separators.
            If Not NumeroAscii = 8 And Not NumeroAscii = 13 And (Text.Length = 2 Or Text.Length = 5) Then
                Me.AppendText(strSeparador)
            End If
        End If
    End Sub

    Private Sub Fecha_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Validated
        'Rutina que valida que la fecha ingesada sea correcta
        If IsDate(Text) Then
            Dim i As Integer
            For i = 0 To Text.Length - 1
                If Not IsNumeric(Text.Substring(i, 1)) Then
                    If Text.Substring(i, 1) <> strSeparador Then
                        Text = Text.Replace(Text.Substring(i, 1), strSeparador)
                    End If
                End If
            Next
            strMensaje = "0"
        Else
            ' Empty text and the untouched mask clear the message, while any other invalid text is
            ' reset to the mask and flagged.
            If Text = "" Then
                Text = strMascara
                strMensaje = "0"
            ElseIf Text <> strMascara Then
                Text = strMascara
                strMensaje = "Fecha no valida"
            ElseIf Text = strMascara Then
                strMensaje = "0"
            Else
                strMensaje = "Fecha no valida"
            End If
        End If
    End Sub

    Private Sub Fecha_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        If IsDate(Text) Then
            Dim i As Integer
            For i = 0 To Text.Length - 1
                If Not IsNumeric(Text.Substring(i, 1)) Then
                    If Text.Substring(i, 1) <> strSeparador Then
                        ' Assigning Text raises TextChanged again, but the nested pass finds only
                        ' digits and separators and changes nothing.
                        Text = Text.Replace(Text.Substring(i, 1), strSeparador)
                    End If
                End If
            Next
        End If
    End Sub

    Public Overrides Sub ResetText()
        Text = strMascara
        strMensaje = "0"
    End Sub

    Private Sub CrearMascara(ByVal value As String)
        strMascara = "  " + strSeparador + "  " + strSeparador + "    "
    End Sub

    Sub AsignaCalendario(ByRef Calendario As System.Windows.Forms.MonthCalendar)
        MiCalendario = Calendario
        utilizaCalendario = True
    End Sub

    Private Sub Fecha_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        MiCalendario.Visible = False
        ' Selecting everything lets the next keystroke replace the whole date.
        Me.SelectionStart = 0
        Me.SelectionLength = Text.Length
    End Sub

    Private Sub MiCalendario_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MiCalendario.DateChanged
        ' CStr of a midnight date yields only the date part, in the current culture's short
        ' format.
        Text = CStr(e.Start)
        Text = Text.Replace("/", strSeparador)
    End Sub

    <CategoryAttribute("Control de Fecha"), _
    DescriptionAttribute("Permite definir el separador de fechas"), _
    DefaultValueAttribute("/")> _
    Public Overloads Property Separador() As String
        Get
            Return strSeparador
        End Get
        Set(ByVal value As String)
            If value = "" Then
                ' An empty separator falls back to "/", and the mask is rebuilt either way.
                strSeparador = "/"
            Else
                strSeparador = value
            End If

            CrearMascara(strSeparador)
        End Set
    End Property

    <DefaultValueAttribute(""), _
    CategoryAttribute("Control de Fecha"), _
    DescriptionAttribute("Devuelve un Mensaje que depende de la accion realizada en el control")> _
    Public ReadOnly Property Mensaje() As String
        Get
            Return strMensaje
        End Get
    End Property

    <CategoryAttribute("Control de Fecha"), _
    DescriptionAttribute("Devuelve el valor de fecha en formato de cadena"), _
    DefaultValueAttribute("")> _
    Public ReadOnly Property FechaCadena() As String
        Get

            If IsDate(Text) Then
                Return CDate(Text).ToShortDateString()
            Else
                Return ""
            End If

        End Get

    End Property

    <CategoryAttribute("Control de Fecha"), _
    DescriptionAttribute("Devuelve el valor de fecha en formato de cadena estándar"), _
    DefaultValueAttribute("")> _
    Public ReadOnly Property FechaANSI() As String
        Get

            If IsDate(Text) Then
                Dim Cadena As String = ""
                ' Reads fixed positions from dd/mm/yyyy text, so dd/mm/yyyy becomes "yyyymmdd
                ' 00:00:00". Shorter date text is converted through CDate instead.
                If Text.Length = 10 Then
                    ' Fixed positions assume day first, so "05/03/2024" gives "2024" + "03" + "05"
                    ' = "20240305 00:00:00".
                    Cadena = Cadena + Text.Substring(6, 4) + Text.Substring(3, 2) + Text.Substring(0, 2) + " 00:00:00"
                Else
                    ' Shorter text such as "5/3/2024" is parsed by CDate and then formatted with
                    ' the invariant culture.
                    Cadena = CDate(Text).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) + " 00:00:00"
                End If
                Return Cadena
            Else
                Return ""
            End If
        End Get
    End Property

    <CategoryAttribute("Control de Fecha"), _
    DescriptionAttribute("Devuelve el valor de fecha en formato de DateTime"), _
    DefaultValueAttribute("01/01/1900")> _
    Public Overloads Property FechaDate() As DateTime
        Get
            If IsDate(Text) Then
                Return CDate(Text)
            Else
                ' The fallback date reads the same whether the culture puts the day or the month
                ' first.
                Return CDate("01/01/1900")
            End If
        End Get
        Set(ByVal Value As DateTime)
            ' The culture's short date is written here, and TextChanged then rewrites its
            ' separators.
            Text = Value.ToShortDateString
        End Set

    End Property
End Class
