Imports System.Data.SqlClient

''' <summary>
''' Logica de negocio para el mantenimiento de la tabla talle
''' </summary>
Public Class Talle

    Dim objFuncion As New Funcion.Funcion
    Dim objAuditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    Dim sqlc As SqlClient.SqlConnection
    Dim cmd As SqlClient.SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    ''' <summary>
    ''' One command, connection and transaction are shared by every method of this instance, so
    ''' calls on the same instance must not overlap.
    ''' </summary>
    Sub New()
        Me.cmd = New SqlCommand()
        Me.sqlc = New SqlConnection()
    End Sub

    ''' <summary>
    ''' Metodo para insertar talles
    ''' </summary>
    ''' <param name="codigo">Codigo de la talle</param>
    ''' <param name="descripcion">Descripcion de la talle</param>
    ''' <param name="producto5">Codigo para identificar la tabla</param>
    ''' <param name="codUsuario">Codigo del usuario</param>
    ''' <param name="codEmpresa">codigo de la empresa</param>
    ''' <returns>true si se logro insertar la talle en la base de datos, false en caso de error</returns>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal producto5 As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarTalle")
        cmd.Connection = sqlc
        ' A command on a connection with an open local transaction must be given that transaction,
        ' or SqlClient refuses to run it.
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO TALLE" & _
                   "(NUMTALLE, CODEMPRESA, DESTALLE, " & _
                   "CODUSUARIO, FECGRA) " & _
                   "VALUES(@NUMTALLE, " & _
                   "@CODEMPRESA, " & _
                   "@DESTALLE, " & _
                   "@CODUSUARIO, GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing code is sent as SQL NULL. A parameter whose value is Nothing would count
            ' as not supplied and the statement would fail.
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.Parameters.AddWithValue("@DESTALLE", If(descripcion, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.ExecuteNonQuery()
            ' Clears this statement's parameters before the command is handed to the audit call.
            cmd.Parameters.Clear()
            'INSERTAMOS LA AUDITORIA
            objAuditoria.InsertarTabla("" & producto5 & "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            ' Commits only after both the insert and the audit have succeeded.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' A failure inside the rollback is caught here, so the method still returns False
            ' instead of throwing.
            Try
                myTrans.Rollback("InsertarTalle")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on every path, including after the Return statements, so the connection is
            ' closed once per call.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Metodo para modificar la talle
    ''' </summary>
    ''' <param name="codigo">Codigo de la talle</param>
    ''' <param name="descripcion">Descripcion de la talle</param>
    ''' <param name="producto5">Codigo para identificar la tabla</param>
    ''' <param name="codUsuario">Codigo del usuario</param>
    ''' <param name="codEmpresa">codigo de la empresa</param>
    ''' <returns>true si se logro modificar la talle en la base de datos, false en caso de error</returns>
    Public Function Modificar(ByVal codigo As String, ByVal descripcion As String, ByVal producto5 As String, _
                              ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarTalle")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE TALLE SET " & _
                  "DESTALLE = @DESTALLE, " & _
                  "CODUSUARIO = @CODUSUARIO, " & _
                  "FECGRA = GETDATE() " & _
                  "WHERE NUMTALLE = @NUMTALLE AND CODEMPRESA = @CODEMPRESA "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESTALLE", If(descripcion, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            ' If no row matches the code and company, zero rows change. The audit is still written
            ' and True is returned.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            'INSERTAMOS LA AUDITORIA 
            objAuditoria.InsertarTabla("" & producto5 & "", codigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarTalle")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Metodo para eliminar un talle
    ''' </summary>
    ''' <param name="codigo">Codigo de la talle</param>
    ''' <param name="descripcion">Descripcion de la talle</param>
    ''' <param name="producto5">Codigo para identificar la tabla</param>
    ''' <param name="codUsuario">Codigo del usuario</param>
    ''' <param name="codEmpresa">codigo de la empresa</param>
    ''' <returns>true si se logro eliminar la talle de la base de datos, false en caso de error</returns>
    Public Function Eliminar(ByVal codigo As String, _
                             ByVal descripcion As String, _
                             ByVal producto5 As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTalle")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM TALLE WHERE NUMTALLE = @NUMTALLE AND CODEMPRESA = @CODEMPRESA "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            ' If no row matches the code and company, nothing is deleted. The audit is still written and True
            ' is returned.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            'INSERTAMOS LA AUDITORIA 
            objAuditoria.InsertarTabla("" & producto5 & "", codigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarTalle")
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

    ''' <summary>
    ''' Metodo para obtener los talles
    ''' </summary>
    ''' <param name="codigo_empresa">Codigo de la empresa</param>
    ''' <returns>una tabla con los codigos de las talles buscados</returns>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ' The same DataTable instance is returned on every call. Clearing it keeps rows from
        ' piling up across calls, but a table returned earlier changes along with it.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM returns codes without trailing blanks.
        sql = "SELECT RTRIM(NUMTALLE) AS NUMTALLE FROM TALLE WHERE CODEMPRESA = @CODEMPRESA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODEMPRESA", codigo_empresa)
            da = New SqlDataAdapter(cmd)
            ' Errors are swallowed, so a failed query returns an empty or partly filled table
            ' rather than an exception.
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Metodo para la obtencion de la descripcion de una talle en base a su codigo
    ''' </summary>
    ''' <param name="codigo_talle">codigo de la talle</param>
    ''' <param name="codigo_empresa">codigo de la empresa</param>
    ''' <returns>una tabla con la descripcion de la talle buscada</returns>
    Public Function DsRecorrerDescripcion(ByVal codigo_talle As String, ByVal codigo_empresa As Long) As DataTable
        ' Same reuse as the code table: the rows are cleared and the same instance is returned
        ' each time.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        'obtiene la descripcion de la talle en base a su codigo
        sql = ""
        sql = "SELECT RTRIM(DESTALLE) AS DESTALLE FROM TALLE WHERE " & _
            "NUMTALLE = @NUMTALLE AND " & _
            "CODEMPRESA = @CODEMPRESA "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo_talle, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codigo_empresa)
            da = New SqlDataAdapter(cmd)
            ' Zero rows means no size matches that code and company, or the query failed.
            da.Fill(dtDescripcion)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
End Class
