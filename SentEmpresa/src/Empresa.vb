Imports System.Data.SqlClient

''' <summary>
''' Data access for EMPRESA, the companies (chosen at login), each belonging to a parent company of
''' MADRE through CODMADRE. One connection and command are shared by every method, so calls on the
''' same instance must not overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class Empresa
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    ' The new CODEMPRESA is MAX + 1 over the whole table; a codMadre of 0 leaves it without one.
    Public Function Insertar(ByVal numero As String, ByVal descripcion As String, ByVal codMadre As Long, ByVal codUsuario As Long) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODEMPRESA), 0) + 1 FROM EMPRESA) " & _
              "INSERT INTO EMPRESA(CODEMPRESA, NUMEMPRESA, DESEMPRESA, CODMADRE, CODUSUARIO, FECGRA) " & _
              "VALUES(@CODIGO, @NUMEMPRESA, @DESEMPRESA, NULLIF(@CODMADRE, 0), @CODUSUARIO, GETDATE())"
        Parametros(numero, descripcion, codMadre, codUsuario)
        Return Ejecutar("InsertarEmpresa")
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal numero As String, ByVal descripcion As String, ByVal codMadre As Long, ByVal codUsuario As Long) As Boolean
        sql = "UPDATE EMPRESA SET NUMEMPRESA = @NUMEMPRESA, DESEMPRESA = @DESEMPRESA, CODMADRE = NULLIF(@CODMADRE, 0), " & _
              "CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() WHERE CODEMPRESA = @CODIGO"
        Parametros(numero, descripcion, codMadre, codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("ModificarEmpresa")
    End Function

    Public Function Eliminar(ByVal codigo As Long) As Boolean
        sql = "DELETE FROM EMPRESA WHERE CODEMPRESA = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarEmpresa")
    End Function

    ' Every company: CODEMPRESA.
    Public Function DsRecorrerCodigo() As DataTable
        sql = "SELECT CODEMPRESA FROM EMPRESA ORDER BY CODEMPRESA"
        cmd.Parameters.Clear()
        Return Llenar("CODIGO")
    End Function

    ' NUMEMPRESA, DESEMPRESA and the parent company's NUMMADRE and DESMADRE ("" without one).
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        sql = "SELECT RTRIM(E.NUMEMPRESA) AS NUMEMPRESA, RTRIM(E.DESEMPRESA) AS DESEMPRESA, " & _
              "ISNULL(RTRIM(M.NUMMADRE), '') AS NUMMADRE, ISNULL(RTRIM(M.DESMADRE), '') AS DESMADRE " & _
              "FROM EMPRESA E LEFT OUTER JOIN MADRE M ON M.CODMADRE = E.CODMADRE WHERE E.CODEMPRESA = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Llenar("DESCRIPCION")
    End Function

    Private Sub Parametros(ByVal numero As String, ByVal descripcion As String, ByVal codMadre As Long, ByVal codUsuario As Long)
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@NUMEMPRESA", If(numero, String.Empty))
        cmd.Parameters.AddWithValue("@DESEMPRESA", If(descripcion, String.Empty))
        cmd.Parameters.AddWithValue("@CODMADRE", codMadre)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
    End Sub

    ' Runs sql with the parameters on cmd in a transaction of its own; an error is shown, rolled
    ' back and reported as False.
    Private Function Ejecutar(ByVal transaccion As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, transaccion)
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback(transaccion)
            Catch ex2 As Exception
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ' The rows of sql in a new table of that name; a failed query looks like an empty result.
    Private Function Llenar(ByVal nombre As String) As DataTable
        Dim dt As New DataTable(nombre)
        ser.Abrir(sqlc)
        Try
            cmd.Connection = sqlc
            cmd.Transaction = Nothing
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Catch ex As Exception
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

End Class
