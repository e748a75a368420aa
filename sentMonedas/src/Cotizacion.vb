Imports System.Data.SqlClient

''' <summary>
''' The exchange rates of a currency (COTIZACION): one row per currency and date, with the buying
''' (FACTORCOBRO) and selling (FACTORVENTA) factor that Funcion.Moneda_Cotizacion reads. One
''' connection and command are shared by every method, so calls on the same instance must not overlap.
''' </summary>
Public Class Cotizacion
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

    ' Saves the rates of the day: the day's earlier row, if any, is replaced.
    Public Function Grabar(ByVal codMoneda As Long, ByVal fecha As Date, ByVal factorCobro As Decimal, ByVal factorVenta As Decimal) As Boolean
        sql = "DELETE FROM COTIZACION WHERE CODMONEDA = @CODMONEDA AND FECHAMOVIMIENTO = @FECHA " & _
              "INSERT INTO COTIZACION(CODMONEDA, FACTORCOBRO, FACTORVENTA, FECHAMOVIMIENTO) VALUES(@CODMONEDA, @FACTORCOBRO, @FACTORVENTA, @FECHA)"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODMONEDA", codMoneda)
        cmd.Parameters.AddWithValue("@FECHA", fecha.Date)
        cmd.Parameters.AddWithValue("@FACTORCOBRO", factorCobro)
        cmd.Parameters.AddWithValue("@FACTORVENTA", factorVenta)
        Return Ejecutar("GrabarCotizacion")
    End Function

    ' The currency's rates, newest first; FECHA as dd/mm/yyyy text.
    Public Function DsRecorrerCotizacion(ByVal codMoneda As Long) As DataTable
        sql = "SELECT CONVERT(VARCHAR(10), FECHAMOVIMIENTO, 103) AS FECHA, FACTORCOBRO, FACTORVENTA " & _
              "FROM COTIZACION WHERE CODMONEDA = @CODMONEDA ORDER BY FECHAMOVIMIENTO DESC"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODMONEDA", codMoneda)
        Return Llenar("COTIZACION")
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
