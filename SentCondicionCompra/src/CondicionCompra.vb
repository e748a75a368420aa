' Reads and writes rows of the CONDICIONPAGO table for a given company. Insertar, Modificar and
' Eliminar each open their own connection through ser.Abrir, start a transaction, run one SQL
' statement and then hand the same command to auditoria.InsertarTabla before committing. Any
' failure rolls back, shows the exception text in a message box and returns False, and the
' connection is closed on every path. The two lookup methods instead share the sqlc connection,
' the cmd command and two DataTables built once in the constructor.
Imports System.Data.SqlClient


Public Class CondicionCompra

   Private ser As New BD.ABD
    Private sentFuncion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private max As New Funcion.Funcion

    Private sql As String
    Private cmd As SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private dtdescripcion, dtcodigo As DataTable
    Private cnn As SqlConnection
    Private sqlc As SqlConnection
    Private mytrans As SqlTransaction
    Private strFecha As String
    Private formato As New System.Globalization.CultureInfo("es-PY", True)


    Private fecha, b As Date


    ''' <summary>
    ''' Both tables are created once here and then cleared and refilled by each lookup call.
    ''' </summary>
    Public Sub New()
        ser = New BD.ABD
        dtcodigo = New DataTable("CODIGO")
        dtdescripcion = New DataTable("DESCRIPCION")
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub


    Public Function Insertar(ByVal numcondicion As String, ByVal descripcion As String, ByVal porcentaje As String, ByVal plazo As String, ByVal codusuario As Integer, ByVal codempresa As Integer) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Try
            sql = ""
            ' The new key is computed in the same batch as the insert: if the highest CODCONDICION
            ' is 7 the row gets 8, and on an empty table ISNULL turns the missing maximum into 0,
            ' giving 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                "SET @CODIGO = (SELECT ISNULL(MAX(CODCONDICION), 0) + 1 FROM CONDICIONPAGO) " & _
                "INSERT INTO CONDICIONPAGO (CODCONDICION,NUMCONDICION,DESCONDICION, PORCENTAJE , CODUSUARIO, CODEMPRESA, FECGRA,PLAZO) " & _
                " VALUES (@CODIGO, @NUMCONDICION, @DESCONDICION, @PORCENTAJE, " & codusuario & "," & codempresa & ", GETDATE(), @PLAZO)"
            mytrans = cnn.BeginTransaction()
            cmd = New SqlCommand(sql, cnn)
            cmd.Transaction = mytrans
            ' A null argument is sent as an empty string, so the parameter always carries a value.
            cmd.Parameters.AddWithValue("@NUMCONDICION", If(numcondicion, String.Empty))
            cmd.Parameters.AddWithValue("@DESCONDICION", If(descripcion, String.Empty))
            cmd.Parameters.AddWithValue("@PORCENTAJE", If(porcentaje, String.Empty))
            cmd.Parameters.AddWithValue("@PLAZO", If(plazo, String.Empty))
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before the command is handed to the audit call, so that call
            ' receives a command with an empty parameter list but the same connection and
            ' transaction.
            cmd.Parameters.Clear()

            'INSERTAR AUDITORIA
            auditoria.InsertarTabla("Condicion Venta", "Codigo = " & numcondicion, descripcion, 1, 0, 0, codusuario, codempresa, cmd)
            ' The commit comes after the audit call, so the data change and whatever the audit
            ' call runs on this command are committed together.
            mytrans.Commit()

            Return True

        Catch ex As Exception
            ' Rollback has its own Try because it can throw when the transaction never started or
            ' is already finished; that error is dropped so the original exception is the one
            ' shown.
            Try
                mytrans.Rollback()
            Catch
            End Try
            MsgBox(ex.ToString)
            Return False

        Finally
            ' This runs after the return value is chosen, on success and on failure alike.
            cnn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Only codigo selects the row; numcodigo and descripcion are used just for the audit record.
    ''' The three integer audit flags are 1,0,0 in Insertar, 0,1,0 in Modificar and 0,0,1 here.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Try
            sql = ""

            sql = "DELETE FROM CONDICIONPAGO WHERE CODCONDICION = " & codigo & " "

            mytrans = cnn.BeginTransaction()
            cmd = New SqlCommand(sql, cnn)
            cmd.Transaction = mytrans
            cmd.ExecuteNonQuery()

            'INSERTAR AUDITORIA
            auditoria.InsertarTabla("Condicion Venta", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            mytrans.Commit()

            Return True
        Catch ex As Exception
            Try
                mytrans.Rollback()
            Catch

            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' NUMCONDICION is not changed here; numcondicion only goes into the audit text. FECGRA is
    ''' reset to the server time on each update.
    ''' </summary>
    Public Function Modificar(ByVal codcondicioncompra As Integer, ByVal numcondicion As String, ByVal descripcion As String, ByVal porcentaje As String, ByVal plazo As String, ByVal codusuario As Integer, ByVal codempresa As Integer) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Try
            sql = ""
            sql = "UPDATE CONDICIONPAGO SET  CODUSUARIO = " & codusuario & ", DESCONDICION=@DESCONDICION, CODEMPRESA=" & codempresa & ", PORCENTAJE = @PORCENTAJE," & " PLAZO = @PLAZO, FECGRA = GETDATE() " & _
                " WHERE CODCONDICION= " & codcondicioncompra & ""
            mytrans = cnn.BeginTransaction()
            cmd = New SqlCommand(sql, cnn)
            cmd.Transaction = mytrans
            cmd.Parameters.AddWithValue("@DESCONDICION", If(descripcion, String.Empty))
            cmd.Parameters.AddWithValue("@PORCENTAJE", If(porcentaje, String.Empty))
            cmd.Parameters.AddWithValue("@PLAZO", If(plazo, String.Empty))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            'INSERTAR AUDITORIA
            auditoria.InsertarTabla("Condicion Venta", "Codigo = " & numcondicion, descripcion, 0, 1, 0, codusuario, codempresa, cmd)
            mytrans.Commit()

            Return True
        Catch ex As Exception
            Try
                mytrans.Rollback()
            Catch
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cnn.Close()
        End Try

    End Function

    Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ' The same DataTable instance is returned on every call, so clearing it also changes
        ' tables handed out earlier. On error the message is shown and it comes back empty.
        dtcodigo.Rows.Clear()
        ' The shared connection is opened before the Try and closed in the Finally, so each call
        ' opens and closes it once.
        ser.Abrir(sqlc)
        sql = ""
      sql = "SELECT CODCONDICION " & _
      " FROM CONDICIONPAGO WHERE CODEMPRESA = " & codigo_empresa & ""
        Try
            ' The shared command is re-pointed on every call because the write methods may have
            ' replaced the cmd field.
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtcodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtcodigo
    End Function

    Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtdescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""


        ' RTRIM removes trailing spaces from the text columns, and ISNULL returns 0 instead of
        ' NULL for a missing percentage or term.
        sql = "SELECT RTRIM(NUMCONDICION) AS NUMCONDICION, RTRIM(DESCONDICION) AS DESCONDICION, ISNULL(PORCENTAJE,0)  AS PORCENTAJE, ISNULL(PLAZO,0) AS PLAZO FROM CONDICIONPAGO WHERE CODCONDICION = " & codigo_de_busqueda & ""



        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtdescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtdescripcion
    End Function
End Class
