' Keeps the MONEDA table of currencies: it inserts, updates and deletes rows and reads them back
' as tables for lookups and combo boxes. Every method opens the shared connection through
' ser.Abrir and closes it in a Finally block through ser.Cerrar. The connection, command,
' transaction, SQL text and adapter are class fields, so one instance must not run two calls at
' once. Each write runs inside a named transaction with a matching audit row, and an error rolls
' both back and returns False.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlConnection
Public Class Monedas
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria

    Dim ser As New BD.ABD
    ''' <summary>
    ''' Held for the whole instance and refilled by DsRecorrerCodigo, so callers always receive the
    ''' same DataTable object.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")

    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    Dim myTrans As SqlTransaction
    Dim sql As String

    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Holds the Decimales Boolean as 1 or 0 so it can be concatenated into the SQL text.
    ''' </summary>
    Dim auxdecimal As Integer

    ''' <summary>
    ''' Returns True only after the insert and the audit row are committed together. On any error it
    ''' returns False without showing a message.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal simbolo As String, ByVal prioridad As Integer, ByVal decimales As Boolean, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        ' The transaction is named so the rollback below can refer to it by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarMoneda")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
        'Tratamos De Establecer los Valores De Prioridad
        If prioridad = 1 Then
            If funcion.ExistePrioridad("MONEDA", "CODMONEDA", codEmpresa, "codempresa", "prioridad") = True Then
                funcion.EstablerPrioridad("MONEDA", codUsuario, codEmpresa, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", 0, cmd)
            End If
        End If

        If decimales = True Then
            auxdecimal = 1
        ElseIf decimales = False Then
            auxdecimal = 0
        End If

        ' INSERT
            sql = ""
            ' The new key is MAX(CODMONEDA)+1 over every company, not just codEmpresa. For
            ' example, a highest key of 7 gives 8, and an empty table gives 0+1 = 1. UPDLOCK and
            ' HOLDLOCK keep the range locked until commit, so two concurrent inserts cannot read
            ' the same maximum.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODMONEDA), 0) + 1 FROM MONEDA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO MONEDA(CODMONEDA, " & _
                  "                   NUMMONEDA, " & _
                  "                   DESMONEDA, " & _
                  "                   SIMBOLO, " & _
                  "                   PRIORIDAD, " & _
                  "                   DECIMALES, " & _
                  "                   CODUSUARIO, " & _
                  "                   CODEMPRESA, " & _
                  "                   FECGRA) " & _
                  "VALUES(@CODIGO, " & _
                  "@NUMMONEDA, " & _
                  "@DESMONEDA, " & _
                  "@SIMBOLO, " & _
                  "" & prioridad & ", " & _
                   auxdecimal & ", " & _
                   codUsuario & ", " & _
                   codEmpresa & ", " & _
                  "GETDATE())" '::INSERT:::'
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Text values go in as parameters, with Nothing turned into an empty string. The
            ' numeric values are written straight into the SQL text.
            cmd.Parameters.AddWithValue("@NUMMONEDA", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESMONEDA", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@SIMBOLO", If(simbolo, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The three flags 1,0,0 mark this audit entry as an insert. The audit row uses the
            ' same command, so it is part of the transaction.
            auditoria.InsertarTabla("Moneda", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd) 'AUDITORIA

            myTrans.Commit()
            Return (True)
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarMoneda")
            Catch exe As Exception
                ' Both branches return False, so a failed rollback still reports failure to the
                ' caller.
                If myTrans.Connection Is Nothing = False Then
                    Return (False)
                End If
            End Try
            Return (False)
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Updates by the numeric key codigo. NUMMONEDA is never changed, and numcodigo is used only in
    ''' the audit row.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal simbolo As String, ByVal prioridad As Integer, ByVal decimales As Boolean, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarMoneda")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
        'Tratamos De Establecer los Valores De Prioridad
        If prioridad = 1 Then
            If funcion.ExistePrioridad("MONEDA", "CODMONEDA", codEmpresa, "codempresa", "prioridad") = True Then
                funcion.EstablerPrioridad("MONEDA", codUsuario, codEmpresa, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", 0, cmd)
            End If
        End If

        If decimales = True Then
            auxdecimal = 1
        ElseIf decimales = False Then
            auxdecimal = 0
        End If

        'UPDATE
            sql = ""
            ' CODEMPRESA is not in the SET list or the WHERE clause, so the row keeps its company.
            sql = "UPDATE MONEDA SET " & _
                  "DESMONEDA = @DESMONEDA, " & _
                  "SIMBOLO = @SIMBOLO, " & _
                  "PRIORIDAD = " & prioridad & ", " & _
                  "DECIMALES = " & auxdecimal & ", " & _
                  "CODUSUARIO = " & codUsuario & ", " & _
                  "FECGRA = GETDATE() " & _
                  "WHERE CODMONEDA = " & codigo & "" '::UPDATE:::'
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESMONEDA", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@SIMBOLO", If(simbolo, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The flags 0,1,0 mark this audit entry as a modification.
            auditoria.InsertarTabla("Moneda", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd) 'AUDITORIA

            myTrans.Commit()
            Return (True)
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarMoneda")
            Catch exe As Exception
                If myTrans.Connection Is Nothing = False Then
                    Return (False)
                End If
            End Try
            ' Unlike Insertar and Eliminar, this method shows the exception text to the user
            ' before returning False.
            MsgBox(ex.ToString)
            Return (False)
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key, and the delete and its audit entry commit or roll back together.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarMoneda")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        ' DELETE
        Try
            sql = ""
            sql = "DELETE FROM MONEDA " & _
                  "WHERE CODMONEDA = " & codigo & " " '::DELETE:::'
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The flags 0,0,1 mark this audit entry as a deletion.
            auditoria.InsertarTabla("Moneda", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd) 'AUDITORIA

            myTrans.Commit()

            Return (True)

        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarMoneda")
            Catch exe As Exception
                If myTrans.Connection Is Nothing = False Then
                    Return (False)
                End If
            End Try
            Return (False)
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Despite its name, codigo is compared with CODEMPRESA here. The method returns every currency
    ''' key of that company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Clearing the rows first stops a second call from adding to the previous results in the
        ' shared table.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODMONEDA FROM MONEDA WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' On error the message box is shown and the cleared table is returned, so callers see
            ' zero rows rather than an exception.
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        DsRecorrerCodigo = dtCodigo
    End Function

    ''' <summary>
    ''' Reads one currency by CODMONEDA. RTRIM strips the trailing padding from the text columns.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT RTRIM(NUMMONEDA) AS NUMMONEDA, " & _
              "RTRIM(DESMONEDA) AS DESMONEDA, " & _
              "RTRIM(SIMBOLO) AS SIMBOLO, " & _
              "PRIORIDAD, " & _
              "DECIMALES " & _
              "FROM MONEDA WHERE CODMONEDA = " & codigo & ""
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
        DsRecorrerDescripcion = dtDescripcion
    End Function

    ''' <summary>
    ''' A new DataSet is built on each call, so the result does not share rows with earlier calls.
    ''' Rows are ordered by the trimmed NUMMONEDA.
    ''' </summary>
    Public Function ComBoMonedas(ByVal Codigo_De_Empresa As Integer) As DataSet
        Dim ds As New DataSet()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODMONEDA, " & _
              "CODUSUARIO, " & _
              "CODEMPRESA, " & _
              "RTRIM(NUMMONEDA) AS NUMMONEDA, " & _
              "RTRIM(DESMONEDA) AS DESMONEDA, " & _
              "FECGRA, " & _
              "PRIORIDAD, " & _
              "RTRIM(SIMBOLO) AS SIMBOLO " & _
              "FROM MONEDA WHERE CODEMPRESA = " & Codigo_De_Empresa & " " & _
              "ORDER BY NUMMONEDA "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Fill puts the rows into a new table inside the DataSet. If the query fails, an empty
            ' DataSet is returned.
            da.Fill(ds)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return (ds)
    End Function

End Class
