' Keeps the branch rows of the SUCURSAL table. Insertar, Modificar and Eliminar each run inside a
' named ReadCommitted transaction, write an audit entry through the same command and then commit.
' Three lookup methods fill reusable DataTables. Every method opens the shared connection through
' the BD helper at its start and closes it in Finally. Because the connection, command,
' transaction and SQL text are instance fields reused by every call, calls on one instance must
' not overlap.
Imports System.Data.SqlClient 'libreria SqlClient: agregado a References
Imports System.Data 'libreria data
Imports Funcion.Funcion 'libreria Funcion que contiene al proyecto Funcion
Imports BD.ABD 'libreria BD que contiene al proyecto BD
Imports SentAuditoria.Auditoria

Public Class Sucursal

    Private objFuncion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD 'Cadena de Conexion
    ''' <summary>
    ''' This connection and command are shared by all methods, which is why each method resets
    ''' Connection and CommandText and clears Parameters before use.
    ''' </summary>
    Private sqlc As SqlClient.SqlConnection = New SqlClient.SqlConnection
    Private cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
    ''' <summary>
    ''' Each writing method replaces this transaction, and its catch block rolls back through it.
    ''' </summary>
    Private myTrans As SqlClient.SqlTransaction
    Private sql As String
    ''' <summary>
    ''' The lookup methods hand these tables out by reference and clear their rows on the next call,
    ''' so a table a caller still holds gets its contents replaced.
    ''' </summary>
    Private dtCodigo As DataTable = New DataTable("CODIGO")
    Private dtDescripcion As DataTable = New DataTable("DESCRIPCION")
    Private dtZona As DataTable = New DataTable("ZONA")
    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter

    ''' <summary>
    ''' Returns True only after the insert and its audit entry commit together. Any exception rolls
    ''' both back and returns False without showing the error.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codzona As String, ByVal direccion As String, ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursalPertenece As String) As Boolean
        ser.Abrir(sqlc)
        ' The transaction name given here is the one passed to Rollback in the catch block.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSucursal")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' A Nothing zone becomes the marker "NULL", and the parameter setup turns that marker into
        ' DBNull. A caller passing the literal text "NULL" gets the same result.
        If codzona Is Nothing Then
            codzona = "NULL"
        End If

        ' A parent branch of "0" means none, and it is stored as database NULL through the same
        ' marker.
        If codSucursalPertenece = "0" Then
            codSucursalPertenece = "NULL"
        End If

        Try
            sql = ""

            ' The new key is computed inside the statement as the highest CODSUCURSAL plus one.
            ' For example, existing keys 1, 2 and 5 give 6, and an empty table gives
            ' ISNULL(NULL,0)+1 = 1. The codigo argument fills NUMSUCURSAL, not the key.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = " & _
                    "(SELECT ISNULL(MAX(CODSUCURSAL), 0) + 1 FROM SUCURSAL)" & _
                    " INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODZONA, DIRECCION, TELEFONO, CODUSUARIO, CODEMPRESA, FECGRA, CODSUCURSALPERTENECE)" & _
                    " VALUES(@CODIGO, " & _
                    "@NUMSUCURSAL, " & _
                    "@DESSUCURSAL, " & _
                    "@CODZONA, " & _
                    "@DIRECCION, " & _
                    "@TELEFONO, " & _
                    codUsuario & ", " & _
                    codEmpresa & ", " & _
                    "GETDATE(), " & _
                    "@CODSUCURSALPERTENECE)"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing text arguments are stored as empty strings rather than NULL.
            cmd.Parameters.AddWithValue("@NUMSUCURSAL", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESSUCURSAL", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@CODZONA", If(codzona = "NULL", CObj(DBNull.Value), codzona))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CODSUCURSALPERTENECE", If(codSucursalPertenece = "NULL", CObj(DBNull.Value), codSucursalPertenece))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' Passing cmd makes the audit row part of this transaction, so a failed audit also
            ' undoes the insert. The three flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in
            ' Eliminar, one per operation.
            auditoria.InsertarTabla("Sucursal", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception

            ' If rollback itself throws, the error is swallowed and both paths still return False.
            Try
                myTrans.Rollback("InsertarSucursal")
            Catch exRoll As Exception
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
    ''' Finds the row by the internal key codigo. NUMSUCURSAL and CODEMPRESA are left unchanged, and
    ''' numcodigo only labels the audit entry. Unlike Insertar, a failure here is shown in a message
    ''' box before False is returned.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codzona As String, ByVal direccion As String, ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursalPertenece As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarSucursal")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        If codzona Is Nothing Then
            codzona = "NULL"
        End If

        If codSucursalPertenece = "0" Then
            codSucursalPertenece = "NULL"
        End If

        Try
            sql = ""

            ' CODUSUARIO and FECGRA are rewritten, so the row records the last editor and the time
            ' of the edit.
            sql = "UPDATE SUCURSAL SET " & _
                    "DESSUCURSAL = @DESSUCURSAL, " & _
                    "CODZONA = @CODZONA, " & _
                    "DIRECCION = @DIRECCION, " & _
                    "TELEFONO = @TELEFONO, " & _
                    "CODUSUARIO = " & codUsuario & ", " & _
                    "FECGRA = GETDATE(), " & _
                    "CODSUCURSALPERTENECE = @CODSUCURSALPERTENECE" & _
                " WHERE CODSUCURSAL = " & codigo & ""

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESSUCURSAL", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@CODZONA", If(codzona = "NULL", CObj(DBNull.Value), codzona))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CODSUCURSALPERTENECE", If(codSucursalPertenece = "NULL", CObj(DBNull.Value), codSucursalPertenece))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Sucursal", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception

            Try
                myTrans.Rollback("ModificarSucursal")
            Catch exRoll As Exception
                If Not (myTrans.Connection Is Nothing) Then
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
    ''' Deletes the branch's product rows whose CANTIDAD is 0, then the branch itself, then writes
    ''' the audit entry. If any step throws, the rollback also restores the zero-quantity product
    ''' rows removed first.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSucursal")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only zero-quantity stock rows are removed. Rows with a quantity other than 0 are
            ' left in place.
            sql = "DELETE FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & codigo & " AND CANTIDAD = 0"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM SUCURSAL WHERE CODSUCURSAL = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Sucursal", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            ' The result is set through the function name. The Finally block leaves it alone, so
            ' the caller receives True.
            Eliminar = True

        Catch ex As Exception

            Try
                myTrans.Rollback("EliminarSucursal")
            Catch exRoll As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    ' This assignment is followed by Return False, so the result is False either
                    ' way.
                    Eliminar = False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the CODSUCURSAL of every branch of company codigo. On an error the table comes back
    ''' empty.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Rows are cleared first because Fill appends to whatever the table already holds.
        dtCodigo.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODSUCURSAL FROM SUCURSAL WHERE CODEMPRESA = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are shown in a message box, and the table comes back empty.
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)

        End Try

        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns at most one row describing branch codigo, with its zone and parent branch joined in.
    ''' A missing zone yields CODZONA 0 and DESZONA ' '. A missing parent yields
    ''' CODSUCURSALPERTENECE 0 and empty texts, matching the "0" that Insertar and Modificar turn
    ''' back into NULL.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
                "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                "ISNULL(S.CODZONA,0) AS CODZONA, " & _
                "ISNULL(RTRIM(Z.DESZONA),' ') AS DESZONA, " & _
                "RTRIM(S.DIRECCION) AS DIRECCION, " & _
                "RTRIM(S.TELEFONO) AS TELEFONO, " & _
                "ISNULL(SP.CODSUCURSAL, 0) AS CODSUCURSALPERTENECE, " & _
                "ISNULL(RTRIM(SP.NUMSUCURSAL), '') AS NUMSUCURSALPERTENECE, " & _
                "ISNULL(RTRIM(SP.DESSUCURSAL), '') AS DESSUCURSALPERTENECE " & _
                "FROM SUCURSAL S LEFT OUTER JOIN ZONA Z ON S.CODZONA = Z.CODZONA " & _
                "LEFT OUTER JOIN SUCURSAL SP ON SP.CODSUCURSAL = S.CODSUCURSALPERTENECE " & _
                "WHERE S.CODSUCURSAL = " & codigo & ""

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


    ''' <summary>
    ''' Lists the company's zones, ordered by zone name, each labelled with its zone, country,
    ''' department and city names joined by " / ". The inner joins drop any zone whose city,
    ''' department or country row is missing.
    ''' </summary>
    Public Function Zona(ByVal codEmpresa As Long) As DataTable
        dtZona.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT (RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(C.DESCIUDAD)) AS DESCRIPCION, Z.CODZONA AS CODIGO " & _
              "FROM ZONA Z INNER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD " & _
              "INNER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO  " & _
              "INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS " & _
              "LEFT OUTER JOIN SUCURSAL SP ON SP.CODSUCURSAL = CODSUCURSALPERTENECE " & _
              "WHERE Z.CODEMPRESA = " & codEmpresa & " " & _
              "ORDER BY Z.DESZONA"

        ' As in the other lookups, an error shows a message box and returns the table already
        ' cleared of rows.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtZona)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtZona
    End Function

End Class
