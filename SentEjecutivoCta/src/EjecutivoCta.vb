' Maintains rows of the EJECUTIVOCTA table: inserts, updates and deletes each run in their own
' transaction together with an audit record, and two lookups fill reusable DataTables. Every
' method works on the same connection, command and transaction fields, opening the connection
' through ser.Abrir and closing it in Finally through ser.Cerrar. The write methods hand the
' transaction-bound command to auditoria.InsertarTabla, so the audit row commits or rolls back
' with the data change. Calls on one instance must not overlap, since they share these fields.
Imports System.Data.SqlClient

Public Class EjecutivoCta

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD

    ''' <summary>
    ''' Shared by every method; each one rebinds the command's connection and, for writes, its
    ''' transaction before use.
    ''' </summary>
    Dim sqlc As New SqlConnection
    Dim cmd As New SqlCommand
    Dim myTrans As SqlTransaction

    Private sql As String
    ''' <summary>
    ''' Reused across calls: each lookup clears and refills the same instance instead of creating a
    ''' new table.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    ''' <summary>
    ''' Returns True only after commit; any failure rolls back and returns False. The codigo
    ''' argument is stored as NUMEJECUTIVO, while the table key is generated here.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' The name given here is the one Rollback uses below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarEjecutivo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The key is MAX+1, or 1 on an empty table (ISNULL gives 0); with a maximum of 7 the
            ' new row gets 8. UPDLOCK with HOLDLOCK keeps the read locked until commit, so a
            ' concurrent insert waits instead of computing the same key.
            sql = "DECLARE @CODIGO AS NUMERIC(18)" & _
            " SET @CODIGO = (SELECT ISNULL(MAX(CODEJECUTIVOCTA), 0) + 1" & _
            " FROM EJECUTIVOCTA WITH (UPDLOCK, HOLDLOCK))" & _
            " INSERT INTO EJECUTIVOCTA(CODEJECUTIVOCTA, NUMEJECUTIVO," & _
            " DESEJECUTIVO, CODUSUARIO, CODEMPRESA, FECGRA)" & _
            " VALUES(@CODIGO, @NUMEJECUTIVO, @DESEJECUTIVO," & _
            " " & codUsuario & ", " & codEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing argument is stored as an empty string.
            cmd.Parameters.Add("@NUMEJECUTIVO", SqlDbType.VarChar).Value = IIf(codigo Is Nothing, String.Empty, codigo)
            cmd.Parameters.Add("@DESEJECUTIVO", SqlDbType.VarChar).Value = IIf(descripcion Is Nothing, String.Empty, descripcion)
            cmd.ExecuteNonQuery()
            ' Parameters are cleared so the audit call gets the command without this statement's
            ' values.
            cmd.Parameters.Clear()

            ' Audit flags 1,0,0 are passed from Insertar; it runs on the same command and
            ' transaction, so its failure undoes the insert too.
            auditoria.InsertarTabla("Ejecutivo de Cuenta", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' False is returned whether or not the rollback itself succeeds.
            Try
                myTrans.Rollback("InsertarEjecutivo")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Changes only description, user and timestamp of the row with key codigo; numcodigo and
    ''' codEmpresa go only to the audit record. Zero matching rows still commits and returns True.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, _
     ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarEjecutivo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE EJECUTIVOCTA" & _
            " SET DESEJECUTIVO = @DESEJECUTIVO, CODUSUARIO = " & codUsuario & _
            ", FECGRA = GETDATE()" & _
            " WHERE CODEJECUTIVOCTA = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DESEJECUTIVO", SqlDbType.VarChar).Value = IIf(descripcion Is Nothing, String.Empty, descripcion)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' Audit flags 0,1,0 are passed from Modificar.
            auditoria.InsertarTabla("Ejecutivo de Cuenta", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarEjecutivo")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Unlike Insertar and Eliminar, this method shows the exception text before returning
            ' False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row with key codigo; numcodigo and descripcion serve only the audit record with
    ''' flags 0,0,1.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, _
     ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarEjecutivo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM EJECUTIVOCTA" & _
            " WHERE CODEJECUTIVOCTA = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Ejecutivo de Cuenta", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarEjecutivo")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The same DataTable instance is returned on every call, so this clears rows a caller
        ' may still hold. If the query fails, the error is shown and the table comes back empty.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Returns every key that belongs to the given company.
        sql = "SELECT CODEJECUTIVOCTA" & _
        " FROM EJECUTIVOCTA" & _
        " WHERE CODEMPRESA = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo
    End Function

    ''' <summary>
    ''' Same reuse pattern as DsRecorrerCodigo: the shared table is cleared, filled with the trimmed
    ''' number and description for key codigo, and comes back empty when nothing matches or the
    ''' query fails.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT RTRIM(NUMEJECUTIVO) AS NUMEJECUTIVO, RTRIM(DESEJECUTIVO) AS DESEJECUTIVO" & _
        " FROM EJECUTIVOCTA" & _
        " WHERE CODEJECUTIVOCTA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion
    End Function

End Class
