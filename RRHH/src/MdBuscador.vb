''' <summary>
''' The search of the screens' Buscar buttons: lists a table's rows in BuscarCodigo and leaves the
''' row chosen in Campo_clave_tablas (0 when none is), Campo_numero_tablas and
''' Campo_descripcion_tablas.
''' </summary>
Public Module MdBuscador
    Public Campo_clave_tablas As Object = 0
    Public Campo_numero_tablas As String = ""
    Public Campo_descripcion_tablas As String = ""

    ' tabla (a table or a join), its key, number and description columns (or expressions) and the
    ' window's title. condicionWhere, when given, is the condition ending in "CODEMPRESA = " that
    ' a join needs. The other arguments name further columns that this list does not show.
    Public Sub Buscar_Tabla(ByVal tabla As String, ByVal campoDescripcion As String, ByVal campoClave As String, ByVal campoNumero As String, ByVal titulo As String, ByVal condicionWhere As String, _
                            ByVal p7 As String, ByVal p8 As String, ByVal campo1 As String, ByVal titulo1 As String, ByVal campo2 As String, ByVal titulo2 As String, _
                            ByVal campo3 As String, ByVal titulo3 As String, ByVal campo4 As String, ByVal titulo4 As String)
        Campo_clave_tablas = 0
        Campo_numero_tablas = ""
        Campo_descripcion_tablas = ""
        CodigoBus = campoClave
        DescripcionBus = campoDescripcion
        NumCodigoBus = campoNumero
        NombretablaBus = tabla
        Dim buscador As New BuscarCodigo
        buscador.Text = titulo
        buscador.sentencia_where = condicionWhere
        If buscador.ShowDialog() = DialogResult.OK Then
            Dim fila As DataRowView = CType(buscador.BindingContext(buscador.dgBusqueda.DataSource).Current, DataRowView)
            Campo_clave_tablas = fila("CODIGO")
            Campo_numero_tablas = fila("NUMERO").ToString
            Campo_descripcion_tablas = fila("DESCRIPCION").ToString
        End If
        buscador.Dispose()
    End Sub
End Module
