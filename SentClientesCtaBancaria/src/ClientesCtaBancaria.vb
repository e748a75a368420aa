' Adds, updates and deletes rows of CLIENTESCTABANCARIA, which links a client to a bank account,
' and reads client and account lists for one company. Every write opens the shared connection
' through ser, starts a named ReadCommitted transaction, runs its statement and then an audit call
' on the same command, and commits only if both succeed. Every method closes the connection in its
' Finally block, so calls must not overlap on one instance. The two read methods refill and return
' the same two DataTable fields on each call.
Imports SentAuditoria
Imports System.Data.SqlClient
Imports BD.ABD

Public Class ClientesCtaBancaria
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' One connection and one command are created in the constructor and reused by every method, so
    ''' each method sets Connection, Transaction, CommandText and Parameters again before running.
    ''' </summary>
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' The same DataTable instances are returned on every call, so a caller still holding one sees
    ''' its rows replaced by the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim auxdecimal As Integer

    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    Public Function Insertar(ByVal codcliente As Long, ByVal cliente As String, ByVal codbanco As Long, ByVal banco As String, ByVal numcuenta As String, ByVal titular As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' The transaction name is passed again to Rollback in the Catch block, so the two strings
        ' must stay equal.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarClientesCtaBancaria")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Numeric codes are written into the SQL text, for example codcliente 12 and codbanco
            ' 3 give VALUES(12, 3, @NUMCUENTA, ...), while the two texts go in as parameters.
            sql = "INSERT INTO CLIENTESCTABANCARIA(CODCLIENTE, CODBANCO, NUMCUENTA, TITULAR, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(" & codcliente & ", " & codbanco & ", @NUMCUENTA, @TITULAR, " & codUsuario & ", " & codEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If(x, "") stores an empty string instead of DBNull when Nothing is passed.
            cmd.Parameters.AddWithValue("@NUMCUENTA", If(numcuenta, ""))
            cmd.Parameters.AddWithValue("@TITULAR", If(titular, ""))
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before the command is handed to the audit call, so it
            ' receives a command with no leftover parameters.
            cmd.Parameters.Clear()

            ' The audit text joins the inputs, for example client "A", bank "B1" and account "123"
            ' give "A Banco = B1 - Nro. Cuenta = 123". The flags 1,0,0 here differ from 0,1,0 in
            ' Modificar and 0,0,1 in Eliminar.
            auditoria.InsertarTabla("Clientes Cta. Bancaria", codcliente, cliente & " Banco = " & banco & " - Nro. Cuenta = " & numcuenta, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' Any failure in the insert or the audit call undoes both, so no row exists
                ' without its audit entry.
                myTrans.Rollback("InsertarClientesCtaBancaria")
            Catch ex2 As Exception
                ' Both branches end with False, whether or not the rollback itself failed.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codcliente As Long, ByVal cliente As String, ByVal codbanco As Long, ByVal banco As String, ByVal numcuenta As String, ByVal titular As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificaClienteCtaBancaria")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Only TITULAR, CODUSUARIO and FECGRA change. The row is found by client, bank,
            ' account number and company, so a changed account number cannot be saved this way.
            sql = "UPDATE CLIENTESCTABANCARIA " & _
                  " SET TITULAR = @TITULAR, " & _
                  " CODUSUARIO = " & codUsuario & ", " & _
                  " FECGRA = GETDATE() " & _
                  " WHERE CODCLIENTE = " & codcliente & " " & _
                  " AND CODBANCO = " & codbanco & _
                  " AND NUMCUENTA = @NUMCUENTA" & _
                  " AND CODEMPRESA = " & codEmpresa & " "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@TITULAR", If(titular, ""))
            cmd.Parameters.AddWithValue("@NUMCUENTA", If(numcuenta, ""))
            ' The affected row count is not checked, so when no row matches, the audit entry is
            ' still written and True is returned.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Clientes Cta. Bancaria", codcliente, cliente & " Banco = " & banco & " - Nro. Cuenta = " & numcuenta, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificaClienteCtaBancaria")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codcliente As Long, ByVal cliente As String, ByVal opcion As Integer, ByVal codbanco As String, ByVal banco As String, ByVal numcuenta As String, ByVal codUsuario As Long, ByVal codempresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarClientesCtaBancaria")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            cmd.Parameters.Clear()
            ' opcion 1 deletes every account of the client in the company, and any other value
            ' deletes only the row matching codbanco and numcuenta.
            If opcion = 1 Then
                sql = "DELETE FROM CLIENTESCTABANCARIA WHERE CODCLIENTE = " & codcliente & "  AND CODEMPRESA = " & codempresa & " "
            Else
                sql = "DELETE FROM CLIENTESCTABANCARIA WHERE CODCLIENTE = " & codcliente & "  AND CODBANCO =   @CODBANCO  AND NUMCUENTA =  @NUMCUENTA AND CODEMPRESA = " & codempresa & " "
                cmd.Parameters.AddWithValue("@CODBANCO", If(codbanco, ""))
                cmd.Parameters.AddWithValue("@NUMCUENTA", If(numcuenta, ""))
            End If

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' The audit key differs by branch: the client text for a full delete, the bank code
            ' for a single account.
            If opcion = 1 Then
                auditoria.InsertarTabla("Clientes Cta. Bancaria", cliente & " - Todas los Datos de Cta Bancaria", "", 0, 0, 1, codUsuario, codempresa, cmd)
            Else
                auditoria.InsertarTabla("Clientes Cta. Bancaria", codbanco, banco & " Nro. Cuenta = " & numcuenta, 0, 0, 1, codUsuario, codempresa, cmd)
            End If
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' This method shows no message box on failure and returns only False.
            Try
                myTrans.Rollback("EliminarClientesCtaBancaria")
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
        ' Clearing rows keeps the columns from the first Fill, so later fills reuse that schema.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The codigo argument filters by CODEMPRESA, so this returns all clients of one company,
        ' with surname and name joined by a space.
        sql = "SELECT CODCLIENTE, RTRIM(NUMCLIENTE) AS NUMCLIENTE, RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE) AS DESCRIPCION " & _
                " FROM CLIENTES" & _
                " WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are swallowed, so a failed query returns an empty or partly filled table
            ' instead of throwing.
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codempresa As Long, ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The inner joins drop accounts whose client or bank row is missing. DESCRIPCION is always
        ' an empty string, and ISNULL turns missing account, bank and holder values into '' or 0.
        sql = " SELECT CC.CODCLIENTE, RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " & _
              " ISNULL(CC.NUMCUENTA,'') AS NUMCUENTA, " & _
              " '' AS DESCRIPCION, " & _
              " ISNULL(CC.CODBANCO,0) AS CODBANCO, " & _
              " ISNULL(RTRIM(B.NUMBANCO),'') AS NUMBANCO," & _
              " ISNULL(RTRIM(B.DESBANCO),'') AS DESBANCO," & _
              " ISNULL(RTRIM(CC.TITULAR),'') AS TITULAR " & _
              " FROM CLIENTESCTABANCARIA CC " & _
              " INNER JOIN CLIENTES CL ON CC.CODCLIENTE = CL.CODCLIENTE " & _
              " INNER JOIN BANCO B ON CC.CODBANCO = B.CODBANCO " & _
              " WHERE CC.CODEMPRESA = " & codempresa & " AND CC.CODCLIENTE = " & codigo & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' As in DsRecorrerCodigo, a query error leaves the table empty and is not reported.
            da.Fill(dtDescripcion)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function


End Class
