Imports System.Data.SqlClient

''' <summary>
''' Data access for DIASHABILESPORMES, the working days (CODDIAS) of each year and month of a
''' company; year, month and company identify a row.
''' One connection and command are shared by every method, so calls on the same instance must not
''' overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class DiasHabiliesMes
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

    Public Function Insertar(ByVal anual As Integer, ByVal mes As Integer, ByVal dias As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        sql = "INSERT INTO DIASHABILESPORMES(ANUAL, MES, CODDIAS, CODUSUARIO, CODEMPRESA, FECGRA) " & _
              "VALUES(@ANUAL, @MES, @CODDIAS, @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ANUAL", anual)
        cmd.Parameters.AddWithValue("@MES", mes)
        cmd.Parameters.AddWithValue("@CODDIAS", dias)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("InsertarDiasHabiles")
    End Function

    Public Function Modificar(ByVal anual As Integer, ByVal mes As Integer, ByVal dias As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        sql = "UPDATE DIASHABILESPORMES SET CODDIAS = @CODDIAS, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
              "WHERE ANUAL = @ANUAL AND MES = @MES AND CODEMPRESA = @CODEMPRESA"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODDIAS", dias)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@ANUAL", anual)
        cmd.Parameters.AddWithValue("@MES", mes)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("ModificarDiasHabiles")
    End Function

    Public Function Eliminar(ByVal anual As Integer, ByVal mes As Integer, ByVal codEmpresa As Long) As Boolean
        sql = "DELETE FROM DIASHABILESPORMES WHERE ANUAL = @ANUAL AND MES = @MES AND CODEMPRESA = @CODEMPRESA"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ANUAL", anual)
        cmd.Parameters.AddWithValue("@MES", mes)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("EliminarDiasHabiles")
    End Function

    ' The company's years and months, in order.
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        sql = "SELECT ANUAL, MES FROM DIASHABILESPORMES WHERE CODEMPRESA = @CODEMPRESA ORDER BY ANUAL, MES"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Llenar("CODIGO")
    End Function

    Public Function DsRecorrerDescripcion(ByVal anual As Integer, ByVal mes As Integer, ByVal codEmpresa As Long) As DataTable
        sql = "SELECT CODDIAS FROM DIASHABILESPORMES WHERE ANUAL = @ANUAL AND MES = @MES AND CODEMPRESA = @CODEMPRESA"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ANUAL", anual)
        cmd.Parameters.AddWithValue("@MES", mes)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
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
