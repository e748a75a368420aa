' Manages city rows in the CIUDAD table for a company: it inserts, updates and deletes them, and
' reads lists for lookups and combo boxes. Each write opens the connection through ser, runs
' inside its own named transaction, then logs to auditoria through the same command before
' committing, and Finally closes the connection. Each read clears a DataTable field, fills it and
' returns that same instance, so a later call empties rows a caller may still hold. All methods
' share one command, connection and sql field, so calls on one instance must not overlap.
Imports System.Data.SqlClient


Public Class Ciudad
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' These tables live as long as the instance and are handed back to callers, not copied.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    ''' <summary>
    ''' CargarCombo and CargarZona both fill this table, so whichever runs last replaces the other's
    ''' rows.
    ''' </summary>
    Dim dtDepartamento As New DataTable("DEPARTAMENTO")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    ''' <summary>
    ''' Returns True only after Commit; every failure path ends with False.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codDepartamento As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Dim resultado As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCiudad")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""

            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODCIUDAD), 0) + 1 FROM CIUDAD WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO CIUDAD(CODCIUDAD, NUMCIUDAD, DESCIUDAD, CODDEPARTAMENTO, CODZONA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                  "VALUES(@CODIGO, @NUMCIUDAD, @DESCIUDAD, " & codDepartamento & ", NULL, " & codUsuario & ", " & codEmpresa & ", GETDATE() )"

            cmd.CommandText = sql
            ' The command is shared, so parameters left by an earlier call must go before new ones
            ' are added.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMCIUDAD", If(codigo, String.Empty))
            cmd.Parameters.AddWithValue("@DESCIUDAD", If(descripcion, String.Empty))
            cmd.ExecuteNonQuery()
            ' Clears the parameters so the command reaches auditoria without the city values.
            cmd.Parameters.Clear()

            ' The command still carries myTrans, so the audit row commits or rolls back together
            ' with the insert. The three numeric flags are 1,0,0 here, 0,1,0 in Modificar and
            ' 0,0,1 in Eliminar.
            auditoria.InsertarTabla("Ciudad", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            '' ejecutar todas las instrucciones de la transacción    
            '' y hacer permanente los cambios en la base de datos   
            myTrans.Commit()
            resultado = (True)
        Catch ex As Exception
            MsgBox(ex.ToString)
            '' deshacer la transacción
            Try
                ' Rolls back to the name given to BeginTransaction above.
                myTrans.Rollback("InsertarCiudad")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    ' Nothing converted to Boolean is False, so this path still reports failure.
                    Return Nothing
                End If
            End Try
            Return (False)
        Finally
            ' Also runs after the Return statements inside Catch, so the connection is closed on
            ' every path.
            ser.Cerrar(sqlc)
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' codigo selects the row by CODCIUDAD; numcodigo is only passed to the audit and never changes
    ''' NUMCIUDAD. CODEMPRESA is left unchanged.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codDepartamento As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Dim resultado As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCiudad")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""

            sql = "UPDATE CIUDAD " & _
                  "SET DESCIUDAD = @DESCIUDAD, CODDEPARTAMENTO = " & codDepartamento & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() " & _
                  "WHERE CODCIUDAD = " & codigo & ""

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESCIUDAD", If(descripcion, String.Empty))
            ' If no row has that CODCIUDAD, zero rows change and no error is raised, so the audit
            ' entry is still written and the method returns True.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Ciudad", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)

            '' ejecutar todas las instrucciones de la transacción    
            '' y hacer permanente los cambios en la base de datos   
            myTrans.Commit()
            resultado = (True)
        Catch ex As Exception
            '' deshacer la transacción
            Try
                myTrans.Rollback("ModificarCiudad")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return Nothing
                End If
            End Try
            ' Unlike Insertar, the message appears only after the rollback attempt.
            MsgBox(ex.ToString)
            Return (False)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' On failure it rolls back and returns False but shows no message.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Dim resultado As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCiudad")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM CIUDAD WHERE CODCIUDAD = " & codigo & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Ciudad", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            '' ejecutar todas las instrucciones de la transacción    
            '' y hacer permanente los cambios en la base de datos   
            myTrans.Commit()
            resultado = (True)
        Catch ex As Exception
            '' deshacer la transacción
            Try
                myTrans.Rollback("EliminarCiudad")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return Nothing
                End If
            End Try
            Return (False)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return resultado
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Fill appends rows, so old rows are removed first to keep repeated calls from piling up.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' The argument is matched against CODEMPRESA, so the result holds the CODCIUDAD of each
        ' city of that company.
        sql = "SELECT CODCIUDAD FROM CIUDAD WHERE CODEMPRESA = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            ' A failed query shows its error in a message box and returns the empty table.
            da.Fill(dtCodigo)
        Catch ex As Exception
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
        ' RTRIM removes trailing padding from the stored text. The department code comes back
        ' under the column name DEPARTAMENTO.
        sql = "SELECT C.CODDEPARTAMENTO AS DEPARTAMENTO, RTRIM(C.NUMCIUDAD) AS NUMCIUDAD, RTRIM(C.DESCIUDAD) AS DESCIUDAD " & _
              "FROM CIUDAD C " & _
              "WHERE C.CODCIUDAD = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion
    End Function

    Public Function CargarCombo(ByVal codempresa As Long) As DataTable
        dtDepartamento.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' The aliases CODIGO and DESCRIPCION match the ones CargarZona uses, so both results have
        ' the same columns.
        sql = "SELECT CODDEPARTAMENTO AS CODIGO, RTRIM(DESDEPARTAMENTO) AS DESCRIPCION " & _
              "FROM DEPARTAMENTO " & _
              "WHERE CODEMPRESA = " & codempresa & " " & _
              "ORDER BY DESCRIPCION"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDepartamento)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDepartamento
    End Function

    Public Function CargarZona(ByVal codempresa As Long) As DataTable
        dtDepartamento.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Zones go into the department table on purpose, giving one shape for either combo;
        ' calling this replaces a department list returned earlier.
        sql = "SELECT CODZONA AS CODIGO, RTRIM(DESZONA) AS DESCRIPCION " & _
              "FROM ZONA " & _
              "WHERE CODEMPRESA = " & codempresa & " " & _
              "ORDER BY DESCRIPCION"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = (sql)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDepartamento)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDepartamento
    End Function

End Class
