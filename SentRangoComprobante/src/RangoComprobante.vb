' Keeps the PC table's machine rows (IP, name and description per branch and company): Insertar,
' Modificar and Eliminar each write one change and an audit entry in a single transaction, and two
' queries fill reusable DataTables. Every method opens the shared connection through ser.Abrir and
' closes it through ser.Cerrar in a Finally block. The connection, command, transaction and SQL
' text are instance fields reused by every call, so an instance serves one call at a time. Write
' methods report failure by returning False; the query methods show the error and rethrow it.
Imports System.Data.SqlClient
Imports Funcion
Imports SentAuditoria
Imports BD
Public Class RangoComprobante

    Private objFuncion As New Funcion.Funcion
    Private Auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' Single connection object, opened by ser.Abrir at the start of each method and closed in that
    ''' method's Finally block.
    ''' </summary>
    Private sqlc As SqlConnection

    ''' <summary>
    ''' Shared command; write methods clear its parameters before and after the statement, so the
    ''' audit call receives it bound to the open transaction with no leftover parameters.
    ''' </summary>
    Private cmd As SqlCommand
    ''' <summary>
    ''' Replaced by each write method; its name is passed again to Rollback.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String

    ''' <summary>
    ''' These two tables are the objects the query methods return, so a table a caller got earlier
    ''' is emptied and refilled by the next call to the same method.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private ds As DataSet
    Private dt As New DataTable

    ''' <summary>
    ''' Only the command and connection objects are created here; opening the connection is left to
    ''' ser.Abrir.
    ''' </summary>
    Public Sub New()

        cmd = New SqlClient.SqlCommand
        sqlc = New SqlClient.SqlConnection

    End Sub


    Public Function Insertar(ByVal Codigo_Ip As String, _
                            ByVal Descripcion_Pc As String, _
                            ByVal Nombre_Pc As String, _
                            ByVal Codigo_De_Usuario As Long, _
                            ByVal Codigo_De_Empresa As Long, _
                            ByVal Codigo_Sucursal As Long) As Boolean

        ' The connection is opened and the transaction begun before the Try, so a failure here
        ' reaches the caller without the rollback or close below.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""

            ' The three codes are Long and are written into the SQL as digits; the text values go
            ' through parameters, and FECGRA takes the server's clock.
            sql = "INSERT INTO PC(CODUSUARIO, " & _
                  "CODEMPRESA,CODSUCURSAL, " & _
                  "IP, " & _
                  "NOMBRE, " & _
                  "DESCRIPCION, " & _
                  "FECGRA) " & _
                  "VALUES " & _
                  "(" & Codigo_De_Usuario & ", " & _
                  "" & Codigo_De_Empresa & ", " & Codigo_Sucursal & ", " & _
                  "@IP, " & _
                  "@NOMBRE, " & _
                  "@DESCRIPCION, " & _
                  "GETDATE())"

            cmd.Parameters.Clear()
            ' If(x, String.Empty) turns a Nothing argument into an empty string, so the column is
            ' stored as '' rather than the parameter being left without a value.
            cmd.Parameters.AddWithValue("@IP", If(Codigo_Ip, String.Empty))
            cmd.Parameters.AddWithValue("@NOMBRE", If(Nombre_Pc, String.Empty))
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(Descripcion_Pc, String.Empty))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            Auditoria.InsertarTabla("Habilitar Maquina", "Sucursal: " & objFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", Codigo_Sucursal, Codigo_De_Empresa), "Ip:" & Codigo_Ip & "Nombre Pc: " & Nombre_Pc & "Descripcion: " & Descripcion_Pc, 1, 0, 0, Codigo_De_Usuario, Codigo_De_Empresa, cmd)
            myTrans.Commit()

            Return True

        Catch ex As Exception

            Try

                ' Any failure in the insert, branch lookup or audit rolls back both writes;
                ' whether or not the rollback itself throws, the method returns False.
                myTrans.Rollback("InsertarPc")

            Catch ex2 As SqlException

                If myTrans.Connection IsNot Nothing Then

                    Return False

                End If

            End Try
            Return False

        Finally

            ' Runs on every path, including after Return True, so the connection is closed before
            ' the caller gets the result.
            ser.Cerrar(sqlc)

        End Try

    End Function


    ''' <summary>
    ''' Codigo_De_Pc is matched against the IP column; the name and description are used only in the
    ''' audit text.
    ''' </summary>
    Public Function Eliminar(ByVal Codigo_De_Pc As String, _
                             ByVal codSucursal As Long, _
                             ByVal Nombre_PC As String, _
                             ByVal Descripcion_PC As String, _
                             ByVal usucodigo As Long, _
                             ByVal codEmpresa As Long) As Boolean


        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try


            sql = ""

            ' With codSucursal 3 and codEmpresa 1 the filter reads "IP = @IP AND CODSUCURSAL = 3
            ' AND CODEMPRESA = 1".
            sql = "DELETE FROM PC WHERE IP = @IP AND CODSUCURSAL = " & codSucursal & " AND CODEMPRESA = " & codEmpresa & " "

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, String.Empty))
            cmd.CommandText = sql
            ' The affected row count is not checked, so a delete that matches nothing still writes
            ' the audit row and returns True.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            Auditoria.InsertarTabla("Habilitar Maquina", "Sucursal: " & objFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), "Ip:" & Codigo_De_Pc & "Nombre Pc: " & Nombre_PC & "Descripcion: " & Descripcion_PC, 0, 0, 1, usucodigo, codEmpresa, cmd)
            myTrans.Commit()
            Return True

        Catch ex As Exception

            Try

                myTrans.Rollback("EliminarPc")

            Catch ex2 As SqlException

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
    ''' The row is found by IP, branch and company, and CODSUCURSAL is set to the same value it is
    ''' filtered on, so this method cannot move a machine to another branch.
    ''' </summary>
    Public Function Modificar(ByVal Codigo_De_Pc As String, _
                                 ByVal Nombre_De_Pc As String, _
                                 ByVal Descripcion_De_Pc As String, _
                                 ByVal Codigo_De_Usuario As Long, _
                                 ByVal Codigo_De_Empresa As Long, _
                                 ByVal Codigo_Sucursal As Long) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""

            sql = "UPDATE PC SET DESCRIPCION = @DESCRIPCION, " & _
                  "NOMBRE = @NOMBRE, " & _
                  "CODUSUARIO = " & Codigo_De_Usuario & ",  " & _
                  "CODSUCURSAL = " & Codigo_Sucursal & ", " & _
                  "FECGRA = GETDATE () " & _
                  " WHERE IP = @IP and CODSUCURSAL = " & Codigo_Sucursal & " and CodEmpresa = " & Codigo_De_Empresa & " "

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(Descripcion_De_Pc, String.Empty))
            cmd.Parameters.AddWithValue("@NOMBRE", If(Nombre_De_Pc, String.Empty))
            cmd.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, String.Empty))
            cmd.CommandText = sql
            ' As in Eliminar, no matching row still counts as success.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            Auditoria.InsertarTabla("Habilitar Maquina", "Sucursal: " & objFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", Codigo_Sucursal, Codigo_De_Empresa), "Ip:" & Codigo_De_Pc & "Nombre Pc: " & Nombre_De_Pc & "Descripcion: " & Descripcion_De_Pc, 0, 1, 0, Codigo_De_Usuario, Codigo_De_Empresa, cmd)
            myTrans.Commit()
            Return True

        Catch ex As Exception

            Try

                myTrans.Rollback("ModificarPc")

            Catch ex2 As SqlException

                If myTrans.Connection IsNot Nothing Then

                    Return False

                End If

            Finally

                ' The message box is modal, so it is shown only after the rollback has run.
                MsgBox(ex.ToString)

            End Try
            Return False

        Finally

            ser.Cerrar(sqlc)

        End Try

    End Function


    ''' <summary>
    ''' Lists every machine of the company ordered by branch, then IP; RTRIM removes the trailing
    ''' padding from IP.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal Codigo_De_Empresa As Long) As DataTable

        ' Clearing rows first keeps Fill from appending to the previous call's results; the
        ' columns from the first Fill are kept.
        dtCodigo.Rows.Clear()

        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT RTRIM(IP) AS IP, CODSUCURSAL, CODEMPRESA " & _
              "FROM PC WHERE CODEMPRESA = " & Codigo_De_Empresa & " ORDER BY CODSUCURSAL, IP"

        Try

            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New System.Data.SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception

            ' Throw rethrows the same exception after the message; the Finally block still closes
            ' the connection.
            MsgBox(ex.ToString)
            Throw

        Finally

            ser.Cerrar(sqlc)

        End Try

        ' On error the exception is passed on after the message; otherwise this returns the table,
        ' and never Nothing.
        Return dtCodigo

    End Function


    Public Function DsRecorrerDescripcion(ByVal codSucursal As Long, ByVal Codigo_De_Pc As String, ByVal Codigo_De_Empresa As Long) As DataTable

        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)
        sql = ""

        ' The branch join matches on CODSUCURSAL, the branch's key, and this query filters by company.
        sql = "SELECT RTRIM(P.IP) AS IP, " & _
              "RTRIM(P.NOMBRE) AS NOMBRE, " & _
              "RTRIM(P.DESCRIPCION) AS DESCRIPCION, " & _
              "ISNULL(P.CODSUCURSAL,0) AS CODSUCURSAL, " & _
              "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL " & _
              "FROM PC P INNER JOIN SUCURSAL S ON P.CODSUCURSAL = S.CODSUCURSAL " & _
              "WHERE P.IP = @IP AND P.CODSUCURSAL = " & codSucursal & " AND P.CODEMPRESA = " & Codigo_De_Empresa & " "

        Try
            ' Clears parameters left on the shared command before adding @IP.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, String.Empty))
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New System.Data.SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception

            MsgBox(ex.ToString)
            Throw

        Finally

            ser.Cerrar(sqlc)

        End Try

        ' Returns the same table instance every call; it has no rows when nothing matches the IP,
        ' branch and company.
        Return dtDescripcion

    End Function

End Class
