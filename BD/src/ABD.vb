''' <summary>
''' Opens and closes the connections of every data-access class. The connection string is the
''' setting "BD" of the running program's .config.
''' </summary>
Public Class ABD

    Private Function Cadena() As String
        Return Configuration.ConfigurationManager.ConnectionStrings("BD").ConnectionString
    End Function

    ' A variable that is Nothing or has no connection string gets a new connection; the caller's
    ' variable holds it open on return.
    Public Sub Abrir(ByRef cn As SqlConnection)
        If cn Is Nothing OrElse cn.ConnectionString = "" Then cn = New SqlConnection(Cadena())
        If cn.State <> ConnectionState.Open Then cn.Open()
    End Sub

    Public Function Abrir() As SqlConnection
        Dim cn As SqlConnection = Nothing
        Abrir(cn)
        Return cn
    End Function

    ' Safe on a connection that is closed already or Nothing.
    Public Sub Cerrar(ByRef cn As SqlConnection)
        If cn IsNot Nothing AndAlso cn.State <> ConnectionState.Closed Then cn.Close()
    End Sub

End Class
