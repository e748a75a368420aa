' Keeps the rows of the TIPOLISTA price-list table in SQL Server and reads them back as
' DataTables. Insertar, Modificar and Eliminar each open the connection through ser and run one
' statement inside a named ReadCommitted transaction. Each then passes the same command to the
' audit writer and commits; on any error it rolls back and returns False. The connection is closed
' in Finally either way. The three readers fill DataTables that the class keeps and reuses. All
' methods share the connection, the command, the transaction and the SQL text as instance fields,
' so one instance should not run two calls at once.
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports SentAuditoria

Public Class TipoListaPrecio

#Region " Declaracion de objetos "
    Private objFuncion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' Every method opens sqlc through ser.Abrir and closes it through ser.Cerrar in a Finally
    ''' block, so the connection stays open only for the length of one call.
    ''' </summary>
    Private ser As New ABD
    Private sqlc As New SqlConnection

    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction

    Private sql As String

    ''' <summary>
    ''' Each reader returns one of these named tables. Only the rows are cleared between calls, so
    ''' the columns created by the first Fill stay in place.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtListaPrecio As New DataTable("LISTA")

    Private dr As SqlDataReader
    Private da As SqlDataAdapter
#End Region

#Region " Metodos "

    ''' <summary>
    ''' Returns True when both the insert and its audit entry commit. The codigo argument is stored
    ''' as NUMLISTA, and the database assigns CODLISTA itself.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal producto1 As String, ByVal codmoneda As Long, ByVal codlistabase As Long, ByVal redondeo As String, ByVal porcentaje As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Call ser.Abrir(sqlc)

        Dim codmone, codlistabas As String

        ' On a Long, a comparison with Nothing tests for zero. So 0 means "no currency" and is
        ' written into the SQL as the literal NULL, while 3 becomes the text "3".
        If codmoneda = Nothing Then
            codmone = codmoneda.ToString
            codmone = "NULL"
        Else
            codmone = codmoneda
        End If

        If codlistabase = Nothing Then
            codlistabas = codlistabase.ToString
            codlistabas = "NULL"
        Else
            codlistabas = codlistabase
        End If

        ' Rollback later uses this transaction name, so the two must match.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarTipoListaPrecio")
        cmd.Connection = sqlc
        ' The command is tied to the transaction so that it can be handed to
        ' auditoria.InsertarTabla, which then works on the same connection and transaction.
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The new key is computed in the same batch as the insert. An empty table gives 0+1 =
            ' 1, and a maximum of 7 gives 8.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODLISTA), 0) + 1 FROM TIPOLISTA) " & _
            "INSERT INTO TIPOLISTA(CODLISTA, NUMLISTA, DESLISTA,CODMONEDA,CODLISTABASE, PORCENTAJE,REDONDEO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
            "VALUES(@CODIGO, @NUMLISTA, @DESLISTA, " & codmone & "," & codlistabas & _
            ", @PORCENTAJE, @REDONDEO," & codUsuario & "," & codEmpresa & ", GETDATE())"

            cmd.Parameters.Clear()
            ' Null text arguments are sent as empty strings.
            cmd.Parameters.AddWithValue("@NUMLISTA", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESLISTA", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PORCENTAJE", If(porcentaje, ""))
            cmd.Parameters.AddWithValue("@REDONDEO", If(redondeo, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' The parameters are cleared so that the audit call receives the command without this
            ' statement's parameters.
            cmd.Parameters.Clear()

            ' The three flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar, which
            ' marks the operation in the audit record.
            auditoria.InsertarTabla("" & producto1 & "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The method returns False whether or not the rollback itself succeeds, and the error
            ' is not rethrown or shown.
            Try
                myTrans.Rollback("InsertarTipoListaPrecio")
            Catch ex2 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try

            Return False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' The row is chosen by codigo (CODLISTA). numcodigo is only written to the audit entry.
    ''' NUMLISTA and CODEMPRESA are left unchanged.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto1 As String, ByVal codmoneda As Long, ByVal codlistabase As Long, ByVal redondeo As String, ByVal porcentaje As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Call ser.Abrir(sqlc)

        Dim codmone, codlistabas As String

        If codmoneda = Nothing Then
            codmone = codmoneda.ToString
            codmone = "NULL"
        Else
            codmone = codmoneda
        End If

        If codlistabase = Nothing Then
            codlistabas = codlistabase.ToString
            codlistabas = "NULL"
        Else
            codlistabas = codlistabase
        End If

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarTipoListaPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE TIPOLISTA SET DESLISTA = @DESLISTA,CODMONEDA=" & (codmone) & ",CODLISTABASE=" & (codlistabas) & _
                ", REDONDEO = @REDONDEO, PORCENTAJE = @PORCENTAJE, CODUSUARIO = " & (codUsuario) & _
                ", FECGRA = GETDATE() WHERE CODLISTA = " & (codigo) & ""

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESLISTA", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@REDONDEO", If(redondeo, ""))
            cmd.Parameters.AddWithValue("@PORCENTAJE", If(porcentaje, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("" & producto1 & "", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarTipoListaPrecio")
            Catch ex2 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            ' Of the three write methods, only Modificar shows the exception text before it
            ' returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' The audit entry records the numcodigo and descripcion that the caller passes in. They are
    ''' not read from the deleted row.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto1 As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Call ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTipoListaPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM TIPOLISTA WHERE CODLISTA = " & (codigo) & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("" & producto1 & "", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarTipoListaPrecio")
            Catch ex2 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The same table instance is cleared and refilled on each call, so a table returned
        ' earlier changes too; on error the message is shown and it comes back empty.
        dtCodigo.Rows.Clear()
        Call ser.Abrir(sqlc)
        sql = ""
        ' The argument is compared against CODEMPRESA, so the result lists every CODLISTA that
        ' belongs to one company.
        sql = "SELECT CODLISTA FROM TIPOLISTA WHERE CODEMPRESA = " & (codigo) & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        Call ser.Abrir(sqlc)
        sql = ""
        ' Returns the row for one CODLISTA together with its currency and its base list. Because
        ' these are left joins, a missing currency gives CODMONEDA 0 and empty text, and a missing
        ' base list gives empty NUMLISTA1 and DESLISTA1.
        sql = "SELECT RTRIM(T.NUMLISTA) AS NUMLISTA, RTRIM(T.DESLISTA) AS DESLISTA, ISNULL(M.CODMONEDA,0)AS CODMONEDA," & _
        "ISNULL(RTRIM(M.NUMMONEDA),'') AS NUMMONEDA,  ISNULL(RTRIM(M.DESMONEDA),'') AS DESMONEDA," & _
        "T.CODLISTABASE AS CODLISTABASE,  ISNULL(RTRIM(T1.NUMLISTA),'') AS NUMLISTA1," & _
        " ISNULL(RTRIM(T1.DESLISTA),'')AS DESLISTA1,  T.REDONDEO,T.PORCENTAJE" & _
        " FROM TIPOLISTA T LEFT OUTER JOIN MONEDA M ON T.CODMONEDA=M.CODMONEDA" & _
        " LEFT OUTER JOIN TIPOLISTA T1 ON T.CODLISTABASE=T1.CODLISTA" & _
        " WHERE T.CODLISTA = " & (codigo) & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    Public Function CargarlistaPrecio(ByVal codempresa As Long) As DataTable
        dtListaPrecio.Rows.Clear()
        Call ser.Abrir(sqlc)
        sql = ""

        ' ORDER BY uses the CODIGO alias, so the rows come back sorted by CODLISTA. On error the
        ' message is shown and the table comes back empty.
        sql = "SELECT CODLISTA AS CODIGO, RTRIM(DESLISTA) AS DESCRIPCION " & _
            "FROM tipolista WHERE CODEMPRESA = " & codempresa & " ORDER BY CODIGO"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(dtListaPrecio)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtListaPrecio
    End Function
#End Region

End Class
