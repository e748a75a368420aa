' Adds, updates, deletes and reads rows of the COBRADOR table through ADO.NET. Each write opens
' the connection through ser, starts a named ReadCommitted transaction, and runs its statement and
' then an audit call on the same command. It then commits, or rolls back and returns False, and
' always closes the connection in Finally. The connection, command, transaction and SQL text are
' instance fields reused by every method, so calls on one instance must not overlap. Both reads
' clear, refill and return the same cached DataTable each time.
Imports System.Data.SqlClient

Public Class SentCobrador

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' Cached result of DsRecorrerCodigo; each call clears and refills this same object, so a table
    ''' returned earlier changes too.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal usuario As String, ByVal comision As String, ByVal nrocta As String, ByVal nroplanilla As String, ByVal inactivo As Integer, ByVal zona As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' "0" marks "no user" and becomes the NULL marker, which the @USUARIO parameter later
        ' turns into DBNull.
        If usuario = "0" Then
            usuario = "NULL"
        End If
        ' An empty commission is replaced by 0, which becomes the string "0" when stored back into
        ' the String parameter.
        If comision = "" Then
            comision = 0
        End If
        ser.Abrir(sqlc)
        ' The transaction name is passed again to Rollback below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCobrador")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The internal key is MAX+1, or 1 when the table is empty through ISNULL(NULL,0)+1; if
            ' the current maximum is 7 the new row gets 8. UPDLOCK and HOLDLOCK hold the read
            ' until commit, so two concurrent inserts cannot compute the same key. The codigo
            ' argument fills NUMCOBRADOR, not CODCOBRADOR.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRADOR), 0) + 1 FROM COBRADOR WITH (UPDLOCK, HOLDLOCK)) INSERT INTO COBRADOR(CODCOBRADOR, NUMCOBRADOR, DESCOBRADOR, USUARIO,PORCENCOMI,NROPLANILLA,NROCUENTA,ESTADOCOBRADOR, CODUSUARIO, CODEMPRESA, FECGRA, ZONA) VALUES(@CODIGO, @NUMCOBRADOR, @DESCOBRADOR, @USUARIO, @PORCENCOMI, @NROPLANILLA, @NROCUENTA, " & inactivo & "," & codUsuario & ", " & codEmpresa & ", GETDATE(), " & zona & ")"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMCOBRADOR", codigo)
            cmd.Parameters.AddWithValue("@DESCOBRADOR", descripcion)
            cmd.Parameters.AddWithValue("@USUARIO", If(usuario = "NULL", CObj(DBNull.Value), usuario))
            cmd.Parameters.AddWithValue("@PORCENCOMI", comision)
            cmd.Parameters.AddWithValue("@NROPLANILLA", nroplanilla)
            cmd.Parameters.AddWithValue("@NROCUENTA", nrocta)
            cmd.ExecuteNonQuery()
            ' Parameters are emptied so the audit call starts on the shared command without the
            ' cobrador parameters.
            cmd.Parameters.Clear()
            ' The audit runs before Commit, with the command still bound to this transaction; the
            ' flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            auditoria.InsertarTabla("Cobrador", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' A failed rollback is swallowed; every path out of this Catch returns False.
            Try
                myTrans.Rollback("InsertarCobrador")
            Catch ex1 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after the return value is set, whether the call succeeded or failed.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' codigo is the internal CODCOBRADOR key used in WHERE; numcodigo is the visible number, used
    ''' only for the audit entry.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal usuario As String, ByVal comision As String, ByVal nrocta As String, ByVal nroplanilla As String, ByVal iactivo As Integer, ByVal zona As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        If usuario = "0" Then
            usuario = "NULL"
        End If
        If comision = "" Then comision = 0
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCobrador")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' NUMCOBRADOR and CODEMPRESA are left unchanged. If no row matches, nothing is
            ' updated, and the method still commits and returns True.
            sql = "UPDATE COBRADOR SET DESCOBRADOR = @DESCOBRADOR, CODUSUARIO = " & codUsuario & ", USUARIO = @USUARIO, PORCENCOMI=@PORCENCOMI, NROCUENTA = @NROCUENTA ,NROPLANILLA=@NROPLANILLA,ESTADOCOBRADOR = " & iactivo & ", ZONA = " & zona & ", FECGRA = GETDATE() WHERE CODCOBRADOR = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESCOBRADOR", descripcion)
            cmd.Parameters.AddWithValue("@USUARIO", If(usuario = "NULL", CObj(DBNull.Value), usuario))
            cmd.Parameters.AddWithValue("@PORCENCOMI", comision)
            cmd.Parameters.AddWithValue("@NROCUENTA", nrocta)
            cmd.Parameters.AddWithValue("@NROPLANILLA", nroplanilla)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Cobrador", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarCobrador")
            Catch ex1 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            ' Of the write methods, only this one shows the exception text to the user.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCobrador")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Deletes by internal key only, so the row is removed whatever company it belongs to.
            sql = "DELETE FROM COBRADOR WHERE CODCOBRADOR = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Cobrador", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarCobrador")
            Catch ex1 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' codigo is a company key here; the result lists the internal key of each cobrador in that
    ''' company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODCOBRADOR FROM COBRADOR WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            ' After an error the cached table is still returned, empty or partly filled.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The LEFT JOIN keeps cobradores with no linked user, and ISNULL turns a NULL user into
        ' USUARIO 0 and DESUSUARIO ''. That 0 is the same value Insertar and Modificar map back to
        ' NULL.
        sql = " SELECT RTRIM(C.NUMCOBRADOR)AS NUMCOBRADOR, RTRIM(C.DESCOBRADOR)AS DESCOBRADOR, C.PORCENCOMI,  C.NROCUENTA,C.NROPLANILLA, ISNULL(C.ESTADOCOBRADOR,0) AS ESTADOCOBRADOR, ISNULL(U.CODUSUARIO,0) AS USUARIO,  ISNULL((RTRIM(U.DESUSUARIO)), '') AS DESUSUARIO, ISNULL(C.ZONA,0) AS ZONA  FROM COBRADOR C  LEFT OUTER JOIN  USUARIO U ON  C.USUARIO = U.CODUSUARIO  WHERE CODCOBRADOR = " & codigo & ""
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
