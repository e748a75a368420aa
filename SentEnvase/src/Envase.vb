' Wraps inserts, updates, deletes and lookups on the ENVASE table, using one connection, command
' and transaction held in fields that every method reuses. Each write opens the connection, starts
' a named ReadCommitted transaction, runs its statement, calls the audit writer with the same
' command and commits. On any exception it rolls back and returns False, and the connection is
' closed in Finally. Because the fields are shared, calls on one instance must not overlap.
Imports System.Data.SqlClient
Imports BD
Imports SentAuditoria

Public Class Envase
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New Auditoria()
    ''' <summary>
    ''' Through ser, the connection is opened at the start of each method and closed in its Finally
    ''' block.
    ''' </summary>
    Dim ser As New ABD, sqlc As New SqlConnection
    Dim cmd As New SqlCommand
    ''' <summary>
    ''' Replaced by each write method, and only valid within that call.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader, da As SqlDataAdapter

    ''' <summary>
    ''' Controlled by the two Integer flags, which are placed into the SQL text as they are.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal peso As String, ByVal controlarPeso As Integer, ByVal controlarStock As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarEnvase")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The next key is computed inside the statement as MAX(CODENVASE)+1, with ISNULL
            ' covering an empty table. For example, a highest key of 7 gives 8, and an empty table
            ' gives 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODENVASE), 0) + 1 FROM ENVASE) INSERT INTO ENVASE(CODENVASE, NUMENVASE, DESENVASE, CODUSUARIO, CODEMPRESA, FECGRA, PESO, CONTROLARPESO, CONTROLARSTOCK) VALUES(@CODIGO, @NUMENVASE, @DESENVASE, " & codUsuario & ", " & codEmpresa & ", GETDATE(), @PESO, " & controlarPeso & ", " & controlarStock & ")"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing arguments become empty strings, so every parameter is given a value.
            cmd.Parameters.AddWithValue("@NUMENVASE", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESENVASE", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PESO", If(peso, ""))
            cmd.ExecuteNonQuery()
            ' Cleared so that the audit call does not get this statement's parameters. The audit
            ' is told the visible code, since the generated key is not read back.
            cmd.Parameters.Clear()
            ' Runs before Commit, using the command still bound to this transaction. The flags
            ' 1,0,0 mark an insert.
            auditoria.InsertarTabla("Envase", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' Uses the same name given to BeginTransaction.
                myTrans.Rollback("InsertarEnvase")
            Catch ex2 As Exception
                ' Whatever the result of this check, the method returns False. No message is shown
                ' here, unlike in Modificar.
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codigo As String, ByVal numCodigo As String, ByVal descripcion As String, ByVal peso As String, ByVal controlarPeso As Integer, ByVal controlarstock As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarEnvase")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only the row whose key equals codigo is changed. CODEMPRESA and NUMENVASE are left
            ' as they are.
            sql = "UPDATE ENVASE SET DESENVASE = @DESENVASE, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), PESO = @PESO, CONTROLARPESO = " & controlarPeso & ", CONTROLARSTOCK = " & controlarstock & " WHERE CODENVASE = @CODENVASE" & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESENVASE", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PESO", If(peso, ""))
            cmd.Parameters.AddWithValue("@CODENVASE", If(codigo, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' numCodigo goes only to the audit, and the flags 0,1,0 mark a change.
            auditoria.InsertarTabla("Envase", numCodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarEnvase")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            ' Reached after a successful rollback, or when the transaction has no connection left.
            MsgBox(ex.ToString())
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal numCodigo As String, ByVal descripcion As String, ByVal CodUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarEnvase")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' codigo is a Long here, placed into the text. numCodigo and descripcion are used only
            ' for the audit, with flags 0,0,1.
            sql = "DELETE FROM ENVASE WHERE CODENVASE = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Envase", numCodigo, descripcion, 0, 0, 1, CodUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarEnvase")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The same DataTable instance is returned on every call. Clearing it changes any table a
        ' caller already holds. On error the message is shown and it comes back empty.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Despite the parameter's name, the filter is on CODEMPRESA, so this returns every key
        ' belonging to that company.
        sql = "SELECT CODENVASE FROM ENVASE WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception
            MsgBox(ex.ToString())

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        ' Reused in the same way as dtCodigo. The columns are RTRIM-ed, and the table comes back
        ' empty when the key is not found or on error.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT RTRIM(NUMENVASE) AS NUMENVASE, RTRIM(DESENVASE) AS DESENVASE, PESO, CONTROLARPESO, CONTROLARSTOCK FROM ENVASE WHERE CODENVASE = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString())

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function


End Class
