' Stores, changes and deletes rows of the IVA table, each inside its own transaction with an audit
' entry, and reads rows back for a company. Insertar, Modificar and Eliminar follow one order:
' open sqlc through ser, begin a named ReadCommitted transaction, attach it to the shared cmd, run
' the statement, write the audit row on the same cmd, then commit. Any exception rolls back and
' returns False, and Finally closes the connection. The read methods reuse sqlc and cmd, except
' DsRecorrerDescripcionVenta, which uses its own connection. Because connection, command,
' transaction and tables are instance fields, calls on one instance must not overlap.
Imports System.Data.SqlClient
Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports BD.ABD

Public Class IVA

    'CREACION DE OBJETOS PARA USO INTERNO DE LA CLASE
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria

    'CREACION DE OBJETOS PARA USO EXTERNO DE LA CLASE
    Dim ser As New BD.ABD

    'CREACION DE OBJETOS DE CONEXION USO INTERNO DE LA CLASE
    Dim sqlc As New SqlClient.SqlConnection
    ''' <summary>
    ''' Shared by every method; each write method reassigns its Connection and Transaction before
    ''' use.
    ''' </summary>
    Dim cmd As New SqlCommand
    ''' <summary>
    ''' Holds the transaction of the write currently running; it is replaced on each write call.
    ''' </summary>
    Dim myTrans As SqlTransaction

    'CREACION DE VARIABLES
    Dim sql As String

    'OBJETOS DE DATATABLE
    Dim dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' Reused by DsRecorrerDescripcion, which empties and refills it on each call.
    ''' </summary>
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection
    Dim ds As DataSet

    'METODOS INSERTAR, MODIFICAR Y ELIMINAR
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal porcentaje_iva As String, ByVal coheficiente As String, ByVal prioridad As Integer, ByVal cuenta_debe As String, ByVal cuenta_haber As String, _
                         ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        ' The name given here is the one passed to Rollback below, so the two must stay equal.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarIVA")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' Only priority 1 triggers the priority helpers. The reset runs on cmd, inside myTrans,
        ' so a rollback below undoes it.
        If prioridad = 1 Then
            ' Unlike EstablerPrioridad, this check is given no command or transaction.
            Dim existe As Boolean = funcion.ExistePrioridad("IVA", "CODIVA", codEmpresa, "codempresa", "prioridad")
            If existe = True Then
                funcion.EstablerPrioridad("IVA", codUsuario, codEmpresa, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", 0, cmd)
            End If
        End If

        ' Val reads leading digits, so an empty, "0" or non-numeric account becomes the "NULL"
        ' marker, which the parameter below turns into DBNull; for example "0" is stored as NULL,
        ' while "15" is kept.
        If Val(cuenta_debe) = 0 Then
            cuenta_debe = "NULL"
        End If

        If Val(cuenta_haber) = 0 Then
            cuenta_haber = "NULL"
        End If

        Try

            cmd.Parameters.Clear()
            sql = ""
            ' The new CODIVA is the current maximum plus one, read under UPDLOCK and HOLDLOCK so
            ' concurrent inserts in their own transactions wait instead of taking the same number;
            ' an empty table gives ISNULL(NULL, 0) + 1 = 1, and a maximum of 7 gives 8. The codigo
            ' argument goes to NUMIVA, not CODIVA.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODIVA), 0) + 1 FROM IVA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO IVA(CODIVA, NUMIVA, DESIVA, PORCENTAJEIVA, COHEFICIENTE, PRIORIDAD, CUENTADEBE, CUENTAHABER, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                  "VALUES(@CODIGO, @NUMIVA, @DESIVA, @PORCENTAJEIVA, @COHEFICIENTE, " & prioridad & ", @CUENTADEBE, @CUENTAHABER, " & codUsuario & ", " & codEmpresa & ", GETDATE())"

            ' If(x, "") replaces Nothing with an empty string, so every parameter carries a value.
            cmd.Parameters.AddWithValue("@NUMIVA", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESIVA", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PORCENTAJEIVA", If(porcentaje_iva, ""))
            cmd.Parameters.AddWithValue("@COHEFICIENTE", If(coheficiente, ""))
            cmd.Parameters.AddWithValue("@CUENTADEBE", If(cuenta_debe = "NULL", CObj(DBNull.Value), cuenta_debe))
            cmd.Parameters.AddWithValue("@CUENTAHABER", If(cuenta_haber = "NULL", CObj(DBNull.Value), cuenta_haber))

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Cleared so the audit call, which reuses cmd, starts without these parameters.
            cmd.Parameters.Clear()

            ' The flags 1, 0, 0 mark an insert; Modificar passes 0, 1, 0 and Eliminar 0, 0, 1.
            ' Because it runs on cmd inside myTrans, the audit row commits or rolls back together
            ' with the insert.
            auditoria.InsertarTabla("IVA", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception

            ' Rollback can itself throw; both the inner Catch and the line after it return False,
            ' so the caller only ever sees False and the exception is not passed on.
            Try
                myTrans.Rollback("InsertarIVA")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If

            End Try

            Return False

        Finally
            ' Runs even after the Return inside Try, so the connection is closed on success and on
            ' failure.
            ser.Cerrar(sqlc)

        End Try
    End Function

    ''' <summary>
    ''' codigo is the CODIVA key used in the WHERE clause, and numcodigo is only passed to the
    ''' audit. NUMIVA and CODEMPRESA are not changed, and the row count from ExecuteNonQuery is not
    ''' checked, so a key matching no row still returns True.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal porcentaje_iva As String, ByVal coheficiente As String, ByVal prioridad As Integer, ByVal cuenta_debe As String, ByVal cuenta_haber As String, _
                              ByVal codUsuario As Long, ByVal codempresa As Long) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarIVA")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        If prioridad = 1 Then
            Dim existe As Boolean = funcion.ExistePrioridad("IVA", "CODIVA", codempresa, "codempresa", "prioridad")
            If existe = True Then
                funcion.EstablerPrioridad("IVA", codUsuario, codempresa, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", 0, cmd)
            End If
        End If

        If Val(cuenta_debe) = 0 Then
            cuenta_debe = "NULL"
        End If

        If Val(cuenta_haber) = 0 Then
            cuenta_haber = "NULL"
        End If


        Try
            cmd.Parameters.Clear()
            sql = ""
            ' prioridad, codUsuario and codigo are numeric arguments joined straight into the
            ' text; only the text values go through parameters.
            sql = "UPDATE IVA " & _
                  "SET DESIVA = @DESIVA, " & _
                  "PORCENTAJEIVA = @PORCENTAJEIVA, " & _
                  "COHEFICIENTE = @COHEFICIENTE, " & _
                  "PRIORIDAD = " & prioridad & ", " & _
                  "CUENTADEBE = @CUENTADEBE, " & _
                  "CUENTAHABER = @CUENTAHABER, " & _
                  "CODUSUARIO = " & codUsuario & ", " & _
                  "FECGRA = GETDATE() WHERE CODIVA = " & codigo & ""

            cmd.Parameters.AddWithValue("@DESIVA", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PORCENTAJEIVA", If(porcentaje_iva, ""))
            cmd.Parameters.AddWithValue("@COHEFICIENTE", If(coheficiente, ""))
            cmd.Parameters.AddWithValue("@CUENTADEBE", If(cuenta_debe = "NULL", CObj(DBNull.Value), cuenta_debe))
            cmd.Parameters.AddWithValue("@CUENTAHABER", If(cuenta_haber = "NULL", CObj(DBNull.Value), cuenta_haber))

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("IVA", numcodigo, descripcion, 0, 1, 0, codUsuario, codempresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception

            Try
                myTrans.Rollback("ModificarIVA")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If

            End Try

            ' Only Modificar shows the error, and it does so after the rollback attempt.
            MsgBox(ex.ToString())
            Return False

        Finally
            ser.Cerrar(sqlc)

        End Try

    End Function

    ''' <summary>
    ''' Deletes by CODIVA alone, with no priority handling; the audit still gets numcodigo and
    ''' descripcion from the caller.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarIVA")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM IVA " & _
                  "WHERE CODIVA = " & codigo & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("IVA", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception

            Try
                myTrans.Rollback("EliminarIVA")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If

            End Try

            Return False

        Finally
            ser.Cerrar(sqlc)

        End Try
    End Function

    ' OPERACIONES PARA LLENAR DATAGRID, COMBOS, LITBOX
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The same DataTable instance is emptied and returned on every call, so a caller
        ' holding the previous result sees it cleared. On any error the message is shown
        ' and the empty table is returned.
        dtCodigo.Rows.Clear()
        ' The codigo argument is matched against CODEMPRESA, so the table receives every CODIVA of
        ' that company.
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODIVA FROM IVA " & _
              "WHERE CODEMPRESA = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception
            MsgBox(ex.ToString())

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return (dtCodigo)
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long, ByVal codigoEmpresa As Long) As DataTable
        ' Like dtCodigo, this table is reused, and a failed query shows its message.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Left outer joins keep the IVA row when either account is missing or NULL; ISNULL then
        ' gives 0 for the code and a single space for number and description. For example,
        ' CUENTADEBE NULL yields CUENTADEBE 0 and NUMCUENTADEBE ' '.
        sql = "SELECT RTRIM(I.NUMIVA) AS NUMIVA, " & _
              "RTRIM(I.DESIVA) AS DESIVA, " & _
              "I.PORCENTAJEIVA AS PORCENTAJEIVA, " & _
              "I.COHEFICIENTE AS COHEFICIENTE, " & _
              "I.PRIORIDAD AS PRIORIDAD, " & _
              "ISNULL(PD.CODPLANCUENTA, 0) AS CUENTADEBE, " & _
              "ISNULL(RTRIM(PD.NUMPLANCUENTA), ' ') AS NUMCUENTADEBE, " & _
              "ISNULL(RTRIM(PD.DESPLANCUENTA), ' ') AS DESCUENTADEBE, " & _
              "ISNULL(PH.CODPLANCUENTA, 0) AS CUENTAHABER, " & _
              "ISNULL(RTRIM(PH.NUMPLANCUENTA), ' ') AS NUMCUENTAHABER, " & _
              "ISNULL(RTRIM(PH.DESPLANCUENTA),' ') AS DESCUENTAHABER " & _
              "FROM IVA I " & _
              "LEFT OUTER JOIN PLANCUENTAS PD ON I.CUENTADEBE = PD.CODPLANCUENTA " & _
              "LEFT OUTER JOIN PLANCUENTAS PH ON I.CUENTAHABER = PH.CODPLANCUENTA " & _
              "WHERE I.CODIVA = " & codigo & " and I.CODEMPRESA = " & codigoEmpresa & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            MsgBox(ex.ToString())

        Finally
            ser.Cerrar(sqlc)

        End Try

        Return dtDescripcion

    End Function

    ''' <summary>
    ''' Returns a new DataSet on each call, unlike the two DataTable methods. There is no Catch, so
    ''' a query error reaches the caller after Finally has closed the connection.
    ''' </summary>
    Public Function DsRecorrerDescripcionVenta(ByVal codigo_de_busqueda As Long, ByVal cod_empresa As Long) As DataSet
        cnn = New SqlConnection()
        ' The connection used is the one returned by ser.Abrir(), which replaces the object
        ' created on the line above.
        cnn = ser.Abrir()
        da = New SqlDataAdapter()

        sql = ""
        ' Account codes default to 0, but a missing account makes each subquery yield NULL, and
        ' RTRIM keeps it NULL, so its number and description come back as DBNull rather than the '
        ' ' of DsRecorrerDescripcion.
        sql = " SELECT I.CODUSUARIO, RTRIM(I.DESIVA) AS DESIVA, RTRIM(I.NUMIVA) AS NUMIVA,  " & _
              " I.FECGRA, ISNULL(I.PORCENTAJEIVA,0) AS PORCENTAJEIVA, ISNULL(I.COHEFICIENTE,0) AS COHEFICIENTE, I.PRIORIDAD,  " & _
              " ISNULL(I.CUENTADEBE, 0) AS CODCUENTADEBE,  " & _
              " RTRIM((SELECT PLA.NUMPLANCUENTA FROM PLANCUENTAS PLA WHERE I.CUENTADEBE = PLA.CODPLANCUENTA)) AS NUMCUENTADEBE, " & _
              " RTRIM((SELECT PLA.DESPLANCUENTA FROM PLANCUENTAS PLA WHERE I.CUENTADEBE = PLA.CODPLANCUENTA)) AS DESCUENTADEBE, " & _
              " ISNULL(I.CUENTAHABER, 0)AS CODCUENTAHABER, " & _
              " RTRIM((SELECT PLA.NUMPLANCUENTA FROM PLANCUENTAS PLA WHERE I.CUENTAHABER = PLA.CODPLANCUENTA)) AS NUMCUENTAHABER, " & _
              " RTRIM((SELECT PLA.DESPLANCUENTA FROM PLANCUENTAS PLA WHERE I.CUENTAHABER = PLA.CODPLANCUENTA)) AS DESCUENTAHABER " & _
              " FROM IVA I " & _
              " WHERE I.CODIVA = " & codigo_de_busqueda & " AND I.CODEMPRESA = " & cod_empresa & ""


        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try

        Return ds
    End Function

End Class
