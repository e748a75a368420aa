Imports System.Data.SqlClient

''' <summary>
''' Data access for SALARIOSMINIMOS: the minimum wage (IMPORTE, in a currency) valid from
''' FECHADESDE to FECHAHASTA. Dates come and go as dd/mm/yyyy text; the amount comes as the text
''' of a number with a point for decimals.
''' One connection and command are shared by every method, so calls on the same instance must not
''' overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class SalariosMinimos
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

    Public Function Insertar(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal codMoneda As Long, ByVal importe As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODSALARIO), 0) + 1 FROM SALARIOSMINIMOS) " & _
              "INSERT INTO SALARIOSMINIMOS(CODSALARIO, FECHADESDE, FECHAHASTA, CODMONEDA, IMPORTE, CODUSUARIO, CODEMPRESA, FECGRA) " & _
              "VALUES(@CODIGO, @FECHADESDE, @FECHAHASTA, @CODMONEDA, @IMPORTE, @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@FECHADESDE", fechaDesde)
        cmd.Parameters.AddWithValue("@FECHAHASTA", fechaHasta)
        cmd.Parameters.AddWithValue("@CODMONEDA", codMoneda)
        cmd.Parameters.AddWithValue("@IMPORTE", Decimal.Parse(importe, Globalization.CultureInfo.InvariantCulture))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Ejecutar("InsertarSalariosMinimos")
    End Function

    ' FECHADESDE stays: it identifies the period.
    Public Function Modificar(ByVal codigo As Long, ByVal fechaHasta As String, ByVal codMoneda As Long, ByVal importe As String, ByVal codUsuario As Long) As Boolean
        sql = "UPDATE SALARIOSMINIMOS SET FECHAHASTA = @FECHAHASTA, CODMONEDA = @CODMONEDA, IMPORTE = @IMPORTE, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
              "WHERE CODSALARIO = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@FECHAHASTA", fechaHasta)
        cmd.Parameters.AddWithValue("@CODMONEDA", codMoneda)
        cmd.Parameters.AddWithValue("@IMPORTE", Decimal.Parse(importe, Globalization.CultureInfo.InvariantCulture))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("ModificarSalariosMinimos")
    End Function

    Public Function Eliminar(ByVal codigo As Long) As Boolean
        sql = "DELETE FROM SALARIOSMINIMOS WHERE CODSALARIO = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarSalariosMinimos")
    End Function

    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        sql = "SELECT CODSALARIO FROM SALARIOSMINIMOS WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODSALARIO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Llenar("CODIGO")
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        sql = "SELECT CONVERT(VARCHAR(10), S.FECHADESDE, 103) AS FECHADESDE, CONVERT(VARCHAR(10), S.FECHAHASTA, 103) AS FECHAHASTA, " & _
              "S.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, S.IMPORTE " & _
              "FROM SALARIOSMINIMOS S INNER JOIN MONEDA M ON M.CODMONEDA = S.CODMONEDA WHERE S.CODSALARIO = @CODIGO"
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
