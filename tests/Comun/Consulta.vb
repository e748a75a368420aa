' Shared by the VB test projects: reads back what a job stored, on the database the "BD" setting
' names. The jobs share tables, so the tests of one assembly run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Consulta
    Public Function Leer(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("BD").ConnectionString)
            Dim da As New SqlDataAdapter(sql, cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function Valor(ByVal sql As String) As Object
        Dim dt As DataTable = Leer(sql)
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)(0)
    End Function

    ' Runs each lookup 101 times, each on a new instance kept alive. A lookup that keeps its
    ' connection open, or whose reader keeps it open once closed, runs the pool (100 at most) dry.
    Public Sub DevuelvenSuConexion(Of T As New)(ByVal ParamArray consultas() As Action(Of T))
        Dim instancias As New List(Of T)
        For Each consulta As Action(Of T) In consultas
            For i As Integer = 0 To 100
                instancias.Add(New T)
                consulta(instancias(instancias.Count - 1))
            Next
        Next
        GC.KeepAlive(instancias)
    End Sub
End Module
