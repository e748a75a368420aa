' Inserts, updates and deletes rows of the TECNICOS table and reads key lists and descriptions
' back from it. Each write method opens the shared connection, starts a named transaction, runs
' its statement and then an audit call through the same command, and commits only if both succeed;
' otherwise it rolls back and returns False. The connection, command, transaction and result
' tables are instance fields reused by every method, so one instance should not serve overlapping
' calls. Every method closes the connection in its Finally block.
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports SentAuditoria

Public Class sentTecnicos
    Private objFuncion As New Funcion.Funcion
    Private objAuditoria As New SentAuditoria.Auditoria

    Private ser As New BD.ABD

    Private sqlc As New SqlClient.SqlConnection
    Private cmd As New SqlClient.SqlCommand
    Private myTrans As SqlClient.SqlTransaction
    Private sql As String

    ''' <summary>
    ''' Each read method returns this same DataTable object, so a table returned earlier is cleared
    ''' and refilled by the next call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter

    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal producto1 As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' The transaction name is passed again to Rollback, which targets this transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarTecnico")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The new key is computed inside the same batch as MAX plus one: with a highest
            ' CODTECNICO of 41 the row gets 42, and on an empty table ISNULL yields 0 so the first
            ' row gets 1. A null code or description is stored as an empty string.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODTECNICO), 0) + 1 FROM TECNICOS) INSERT INTO TECNICOS(CODTECNICO, NUMTECNICO, DESTECNICO, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMTECNICO, @DESTECNICO, " & codUsuario & ", " & codEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMTECNICO", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESTECNICO", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            ' The audit call receives this command, still bound to the open transaction, so an
            ' audit failure also rolls back the insert; clearing first keeps these parameters out
            ' of it.
            cmd.Parameters.Clear()
            ' The three flag arguments are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            objAuditoria.InsertarTabla("" & producto1 & "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Insertar = True
        Catch err As Exception
            Try
                ' Whether or not the rollback itself throws, the method returns False, and Finally
                ' still closes the connection.
                myTrans.Rollback("InsertarTecnico")
            Catch ex As Exception
                If myTrans.Connection IsNot Nothing Then
                    Insertar = False
                    Exit Function
                End If
            End Try
            Insertar = False
            Exit Function
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto1 As String, _
                              ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarTecnicos")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only the description, user and timestamp change; NUMTECNICO stays as it was, and
            ' numcodigo is used only for the audit record.
            sql = "UPDATE TECNICOS SET DESTECNICO = @DESTECNICO, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODTECNICO = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESTECNICO", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            objAuditoria.InsertarTabla("" & producto1 & "", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Modificar = True
        Catch err As Exception
            Try
                myTrans.Rollback("ModificarTecnicos")
            Catch ex As Exception
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            ' Unlike the other write methods, this one shows the exception text before returning
            ' False.
            MsgBox(err.ToString)
            Modificar = False
            Exit Function
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto1 As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarTecnicos")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The row is deleted by its key alone, with no company filter.
            sql = "DELETE FROM  TECNICOS WHERE CODTECNICO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' The audited code and description are the caller's values, not values read from the
            ' deleted row.
            objAuditoria.InsertarTabla("" & producto1 & "", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Eliminar = True
        Catch err As Exception
            Try
                myTrans.Rollback("EliminarTecnicos")
            Catch ex As Exception
                If myTrans.Connection IsNot Nothing Then
                    Eliminar = False
                    Exit Function
                End If
            End Try
            Eliminar = False
            Exit Function
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Despite the parameter name, the filter is on CODEMPRESA, so this returns every technician
    ''' key of one company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODTECNICO FROM TECNICOS WHERE CODEMPRESA = " & codigo & ""
        ' A failed query shows the error and returns the table empty or partly filled instead of
        ' throwing.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch err As Exception
            MsgBox(err.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM strips trailing padding from both columns; a key with no matching row yields an
        ' empty table.
        sql = "SELECT RTRIM(NUMTECNICO) AS NUMTECNICO, RTRIM(DESTECNICO) AS DESTECNICO FROM  TECNICOS WHERE CODTECNICO = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch err As Exception
            ' Errors are handled as in DsRecorrerCodigo: shown, not thrown.
            MsgBox(err.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

End Class
