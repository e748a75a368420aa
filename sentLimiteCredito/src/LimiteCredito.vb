Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports BD.ABD
Imports System.Data.SqlClient
Imports System.Exception

''' <summary>
''' Both methods share one connection, command and result table, so Cargar_Grilla returns the same
''' DataTable instance on every call, cleared and refilled each time.
''' </summary>
Public Class LimiteCredito
    Private funcion As New Funcion.Funcion
    Private Auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As New System.Data.SqlClient.SqlConnection
    Dim cmd As New SqlClient.SqlCommand
    Dim myTrans As SqlClient.SqlTransaction
    Dim sql As String
    Dim dtDetalle As New DataTable("VerDetalle")
    Dim da As SqlClient.SqlDataAdapter


    'Aumenta el Limite de Credito
    Public Function Actualizar(ByVal observacion As String, ByVal actualizacion As String, ByVal modo As String, ByVal condiciones As String, ByVal USUCODIGO As Long, ByVal EMPCODIGO As Long) As Boolean
        ser.Abrir(sqlc)
        ' The update and the audit insert both run through cmd on this named transaction, so they
        ' are committed or rolled back together.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizarLimiteCredito")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            ' Modo 0 sets the limit to the given amount. Modo 1 raises it by a percentage: a limit
            ' of 1000 with actualizacion "15" becomes 1000 + 1000*15/100 = 1150.
            Select Case modo
                Case 0
                    sql = ""
                    sql = " UPDATE CLIENTES SET  LIMCREDITO = @actualizacion  WHERE CODEMPRESA = " & EMPCODIGO & " "
                Case 1
                    sql = ""
                    sql = " UPDATE CLIENTES SET  LIMCREDITO = LIMCREDITO + ((LIMCREDITO * CAST(@actualizacion AS DECIMAL(38, 10))) / 100)  WHERE CODEMPRESA = " & EMPCODIGO & " "
            End Select
            ' condiciones is appended right after the company filter, so it has to continue the
            ' WHERE clause, for example starting with AND. An empty value affects every client of
            ' the company.
            If condiciones <> "" Then
                sql = sql & condiciones
            End If
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@actualizacion", actualizacion)
            cmd.ExecuteNonQuery()
            ' Clears the parameters so the audit insert, which reuses cmd, starts with an empty
            ' parameter list.
            cmd.Parameters.Clear()

            If observacion.Length > 400 Then
                observacion = observacion.Substring(0, 399)
            End If

            Select Case modo
                Case 0
                    ' The audit row stores the value as "Importe" or "Porcentaje" depending on
                    ' modo, inside the same transaction.
                    Auditoria.InsertarTabla("Limite de Crédito - Clientes", "Importe = " & actualizacion, observacion, 1, 0, 0, USUCODIGO, EMPCODIGO, cmd)
                Case 1
                    Auditoria.InsertarTabla("Limite de Crédito - Clientes", "Porcentaje = " & actualizacion, observacion, 1, 0, 0, USUCODIGO, EMPCODIGO, cmd)
            End Select

            myTrans.Commit()
            Return True
        Catch ex As Exception

            ' If the rollback itself fails while the transaction still has a connection, False is
            ' returned without showing the original error.
            Try
                myTrans.Rollback("ActualizarLimiteCredito")
            Catch e2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString())
            Return False
        Finally
            ' Runs on every exit path, including after Return, so the connection is always closed.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function

    Public Function Cargar_Grilla(ByVal condiciones As String, ByVal empcodigo As Long, ByVal canDecimales As Integer)
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' STR with width 18 and canDecimales decimals returns the limit as text; for example, 1150
        ' with 2 decimals gives "1150.00". The inner joins keep only clients whose type and seller
        ' rows exist.
        sql = " SELECT RTRIM(C.NUMCLIENTE)AS NUMCLIENTE, RTRIM(RTRIM(C.APELLIDO)+ ' '+RTRIM(C.NOMBRE)) AS DESCLIENTE,  LTRIM(STR(C.LIMCREDITO, 18, " & canDecimales & ")) AS LIMCREDITO" &
          " FROM CLIENTES C " &
          " INNER JOIN TIPOCLIENTE TC ON C.CODTIPOCLIENTE = TC.CODTIPOCLIENTE " &
          " INNER JOIN VENDEDOR V ON C.CODVENDEDOR = V.CODVENDEDOR " &
          " WHERE C.CODEMPRESA = " & empcodigo & " "

        If condiciones <> "" Then
            sql = sql & condiciones
        End If
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            ' On error the message is shown, and the table is still returned with whatever rows
            ' were loaded, possibly none.
            MsgBox(ex.ToString())
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function
End Class
