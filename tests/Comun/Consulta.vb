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
End Module
