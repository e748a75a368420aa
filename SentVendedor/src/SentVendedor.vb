' Adds, updates, deletes and reads salesperson rows in the VENDEDOR table on SQL Server. Each
' write also records an audit entry through the same command, inside the same transaction. Every
' method opens the connection with ser.Abrir and closes it in Finally with ser.Cerrar. The
' command, connection, transaction, SQL text and the two result tables are instance fields that
' every call reuses, so calls on one instance must not overlap. Writes return True after commit
' and False after a failure. Reads clear and refill a cached DataTable and return that same
' object.
Imports System.Data.SqlClient
Public Class SentVendedor
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' These tables live across calls. Each read clears only their rows, then Fill adds the new
    ''' result, so a caller holding an earlier result sees it replaced.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    ''' <summary>
    ''' Turns the literal text "NULL" into DBNull.Value so the column is stored as a database null.
    ''' Any other string, including an empty one, passes through unchanged.
    ''' </summary>
    Private Function ValorSql(ByVal valor As String) As Object
        If valor = "NULL" Then
            Return DBNull.Value
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Callers pass "0" for no user or no supervisor and "" for no offer percentage, and these
    ''' become NULL. The codigo argument is stored as NUMVENDEDOR, while the CODVENDEDOR key is
    ''' generated in SQL.
    ''' </summary>
    Function Insertar(ByVal codigo As String, ByVal nrocedula As String, ByVal descripcion As String, ByVal direccion As String, ByVal telefono As String, ByVal celular As String, ByVal Usuario As String, ByVal supervisor As String, ByVal porcentaje As String, ByVal realizadescuento As Integer, ByVal estado As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal porcentajeOferta As String) As Boolean
        Dim cod_supervisor As String = ""
        ser.Abrir(sqlc)
        If Usuario = "0" Then
            Usuario = "NULL"
        End If
        If supervisor = "0" Then
            cod_supervisor = "NULL"
        Else
            cod_supervisor = supervisor
        End If
        ' Only the offer percentage gets this empty-to-NULL rule. An empty porcentaje is sent as
        ' an empty string.
        If porcentajeOferta = "" Then porcentajeOferta = "NULL"
        ' The transaction is named so that the rollback below can refer to it by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarVendedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The key is computed in the same batch as the insert. With an empty table ISNULL
            ' yields 0, so the first row gets 1. With a current maximum of 41 the new row gets 42.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODVENDEDOR), 0) + 1 FROM VENDEDOR) " & _
                  "INSERT INTO VENDEDOR(CODVENDEDOR, NUMVENDEDOR, DESVENDEDOR, DIRECCION, TELEFONO, CELULAR, USUARIO , CODSUPERVISOR,CEDULA,PORCENCOMI,TIENEDESCUENTO,ESTADOVENDEDOR,CODUSUARIO, CODEMPRESA, FECGRA, PORCENCOMIOFERTA) " & _
                  "VALUES(@CODIGO, @NUMVENDEDOR, @DESVENDEDOR, @DIRECCION, @TELEFONO, " & _
                  " @CELULAR, @USUARIO, @CODSUPERVISOR, @CEDULA, @PORCENCOMI, @TIENEDESCUENTO,  @ESTADOVENDEDOR, @CODUSUARIO, @CODEMPRESA, GETDATE(), @PORCENCOMIOFERTA)"
            cmd.CommandText = sql
            ' The command is shared with every other method, so parameters left from an earlier
            ' call are removed before this statement's parameters are added.
            cmd.Parameters.Clear()
            ' If(x, String.Empty) sends an empty string when the argument is Nothing, so each text
            ' column gets a value.
            cmd.Parameters.AddWithValue("@NUMVENDEDOR", If(codigo, String.Empty))
            cmd.Parameters.AddWithValue("@DESVENDEDOR", If(descripcion, String.Empty))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, String.Empty))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, String.Empty))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, String.Empty))
            cmd.Parameters.AddWithValue("@USUARIO", ValorSql(Usuario))
            cmd.Parameters.AddWithValue("@CODSUPERVISOR", ValorSql(cod_supervisor))
            cmd.Parameters.AddWithValue("@CEDULA", If(nrocedula, String.Empty))
            cmd.Parameters.AddWithValue("@PORCENCOMI", ValorSql(porcentaje))
            cmd.Parameters.AddWithValue("@TIENEDESCUENTO", realizadescuento)
            cmd.Parameters.AddWithValue("@ESTADOVENDEDOR", estado)
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.Parameters.AddWithValue("@PORCENCOMIOFERTA", ValorSql(porcentajeOferta))
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before the audit call reuses the same command, connection and
            ' transaction. The audit row therefore commits or rolls back together with the insert.
            ' The audit receives the caller's number, not the generated key. The flags are 1,0,0
            ' here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            cmd.Parameters.Clear()
            'aqui llamo a la funcion de auditoria
            auditoria.InsertarTabla("Vendedor", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' Both branches of this inner handler end in Return False, so a rollback that
                ' itself throws does not escape the method.
                myTrans.Rollback("InsertarVendedor")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on every path, including after Return True, so the connection is always handed
            ' back to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Here codigo is the CODVENDEDOR key matched by the WHERE clause, and numcodigo goes only to
    ''' the audit entry. NUMVENDEDOR and CODEMPRESA are left unchanged. CODUSUARIO is overwritten
    ''' with the code of the user making the change.
    ''' </summary>
    Function Modificar(ByVal codigo As String, ByVal numcodigo As String, ByVal nrocedula As String, ByVal descripcion As String, ByVal direccion As String, ByVal telefono As String, ByVal celular As String, ByVal Usuario As String, ByVal supervisor As String, ByVal porcentaje As String, ByVal realizadescuento As Integer, ByVal estado As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal porcentajeOferta As String) As Boolean
        Dim cod_supervisor As String = ""
        Dim CodigoUsuario As String = ""
        ser.Abrir(sqlc)
        If Usuario = "0" Then
            CodigoUsuario = "NULL"
        Else
            CodigoUsuario = Usuario
        End If

        If supervisor = "0" Then
            cod_supervisor = "NULL"
        Else
            cod_supervisor = supervisor
        End If

        ' An empty offer percentage is stored as NULL.
        If porcentajeOferta = "" Then
            porcentajeOferta = "NULL"
        End If
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarVendedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE VENDEDOR SET DESVENDEDOR = @DESVENDEDOR, CODUSUARIO = @CODUSUARIO, DIRECCION = @DIRECCION, TELEFONO = @TELEFONO, " & _
                  "CELULAR = @CELULAR,CEDULA=@CEDULA, USUARIO = @USUARIO, CODSUPERVISOR = @CODSUPERVISOR, " & _
                  "FECGRA = GETDATE(), PORCENCOMI = @PORCENCOMI, TIENEDESCUENTO = @TIENEDESCUENTO, ESTADOVENDEDOR = @ESTADOVENDEDOR, PORCENCOMIOFERTA = @PORCENCOMIOFERTA " & _
                            "WHERE CODVENDEDOR = @CODVENDEDOR"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESVENDEDOR", If(descripcion, String.Empty))
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, String.Empty))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, String.Empty))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, String.Empty))
            cmd.Parameters.AddWithValue("@CEDULA", If(nrocedula, String.Empty))
            cmd.Parameters.AddWithValue("@USUARIO", ValorSql(CodigoUsuario))
            cmd.Parameters.AddWithValue("@CODSUPERVISOR", ValorSql(cod_supervisor))
            cmd.Parameters.AddWithValue("@PORCENCOMI", ValorSql(porcentaje))
            cmd.Parameters.AddWithValue("@TIENEDESCUENTO", realizadescuento)
            cmd.Parameters.AddWithValue("@ESTADOVENDEDOR", estado)
            cmd.Parameters.AddWithValue("@PORCENCOMIOFERTA", ValorSql(porcentajeOferta))
            ' The number of affected rows is not checked. An update that matches no row, for
            ' example when codigo is "NULL", still writes the audit entry and returns True.
            cmd.Parameters.AddWithValue("@CODVENDEDOR", ValorSql(codigo))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            'aqui llamo a la funcion de auditoria
            auditoria.InsertarTabla("Vendedor", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarVendedor")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Unlike Insertar and Eliminar, this method shows the full exception text before
            ' returning False. The message is skipped when the rollback throws while the
            ' transaction still reports a connection.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Here codigo is the numeric key. The numcodigo and descripcion arguments are used only for
    ''' the audit entry.
    ''' </summary>
    Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarVendedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The key is joined into the SQL text: 42 gives "DELETE FROM VENDEDOR WHERE
            ' CODVENDEDOR = 42 ". No parameters are added for this statement.
            sql = "DELETE FROM VENDEDOR WHERE CODVENDEDOR = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            'aqui llamo a la funcion de auditoria
            auditoria.InsertarTabla("Vendedor", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarVendedor")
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
    ''' Despite the parameter name, codigo is a company code here. The result holds the CODVENDEDOR
    ''' of every salesperson in that company. On an error the message is shown and the table is
    ''' returned as filled so far, possibly empty.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODVENDEDOR FROM VENDEDOR WHERE CODEMPRESA = " & codigo & ""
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
    ''' Here codigo is CODVENDEDOR. The left joins keep the salesperson when no user or supervisor
    ''' is linked. ISNULL then yields 0 for their codes and '' for their texts. That 0 is the value
    ''' Insertar and Modificar turn back into NULL, so a loaded record can be saved again unchanged.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM removes trailing spaces that fixed-width columns may add, so the values compare
        ' and display without padding.
        sql = " SELECT RTRIM(V.NUMVENDEDOR)AS NUMVENDEDOR, RTRIM(V.DESVENDEDOR)AS DESVENDEDOR, " & _
                        " RTRIM(V.CEDULA)AS CEDULA, " & _
                        " RTRIM(V.DIRECCION)AS DIRECCION, RTRIM(V.TELEFONO)AS TELEFONO, " & _
                        " RTRIM(V.CELULAR)AS CELULAR, " & _
                        " ISNULL(U.CODUSUARIO,0) AS USUARIO, " & _
                        " ISNULL(RTRIM(U.DESUSUARIO),'') AS DESUSUARIO, " & _
                        " ISNULL(V.CODSUPERVISOR,0) AS CODSUPERVISOR, " & _
                        " ISNULL(RTRIM(SV.NUMSUPERVISOR),'')  AS NUMSUPERVISOR, " & _
                        " ISNULL(RTRIM(SV.DESCRIPCION),'') AS DESSUPERVISOR, " & _
                        " V.ESTADOVENDEDOR,isnull(V.PORCENCOMI,0) as PORCENCOMI, " & _
                        "V.TIENEDESCUENTO, " & _
                        " ISNULL(V.PORCENCOMIOFERTA,0) as PORCENCOMIOFERTA " & _
                        " FROM VENDEDOR V " & _
                        " LEFT OUTER JOIN " & _
                        " USUARIO U ON " & _
                        " V.USUARIO = U.CODUSUARIO " & _
                        " LEFT OUTER JOIN SUPERVISORVENTA SV ON SV.CODSUPERVISOR = V.CODSUPERVISOR " & _
                        " WHERE CODVENDEDOR = " & codigo & " "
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
        ' The same DataTable object is returned on every call. It is cleared again at the start of
        ' the next call.
        Return dtDescripcion
    End Function

End Class
