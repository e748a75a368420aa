' Checks whether a table holds rows by running a MAX query built from a numeric value and a table
' name. A private helper turns the name into a bracket-quoted identifier. The query runs on a
' connection opened through ABD and kept in class fields, which is closed after each call.
Imports BD


Public Class Contabilidad


    Private ser As New ABD
    Private sql As String
    Private cmd As System.Data.SqlClient.SqlCommand
    Private ds As DataSet
    Private dr As System.Data.SqlClient.SqlDataReader
    Private da As System.Data.SqlClient.SqlDataAdapter
    Private cnn As New System.Data.SqlClient.SqlConnection


    Public Function VerificarMadre(ByVal cuenta_contable As Int64, ByVal nombre_tabla As String) As Boolean
        ser = New ABD
        cnn = ser.Abrir
        sql = ""

        sql = "SELECT MAX(" & cuenta_contable & ") AS existe FROM " & NombreTabla(nombre_tabla) & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' MAX of a constant gives that number when the table has rows and NULL when it is
                ' empty. Converting NULL to Boolean throws, so the Catch returns False; a value of
                ' zero also yields False.
                Return dr("existe")
            Catch
                Return False
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally
            cnn.Close()
        End Try
    End Function

    Private Function NombreTabla(ByVal nombre As String) As String
        Dim partes() As String = nombre.Split("."c)
        Dim i As Integer
        For i = 0 To partes.Length - 1
            Dim parte As String = partes(i).Trim()
            If parte.Length >= 2 AndAlso parte.StartsWith("[") AndAlso parte.EndsWith("]") Then
                ' Strips one layer of brackets and unescapes, so "[a]]b]" becomes "a]b" and is not
                ' quoted twice.
                parte = parte.Substring(1, parte.Length - 2).Replace("]]", "]")
            End If
            ' Re-escapes closing brackets before quoting, so "dbo.[a]]b]" becomes "[dbo].[a]]b]".
            partes(i) = "[" & parte.Replace("]", "]]") & "]"
        Next
        Return String.Join(".", partes)
    End Function


End Class
