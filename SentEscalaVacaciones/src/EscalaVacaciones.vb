Imports System.Data.SqlClient

''' <summary>
''' Data access for ESCALAVACACIONES: from DESDE to HASTA years of service, CANTIDADDIAS days of
''' vacation.
''' One connection and command are shared by every method, so calls on the same instance must not
''' overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class EscalaVacaciones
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

    Public Function Insertar(ByVal desde As Long, ByVal hasta As Long, ByVal dias As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODVACACION), 0) + 1 FROM ESCALAVACACIONES) " & _
              "INSERT INTO ESCALAVACACIONES(CODVACACION, DESDE, HASTA, CANTIDADDIAS, CODUSUARIO, CODEMPRESA, FECGRA) " & _
              "VALUES(@CODIGO, @DESDE, @HASTA, @CANTIDADDIAS, @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@DESDE", desde)
        cmd.Parameters.AddWithValue("@HASTA", hasta)
        cmd.Parameters.AddWithValue("@CANTIDADDIAS", dias)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("InsertarEscalaVacaciones")
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal desde As Long, ByVal hasta As Long, ByVal dias As Long, ByVal codUsuario As Long) As Boolean
        sql = "UPDATE ESCALAVACACIONES SET DESDE = @DESDE, HASTA = @HASTA, CANTIDADDIAS = @CANTIDADDIAS, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
              "WHERE CODVACACION = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@DESDE", desde)
        cmd.Parameters.AddWithValue("@HASTA", hasta)
        cmd.Parameters.AddWithValue("@CANTIDADDIAS", dias)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("ModificarEscalaVacaciones")
    End Function

    Public Function Eliminar(ByVal codigo As Long) As Boolean
        sql = "DELETE FROM ESCALAVACACIONES WHERE CODVACACION = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarEscalaVacaciones")
    End Function

    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        sql = "SELECT CODVACACION FROM ESCALAVACACIONES WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODVACACION"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Llenar("CODIGO")
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        sql = "SELECT DESDE, HASTA, CANTIDADDIAS FROM ESCALAVACACIONES WHERE CODVACACION = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Llenar("DESCRIPCION")
    End Function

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

    ' The rows of sql in a new table of that name. Errors are swallowed, so a failed query looks
    ' like an empty result.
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
