Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' The program's text box for amounts. Text shows the amount as the culture writes it, with
''' TxtMonedaDecimales decimals (1.500.000 or 1.500,50 in es-PY); TxtMonedaBase holds the same
''' amount as the database takes it, with a point for decimals ("1500000", "1500.5").
''' </summary>
Public Class TxtMoneda
    Inherits TextBox

    Public TxtMonedaBase As String = "0"
    Public TxtMonedaDecimales As Integer

    Public Sub New()
        TextAlign = HorizontalAlignment.Right
    End Sub

    Public Sub New(ByVal container As IContainer)
        Me.New()
        container.Add(Me)
    End Sub

    ' Shows texto, an amount as the culture writes it, with TxtMonedaDecimales decimals.
    Public Sub TextoSQL(ByVal texto As String)
        Text = Importe(texto).ToString("N" & TxtMonedaDecimales, CultureInfo.CurrentCulture)
    End Sub

    ' Rounded to TxtMonedaDecimales; text that is no amount counts as 0.
    Private Function Importe(ByVal texto As String) As Decimal
        Dim valor As Decimal
        Decimal.TryParse(texto, NumberStyles.Number, CultureInfo.CurrentCulture, valor)
        Return Math.Round(valor, TxtMonedaDecimales)
    End Function

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        TxtMonedaBase = Importe(Text).ToString(CultureInfo.InvariantCulture)
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        If Text.Trim <> "" Then TextoSQL(Text)
        MyBase.OnLeave(e)
    End Sub
End Class
