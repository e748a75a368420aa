Imports System.Data.SqlClient

''' <summary>
''' Data access for HORARIO, the entry and exit times of each employee, kept as times of
''' 01/01/1900.
''' One connection and command are shared by every method, so calls on the same instance must not
''' overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class Horario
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

    Public Function Insertar(ByVal codEmpleado As Long, ByVal entrada As Date, ByVal salida As Date, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODIGO), 0) + 1 FROM HORARIO) " & _
              "INSERT INTO HORARIO(CODIGO, CODEMPLEADO, ENTRADA, SALIDA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
              "VALUES(@CODIGO, @CODEMPLEADO, @ENTRADA, @SALIDA, @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        cmd.Parameters.AddWithValue("@ENTRADA", Hora(entrada))
        cmd.Parameters.AddWithValue("@SALIDA", Hora(salida))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("InsertarHorario")
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal entrada As Date, ByVal salida As Date, ByVal codUsuario As Long) As Boolean
        sql = "UPDATE HORARIO SET ENTRADA = @ENTRADA, SALIDA = @SALIDA, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() WHERE CODIGO = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ENTRADA", Hora(entrada))
        cmd.Parameters.AddWithValue("@SALIDA", Hora(salida))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("ModificarHorario")
    End Function

    ' A codigo of 0 deletes every time of the employee; any other only that one.
    Public Function Eliminar(ByVal codEmpleado As Long, ByVal codigo As Long) As Boolean
        sql = "DELETE FROM HORARIO WHERE CODEMPLEADO = @CODEMPLEADO AND (@CODIGO = 0 OR CODIGO = @CODIGO)"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarHorario")
    End Function

    ' The company's employees: CODEMPLEADO, NUMEMPLEADO and EMPLEADO (surname and name).
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        sql = "SELECT CODEMPLEADO, RTRIM(NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(APELLIDO + ' ' + NOMBRE) AS EMPLEADO " & _
              "FROM EMPLEADO WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODEMPLEADO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Llenar("CODIGO")
    End Function

    ' ENTRADA and SALIDA as dates of 01/01/1900, ENTRADAS and SALIDAS as their hh:mm:ss text.
    Public Function DsRecorrerHorario(ByVal codEmpleado As Long) As DataTable
        sql = "SELECT CODIGO, ENTRADA, SALIDA, CONVERT(VARCHAR(8), ENTRADA, 108) AS ENTRADAS, CONVERT(VARCHAR(8), SALIDA, 108) AS SALIDAS " & _
              "FROM HORARIO WHERE CODEMPLEADO = @CODEMPLEADO ORDER BY CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        Return Llenar("HORARIO")
    End Function

    ' Only the time of day is kept: the screen compares the times with those of 01/01/1900.
    Private Function Hora(ByVal valor As Date) As Date
        Return New Date(1900, 1, 1).Add(valor.TimeOfDay)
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
