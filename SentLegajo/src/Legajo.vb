Imports System.Data.SqlClient

''' <summary>
''' Data access for LEGAJO, the dated notes of each employee. One connection and command are shared
''' by every method, so calls on the same instance must not overlap. Each Ds method returns a new
''' DataTable.
''' </summary>
Public Class Legajo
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

    ' The new CODIGO is MAX + 1 over the whole table; the note is dated today.
    Public Function Insertar(ByVal codEmpleado As Long, ByVal observacion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODIGO), 0) + 1 FROM LEGAJO) " & _
              "INSERT INTO LEGAJO(CODIGO, CODEMPLEADO, OBSERVACION, FECHA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
              "VALUES(@CODIGO, @CODEMPLEADO, @OBSERVACION, GETDATE(), @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, String.Empty))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("InsertarLegajo")
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal observacion As String, ByVal codUsuario As Long) As Boolean
        sql = "UPDATE LEGAJO SET OBSERVACION = @OBSERVACION, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() WHERE CODIGO = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, String.Empty))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("ModificarLegajo")
    End Function

    ' A codigo of 0 deletes every note of the employee; any other only that note.
    Public Function Eliminar(ByVal codEmpleado As Long, ByVal codigo As Long) As Boolean
        sql = "DELETE FROM LEGAJO WHERE CODEMPLEADO = @CODEMPLEADO AND (@CODIGO = 0 OR CODIGO = @CODIGO)"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarLegajo")
    End Function

    ' The company's employees: CODEMPLEADO, NUMEMPLEADO and EMPLEADO (surname and name).
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        sql = "SELECT CODEMPLEADO, RTRIM(NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(APELLIDO + ' ' + NOMBRE) AS EMPLEADO " & _
              "FROM EMPLEADO WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODEMPLEADO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Llenar("CODIGO")
    End Function

    ' The employee's notes, oldest first; FECHA as dd/mm/yyyy text.
    Public Function DsRecorrerLegajo(ByVal codEmpleado As Long) As DataTable
        sql = "SELECT CODIGO, OBSERVACION, CONVERT(VARCHAR(10), FECHA, 103) AS FECHA " & _
              "FROM LEGAJO WHERE CODEMPLEADO = @CODEMPLEADO ORDER BY CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        Return Llenar("LEGAJO")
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
