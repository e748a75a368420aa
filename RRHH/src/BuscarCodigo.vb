''' <summary>
''' The search dialog: lists code, number and description of the table that the globals CodigoBus,
''' NumCodigoBus, DescripcionBus and NombretablaBus name, on the company's rows (sentencia_where, when
''' given, is a condition ending in "CODEMPRESA = "). The row chosen closes it with OK and its code in
''' ResultadoBusqueda.
''' </summary>
Public Class BuscarCodigo

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Public sentencia_where As String = ""
    Public ResultadoBusqueda As New parametros
    Dim dtBusqueda As New DataTable

    Private Sub BuscarCodigo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ser As New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        Try
            Dim da As New SqlClient.SqlDataAdapter("SELECT " & CodigoBus & " AS CODIGO, RTRIM(" & NumCodigoBus & ") AS NUMERO, RTRIM(" & DescripcionBus & ") AS DESCRIPCION FROM " & NombretablaBus & _
                                                   " WHERE " & IIf(sentencia_where = "", "CODEMPRESA = ", sentencia_where) & "@EMPRESA ORDER BY 3", cnn)
            da.SelectCommand.Parameters.AddWithValue("@EMPRESA", EmpCodigo)
            da.Fill(dtBusqueda)
        Finally
            ser.Cerrar(cnn)
        End Try
        dgBusqueda.DataSource = dtBusqueda
        dgBusqueda.Enabled = dtBusqueda.Rows.Count > 0
    End Sub

    ' Shows only the rows whose description contains what is typed. Mono's DataGrid fails when it
    ' takes the focus with no rows, so an empty list cannot be entered.
    Private Sub txtBuscar_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        dtBusqueda.DefaultView.RowFilter = "DESCRIPCION LIKE '%" & txtBuscar.Text.Replace("'", "''").Replace("[", "").Replace("*", "").Replace("%", "") & "%'"
        dgBusqueda.Enabled = dtBusqueda.DefaultView.Count > 0
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click, dgBusqueda.DoubleClick
        If Me.BindingContext(dtBusqueda).Count = 0 Then Exit Sub
        ResultadoBusqueda.CodBuscar = CType(Me.BindingContext(dtBusqueda).Current, DataRowView)("CODIGO")
        DialogResult = DialogResult.OK
    End Sub

End Class
