Imports BD
Imports System.Data.SqlClient

''' <summary>
''' Lookups and helpers shared by every part. Each one runs on its own connection (outside the
''' caller's transaction), except MaximoMas1, which uses the connection it is given, and
''' EstablerPrioridad when it is given the caller's command. Table and
''' column names are spliced into the SQL as the callers pass them, expressions included.
''' </summary>
Public Class Funcion
    Private ser As New ABD

    ' Runs a query on a connection of its own and returns the first row's given column, or
    ' Nothing when there is no row or the query fails.
    Private Function Leer(ByVal sql As String, ByVal columna As Object, ByVal ParamArray parametros() As Object) As Object
        Dim cn As SqlConnection = Nothing
        Try
            ser.Abrir(cn)
            Dim cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To parametros.Length - 1 Step 2
                cmd.Parameters.AddWithValue(parametros(i), parametros(i + 1))
            Next
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            If dr.Read() Then Return dr(columna)
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            ser.Cerrar(cn)
        End Try
    End Function

    Private Function Consultar(ByVal sql As String, ByVal ParamArray parametros() As Object) As DataSet
        Dim cn As SqlConnection = Nothing
        Dim ds As New DataSet
        Try
            ser.Abrir(cn)
            Dim da As New SqlDataAdapter(sql, cn)
            For i As Integer = 0 To parametros.Length - 1 Step 2
                da.SelectCommand.Parameters.AddWithValue(parametros(i), parametros(i + 1))
            Next
            da.Fill(ds)
        Finally
            ser.Cerrar(cn)
        End Try
        Return ds
    End Function

    ' Runs sql on its own connection, or on the caller's cmd (inside the caller's transaction,
    ' its parameters cleared before and after) when one is given.
    Private Sub Ejecutar(ByVal cmd As SqlCommand, ByVal sql As String, ByVal ParamArray parametros() As Object)
        Dim cn As SqlConnection = Nothing
        Try
            If cmd Is Nothing Then
                ser.Abrir(cn)
                cmd = New SqlCommand("", cn)
            End If
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            For i As Integer = 0 To parametros.Length - 1 Step 2
                cmd.Parameters.AddWithValue(parametros(i), parametros(i + 1))
            Next
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
        Finally
            ser.Cerrar(cn)
        End Try
    End Sub

    ' The text of campo (a column or an expression) for the row whose campoClave is valor, or
    ' "0" when there is none. The last column of the SELECT list is read.
    Public Function Descripcion_Tabla(ByVal campo As String, ByVal tabla As String, ByVal campoClave As String, ByVal valor As Object, ByVal codEmpresa As Object) As String
        Dim r As Object = Leer("SELECT RTRIM(" & campo & ") AS DESCRIPCION FROM " & tabla & " WHERE " & campoClave & " = '" & valor & "' AND CODEMPRESA = " & codEmpresa, "DESCRIPCION")
        If r Is Nothing OrElse IsDBNull(r) Then Return "0"
        Return r.ToString
    End Function

    ' campo of the first row whose campoFiltro is valor, or 0 when there is none.
    Public Function Validar_Tabla(ByVal campo As String, ByVal tabla As String, ByVal campoFiltro As String, ByVal valor As Object, ByVal codEmpresa As Object) As Long
        Return Numero(Leer("SELECT " & campo & " FROM " & tabla & " WHERE " & campoFiltro & " = '" & valor & "' AND CODEMPRESA = " & codEmpresa, 0))
    End Function

    Public Function Validar_Tabla_Sin_Empresa(ByVal campo As String, ByVal tabla As String, ByVal campoFiltro As String, ByVal valor As Object) As Long
        Return Numero(Leer("SELECT " & campo & " FROM " & tabla & " WHERE " & campoFiltro & " = '" & valor & "'", 0))
    End Function

    ' The highest campo of tabla (which may carry its own WHERE), 0 on an empty table.
    Public Function Maximo(ByVal campo As String, ByVal tabla As String) As Long
        Return Numero(Leer("SELECT ISNULL(MAX(" & campo & "), 0) FROM " & tabla, 0))
    End Function

    ' The next code of tabla, read on the caller's open connection.
    Public Function MaximoMas1(ByVal campo As String, ByVal tabla As String, ByVal cn As SqlConnection) As Long
        Dim cmd As New SqlCommand("SELECT ISNULL(MAX(" & campo & "), 0) + 1 FROM " & tabla, cn)
        Return Numero(cmd.ExecuteScalar())
    End Function

    ' The highest code of tabla, read inside the caller's transaction and locked until it ends, so
    ' that two saves at once can't both take the next code.
    Public Function MaximoBloqueado(ByVal campo As String, ByVal tabla As String, ByVal tr As SqlTransaction) As Long
        Dim cmd As New SqlCommand("SELECT ISNULL(MAX(" & campo & "), 0) FROM " & tabla & " WITH (UPDLOCK, HOLDLOCK)", tr.Connection, tr)
        Return Numero(cmd.ExecuteScalar())
    End Function

    Private Function Numero(ByVal valor As Object) As Long
        If valor Is Nothing OrElse IsDBNull(valor) Then Return 0
        Return CLng(valor)
    End Function

    ' Whether some row of the company already has priority 1.
    Public Function ExistePrioridad(ByVal tabla As String, ByVal campoCodigo As String, ByVal codEmpresa As Long, ByVal campoEmpresa As String, ByVal campoPrioridad As String) As Boolean
        Return Numero(Leer("SELECT COUNT(" & campoCodigo & ") FROM " & tabla & " WHERE " & campoEmpresa & " = @EMPRESA AND " & campoPrioridad & " = 1", 0, "@EMPRESA", codEmpresa)) > 0
    End Function

    ' Sets the priority of every row of the company to valor.
    ' Given the caller's command, the update runs on it, inside the caller's transaction.
    Public Sub EstablerPrioridad(ByVal tabla As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal campoUsuario As String, ByVal campoFecha As String, ByVal campoEmpresa As String, ByVal campoPrioridad As String, ByVal valor As Integer, Optional ByVal cmd As SqlCommand = Nothing)
        Ejecutar(cmd, "UPDATE " & tabla & " SET " & campoPrioridad & " = @VALOR, " & campoUsuario & " = @USUARIO, " & campoFecha & " = GETDATE() WHERE " & campoEmpresa & " = @EMPRESA", _
                 "@VALOR", valor, "@USUARIO", codUsuario, "@EMPRESA", codEmpresa)
    End Sub

    ' The selling rates of the date for the currency and for the company's second currency.
    Public Function Moneda_Cotizacion(ByVal codEmpresa As Long, ByVal codMoneda As Long, ByVal fecha As String) As DataSet
        Return Consultar("SELECT C.FACTORVENTA AS Cotizacion1venta, ISNULL((SELECT MAX(C2.FACTORVENTA) FROM COTIZACION C2, CONFIGURACION F " & _
                     "WHERE C2.CODMONEDA = F.MONEDA2 AND F.CODEMPRESA = @EMPRESA AND C2.FECHAMOVIMIENTO = @FECHA), 0) AS Cotizacion2venta " & _
                     "FROM COTIZACION C WHERE C.CODMONEDA = @MONEDA AND C.FECHAMOVIMIENTO = @FECHA", _
                     "@EMPRESA", codEmpresa, "@MONEDA", codMoneda, "@FECHA", fecha)
    End Function

    ' campo of the rows whose campoClave is valor, as the column NUMCODIGO of table "Table".
    Public Function DsRecorrerTabla(ByVal campo As String, ByVal tabla As String, ByVal campoClave As String, ByVal valor As Object, ByVal codEmpresa As Object) As DataSet
        Return Consultar("SELECT " & campo & " AS NUMCODIGO FROM " & tabla & " WHERE " & campoClave & " = @VALOR AND CODEMPRESA = @EMPRESA", "@VALOR", valor, "@EMPRESA", codEmpresa)
    End Function

    ' The user's rights on a module of a system: one row of MODULOUSUARIO, or Nothing.
    Private Function Permisos(ByVal moduloCodigo As String, ByVal numSistemas As Object, ByVal usuCodigo As Object, ByVal modulos As String, ByVal sistemas As String, ByVal moduloUsuario As String, ByVal empCodigo As Object) As DataRow
        Dim ds As DataSet = Consultar("SELECT MU.* FROM " & moduloUsuario & " MU, " & modulos & " M, " & sistemas & " S " & _
                                  "WHERE MU.CODMODULO = M.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND M.DESMODULO = @MODULO " & _
                                  "AND S.NUMSISTEMAS = @SISTEMA AND MU.CODUSUARIO = @USUARIO AND MU.CODEMPRESA = @EMPRESA", _
                                  "@MODULO", moduloCodigo, "@SISTEMA", numSistemas, "@USUARIO", usuCodigo, "@EMPRESA", empCodigo)
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Return ds.Tables(0).Rows(0)
    End Function

    ' 0 denies the menu option: the user has no right to see the module.
    Public Function Entrar_OpciondeMenu(ByVal usuCodigo As Object, ByVal moduloCodigo As String, ByVal empCodigo As Object, ByVal numSistemas As Object) As Integer
        Dim fila As DataRow = Permisos(moduloCodigo, numSistemas, usuCodigo, "MODULOS", "SISTEMAS", "MODULOUSUARIO", empCodigo)
        If fila Is Nothing Then Return 0
        Return CInt(fila("SELECTS"))
    End Function

    ' Enables the form's buttons as the user's rights on the module grant them.
    Public Function Otorgarpermisos_sin_reporte(ByVal moduloCodigo As String, ByVal numSistemas As Object, ByVal usuCodigo As Object, ByVal modulos As String, ByVal usuario As String, ByVal sistemas As String, ByVal moduloUsuario As String, _
            ByVal cmdAnterior As Button, ByVal cmdPrimero As Button, ByVal cmdSiguiente As Button, ByVal cmdUltimo As Button, ByVal cmdEliminar As Button, ByVal cmdBuscar As Button, ByVal cmdNuevo As Button, ByVal cmdModificar As Button, ByVal empCodigo As Object) As Boolean
        Dim fila As DataRow = Permisos(moduloCodigo, numSistemas, usuCodigo, modulos, sistemas, moduloUsuario, empCodigo)
        If fila Is Nothing Then Return False
        Dim ver As Boolean = CInt(fila("SELECTS")) = 1
        cmdAnterior.Enabled = ver
        cmdPrimero.Enabled = ver
        cmdSiguiente.Enabled = ver
        cmdUltimo.Enabled = ver
        cmdBuscar.Enabled = ver
        cmdEliminar.Enabled = CInt(fila("DELETES")) = 1
        cmdNuevo.Enabled = CInt(fila("INSERTS")) = 1
        cmdModificar.Enabled = CInt(fila("UPDATES")) = 1
        Return True
    End Function

    Public Function Otorgarpermisos_reportes(ByVal moduloCodigo As String, ByVal numSistemas As Object, ByVal usuCodigo As Object, ByVal modulos As String, ByVal usuario As String, ByVal sistemas As String, ByVal moduloUsuario As String, ByVal cmdMostrar As Button, ByVal empCodigo As Object) As Boolean
        Dim fila As DataRow = Permisos(moduloCodigo, numSistemas, usuCodigo, modulos, sistemas, moduloUsuario, empCodigo)
        If fila Is Nothing Then Return False
        cmdMostrar.Enabled = CInt(fila("PRINTS")) = 1
        Return True
    End Function

    Public Function SistemasExiste(ByVal sistema As String, ByVal empCodigo As Object) As Boolean
        Return Numero(Leer("SELECT COUNT(*) FROM SISTEMAS WHERE DESSISTEMAS = @SISTEMA AND CODEMPRESA = @EMPRESA", 0, "@SISTEMA", sistema, "@EMPRESA", empCodigo)) > 0
    End Function

    Public Sub InsertarSistemas(ByVal usuCodigo As Object, ByVal empCodigo As Object, ByVal numero As String, ByVal sistema As String)
        Ejecutar(Nothing, "INSERT INTO SISTEMAS(CODSISTEMAS, NUMSISTEMAS, DESSISTEMAS, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                 "SELECT ISNULL(MAX(CODSISTEMAS), 0) + 1, @NUMERO, @SISTEMA, @USUARIO, @EMPRESA, GETDATE() FROM SISTEMAS", _
                 "@NUMERO", numero, "@SISTEMA", sistema, "@USUARIO", usuCodigo, "@EMPRESA", empCodigo)
    End Sub

    Public Function ModulosExiste(ByVal cod As String, ByVal modulo As String, ByVal usuario As String) As Boolean
        Return Numero(Leer("SELECT COUNT(*) FROM MODULOS WHERE DESMODULO = @MODULO", 0, "@MODULO", modulo)) > 0
    End Function

    ' Looks up the number typed in txt: a known one leaves its code in txt.Tag, its description in
    ' lbl and boton enabled; an unknown one clears them, disables boton and returns the message.
    Public Function validacion_codigo_tabla_dependiente(ByVal boton As Button, ByVal txt As TextBox, ByVal lbl As Label, ByVal campoCodigo As String, ByVal tabla As String, ByVal campoDescripcion As String, ByVal campoNumero As String, ByVal codEmpresa As Object) As String
        If txt.Text.Trim = "" Then Return ""
        Dim ds As DataSet = Consultar("SELECT " & campoCodigo & " AS CODIGO, " & campoDescripcion & " AS DESCRIPCION FROM " & tabla & " WHERE " & campoNumero & " = @NUMERO AND CODEMPRESA = @EMPRESA", _
                                  "@NUMERO", txt.Text.Trim, "@EMPRESA", codEmpresa)
        If ds.Tables(0).Rows.Count = 0 Then
            txt.Tag = ""
            lbl.Text = ""
            boton.Enabled = False
            Return "El código no existe"
        End If
        txt.Tag = ds.Tables(0).Rows(0)("CODIGO")
        lbl.Text = ds.Tables(0).Rows(0)("DESCRIPCION").ToString.Trim
        boton.Enabled = True
        Return ""
    End Function

    Public Function textomes(ByVal mes As Decimal) As String
        Return Globalization.CultureInfo.GetCultureInfo("es-ES").DateTimeFormat.GetMonthName(CInt(mes)).ToUpper
    End Function

End Class

Public Class Cadenas
    Public Shared Function Reemplazar(ByVal texto As Object, ByVal buscar As String, ByVal reemplazo As String) As String
        If texto Is Nothing OrElse IsDBNull(texto) Then Return Nothing
        Return texto.ToString.Replace(buscar, reemplazo)
    End Function
End Class

Public Class Sistema
End Class
