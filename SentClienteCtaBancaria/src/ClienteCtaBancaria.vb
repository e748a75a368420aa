' Maintains the CLIENTESCTABANCARIA rows that link a client to a bank account, scoped by company,
' through insert, update, delete and two lookup queries. Each write method opens a connection from
' BD.ABD, runs one SQL statement, and then passes the same command to the audit component so the
' change is logged on that connection. Each method closes the connection in a Finally block. Write
' methods report failure through a message box and a false or zero result. The lookup methods
' return filled DataSets and let exceptions propagate.
Imports System.Data
Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion.Funcion
Imports System.Globalization


Public Class ClienteCtaBancaria
    ''' <summary>
    ''' Source of the database connections that every method opens at its start.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim max As New Funcion.Funcion

    ''' <summary>
    ''' Working fields shared by all methods, each call overwriting them, so one instance should not
    ''' run two calls at once.
    ''' </summary>
    Dim sql As String
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    Dim cnn As SqlConnection
    Dim mytrans As SqlTransaction
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As DateTime
    Dim b As DateTime
    ' ======================================================= '
    ' Funcion utilizada para insertar un Registro             '
    ' Tabla ClientesCtaBancaria                               '
    ' ======================================================= '
    Public Function Insertar(ByVal numclientecta As String, ByVal descripcion As String, ByVal titular As String, ByVal codusuario As Integer, ByVal codempresa As Integer, ByVal codbanco As Integer, ByVal codcliente As Integer, ByVal numcuenta As String) As Integer
        cnn = New SqlConnection
        cnn = ser.Abrir()
        ' The timestamp goes into FECGRA as text: an eight-digit year-month-day, a space, then
        ' 24-hour time. Invariant culture keeps the digits independent of the machine's regional
        ' settings.
        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture)
    	Dim MaxRes As Long
    	' Asks the helper for the next CODCLIENTECTA over the table on the already open
    	' connection, and treats a result of 0 as 1.
    	MaxRes = max.MaximoMas1("CODCLIENTECTA", "CLIENTESCTABANCARIA", cnn)
    	If MaxRes = 0 Then
            MaxRes = 1
    	End If
        Try
            sql = ""
            ' Text values travel as parameters. Integer codes and the timestamp are concatenated
            ' straight into the statement.
            sql = "INSERT INTO CLIENTESCTABANCARIA(NUMCLIENTECTA, TITULAR, CODUSUARIO, CODEMPRESA, CODBANCO, CODCLIENTE," & _
	              "NUMCUENTA, FECGRA) " & _
	              " VALUES (@pNumClienteCta, @pTitular" & _
	              ", " & codusuario & "," & codempresa & "," & codbanco & "," & codcliente & _
	              ",@pNumCuenta,'" & strFecha & "')"
            cmd = New SqlCommand(sql, cnn)
            ' A Nothing argument is stored as an empty string rather than as a NULL parameter.
            cmd.Parameters.AddWithValue("@pNumClienteCta", If(numclientecta, String.Empty))
            cmd.Parameters.AddWithValue("@pTitular", If(titular, String.Empty))
            cmd.Parameters.AddWithValue("@pNumCuenta", If(numcuenta, String.Empty))
            cmd.ExecuteNonQuery()
            ' The audit flags 1,0,0 mark an insert. Modificar uses 0,1,0 and Eliminar uses 0,0,1.
            auditoria.InsertarTabla("ClientesCtaBancaria", "Codigo = " & numclientecta, descripcion, 1, 0, 0, codusuario, codempresa, cmd)
        Catch ex As Exception
            MsgBox(ex.ToString())
            ' On failure the caller gets 0. Finally still closes the connection before the
            ' function exits.
            Insertar = 0
            Exit Function
        Finally
            cnn.Close()
        End Try
        ' On success the function returns the client code it was given, not a key of the new row.
        Insertar = codcliente
    End Function

    ' ======================================================= '
    ' Funcion utilizada para eliminar un Registro             '
    ' Tabla ClientesCtaBancaria                               '
    ' ======================================================= '
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' Uses the overload that opens the connection held in the field. The matching Cerrar call
        ' in Finally releases it.
        ser.Abrir(cnn)
        Try
            sql = ""
            sql = "DELETE FROM CLIENTESCTABANCARIA WHERE CODCLIENTECTA = " & codigo & " "
            cmd = New SqlCommand(sql, cnn)
            cmd.ExecuteNonQuery()

            ' Unlike Insertar and Modificar, the audit key is passed exactly as received, without
            ' a "Codigo = " prefix.
            auditoria.InsertarTabla("ClientesCtaBancaria", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            ' Exit Function inside Try still runs the Finally block, so the connection is closed
            ' on both paths.
            Eliminar = True
            Exit Function
        Catch ex As Exception
            Try
            Catch exc As Exception
            End Try
            MsgBox(ex.ToString())
            Eliminar = False
            Exit Function
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ' ======================================================= '
    ' Funcion utilizada para modificar un Registro            '
    ' Tabla ClientesCtaBancaria                               '
    ' ======================================================= '
    Public Function Modificar(ByVal codclientecta As Integer, ByVal numclientecta As String, ByVal descripcion As String, ByVal titular As String, ByVal codusuario As Integer, ByVal codempresa As Integer, ByVal codbanco As Integer, ByVal codcliente As Integer,ByVal numcuenta As String) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir()
        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture)
        Try
            sql = ""
            ' NUMCLIENTECTA is not changed. numclientecta only labels the audit entry.
            sql = "UPDATE CLIENTESCTABANCARIA SET TITULAR=@pTitular, CODUSUARIO=" & codusuario & ", CODEMPRESA=" & codempresa & ", CODBANCO = " & codbanco & ", CODCLIENTE = " & codcliente & ", FECGRA = '" & strFecha & "',NUMCUENTA = @pNumCuenta WHERE CODCLIENTECTA=" & codclientecta & ""
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@pTitular", If(titular, String.Empty))
            cmd.Parameters.AddWithValue("@pNumCuenta", If(numcuenta, String.Empty))
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("ClientesCtaBancaria", "Codigo = " & numclientecta, descripcion, 0, 1, 0, codusuario, codempresa, cmd)
        Catch ex As Exception
            MsgBox(ex.ToString())
            Modificar = False
            Exit Function
        Finally
            cnn.Close()
        End Try
        ' This is reached only when the update and the audit both succeed, because the Catch block
        ' exits earlier with False.
        Modificar = True
        Return Modificar
    End Function

    ' ======================================================= '
    ' Funcion utilizada para recorrer un Registro             '
    ' Tabla ClientesCtaBancaria                               '
    ' ======================================================= '

    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        ' Returns only the keys for the given company, which a caller can walk one at a time.
        sql = "SELECT CODCLIENTECTA FROM CLIENTESCTABANCARIA WHERE CODEMPRESA = " & codigo_empresa & ""
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            ' There is no Catch here, so a query error reaches the caller after Finally closes the
            ' connection.
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        ' NOMBRE joins the trimmed surname and given name with a comma. For example, 'Gomez   '
        ' and 'Ana  ' give 'Gomez,Ana'.
        sql = "SELECT N.CODCLIENTECTA, RTRIM(N.NUMCLIENTECTA) as NUMCLIENTECTA," & _
	          "N.CODBANCO, rtrim(C.NUMBANCO) AS NUMBANCO, RTRIM(C.DESBANCO) AS DESBANCO," & _
	          " N.CODCLIENTE, RTRIM(CLI.NUMCLIENTE) AS NUMCLIENTE, RTRIM(RTRIM(CLI.APELLIDO)+','+RTRIM(CLI.NOMBRE)) AS NOMBRE," & _
              " N.FECGRA,RTRIM(N.TITULAR) AS TITULAR , " & _
	          " rtrim(N.NUMCUENTA) AS NUMCTA, RTRIM(CB.DESCRIPCION) AS DESCTA" & _
	          " FROM CLIENTESCTABANCARIA N , BANCO C , CLIENTES CLI , CUENTABANCARIA CB " & _
	          " WHERE N.CODEMPRESA = " & codigo_empresa & " AND" & _
           " N.CODBANCO = C.CODBANCO AND N.CODCLIENTE = CLI.CODCLIENTE AND" & _
              " N.CODCLIENTECTA = " & codigo_de_busqueda & ""
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            ' As in DsRecorrerCodigo, errors propagate and the connection is closed in every case.
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds
    End Function
End Class
