' Keeps supplier records in a SQL Server PROVEEDOR table up to date, and reads supplier, city and
' contact data back into DataTables. Every public method opens the single shared connection
' through ser.Abrir, points the shared cmd at it, and closes it in Finally through ser.Cerrar. The
' insert, modify and delete methods run inside a named transaction, and they hand cmd to
' auditoria.InsertarTabla before committing. The lookup methods refill and return the same
' class-level DataTable instances. Because of that shared state, calls on one instance must not
' overlap.
Imports System.Data.SqlClient
Imports Datos = BD.ABD
Imports Func = Funcion.Funcion
Imports prueba = SentAuditoria.Auditoria

Public Class Proveedor
    Dim funcion As New Func
    Dim auditoria As New prueba
    Dim ser As New Datos
    ''' <summary>
    ''' Created once in the constructor and reused by every method; each method opens it at the
    ''' start and closes it in Finally.
    ''' </summary>
    Dim sqlc As SqlConnection
    ''' <summary>
    ''' Shared by all methods. Its Connection, Transaction, CommandText and Parameters are
    ''' overwritten on each call, so two calls must never run at the same time on one instance.
    ''' </summary>
    Dim cmd As SqlCommand
    ''' <summary>
    ''' Holds the transaction of whichever write method is running; the lookup methods never assign
    ''' or clear it.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' These tables live as long as the instance. Each lookup clears only their rows before
    ''' filling, so the columns from the first fill stay, and a table a caller got earlier changes
    ''' when the same lookup runs again.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtZona As New DataTable("ZONA")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim dtContacto As New DataTable("CONTACTO")
    ''' <summary>
    ''' Set from the Boolean Exento argument before the SQL is built: True gives 1 and False gives
    ''' 0. The number is then written straight into the statement text.
    ''' </summary>
    Dim auxExento As Integer
    ''' <summary>
    ''' Builds the command and connection objects that every later call reuses; no connection string
    ''' is set here.
    ''' </summary>
    Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    ''' <summary>
    ''' Binds the thirteen free-text fields as named parameters. A Nothing argument becomes an empty
    ''' string, so those columns get '' rather than NULL.
    ''' </summary>
    Private Sub AgregarParametros(ByVal numproveedor As String, ByVal nombre As String, ByVal apellido As String,
                                  ByVal dni As String, ByVal ruc As String, ByVal direccion As String,
                                  ByVal telefono As String, ByVal celular As String, ByVal fax As String,
                                  ByVal mail As String, ByVal web As String, ByVal obs As String, ByVal beneficiario As String)
        ' Clears first, so parameters from an earlier statement on the shared cmd cannot clash
        ' with these names.
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@NUMPROVEEDOR", If(numproveedor, ""))
        cmd.Parameters.AddWithValue("@NOMBRE", If(nombre, ""))
        cmd.Parameters.AddWithValue("@APELLIDO", If(apellido, ""))
        cmd.Parameters.AddWithValue("@NUMCEDULA", If(dni, ""))
        cmd.Parameters.AddWithValue("@RUC", If(ruc, ""))
        cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
        cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
        cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
        cmd.Parameters.AddWithValue("@FAX", If(fax, ""))
        cmd.Parameters.AddWithValue("@EMAIL", If(mail, ""))
        cmd.Parameters.AddWithValue("@WEB", If(web, ""))
        cmd.Parameters.AddWithValue("@OBSERVACION", If(obs, ""))
        cmd.Parameters.AddWithValue("@BENEFICIARIO", If(beneficiario, ""))
    End Sub

    ''' <summary>
    ''' Binds an optional foreign-key code and turns "no selection" into a database NULL.
    ''' </summary>
    Private Sub AgregarCodigo(ByVal parametro As String, ByVal valor As String)
        ' Val reads the leading number of the text: "0", "" and "abc" all give 0 and bind DBNull,
        ' "12" binds "12", and "3x" gives 3, so the raw text "3x" is bound.
        If Val(valor) = 0 Then
            cmd.Parameters.AddWithValue(parametro, DBNull.Value)
        Else
            cmd.Parameters.AddWithValue(parametro, valor)
        End If
    End Sub

    ''' <summary>
    ''' Adds the four nullable codes and the two delivery fields. It does not clear first, so it
    ''' must run after AgregarParametros on the same cmd.
    ''' </summary>
    Private Sub AgregarCodigos(ByVal codzona As String, ByVal codciudad As String, ByVal codcuenta As String,
                               ByVal codcuentach As String, ByVal plazoentrega As String, ByVal cantidaddias As String)
        AgregarCodigo("@CODZONA", codzona)
        AgregarCodigo("@CODCIUDAD", codciudad)
        AgregarCodigo("@CODPLANCUENTA", codcuenta)
        AgregarCodigo("@CODPLANCUENTACHEQUE", codcuentach)
        ' Unlike the codes above, these two are bound exactly as given, with no zero-to-NULL step;
        ' a Nothing value is passed through unchanged.
        cmd.Parameters.AddWithValue("@PLAZOENTREGA", plazoentrega)
        cmd.Parameters.AddWithValue("@CANTIDADDIAS", cantidaddias)
    End Sub

    ''' <summary>
    ''' Inserts one supplier and its audit entry in one transaction. Returns True after the commit,
    ''' or False after a rollback attempt.
    ''' </summary>
    Public Function Insertar(ByVal numproveedor As String, ByVal apellido As String,
                             ByVal nombre As String, ByVal dni As String, ByVal ruc As String, ByVal beneficiario As String, ByVal direccion As String, ByVal codciudad As String,
                             ByVal codzona As String, ByVal telefono As String, ByVal celular As String, ByVal fax As String,
                             ByVal mail As String, ByVal web As String, ByVal codcuenta As String,
                             ByVal obs As String, ByVal codcomprobante As Long, ByVal codcondicion As Long,
                             ByVal codcuentach As String, ByVal plazoentrega As String, ByVal cantidaddias As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ' The connection has to be open before BeginTransaction; the transaction name is later
        ' given to Rollback.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The new key is the highest CODPROVEEDOR in the whole table plus one, worked out in
            ' the same batch as the INSERT. With keys up to 41 the new row gets 42, and an empty
            ' table gives 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPROVEEDOR), 0) + 1 FROM PROVEEDOR) " & _
                  "INSERT INTO PROVEEDOR(CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, NUMCEDULA, RUC, " & _
                  "DIRECCION, CODZONA, CODCIUDAD, TELEFONO, CELULAR, FAX, EMAIL, WEB, CODPLANCUENTA, OBSERVACION, CODCOMPROBANTE,CODCONDICION,CODPLANCUENTACHEQUE, "

            ' The VALUES list is positional, so its order must match the column list above:
            ' CODCOMPROBANTE and CODCONDICION come right after @OBSERVACION, then
            ' CODPLANCUENTACHEQUE.
            sql = sql & "PLAZOENTREGA,CANTIDADDIAS, BENEFICIARIO, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMPROVEEDOR, " & _
                            "@NOMBRE, @APELLIDO, @NUMCEDULA, @RUC, " & _
                            "@DIRECCION, @CODZONA, @CODCIUDAD ,  " & _
                            "@TELEFONO, @CELULAR, @FAX, " & _
                            "@EMAIL, @WEB, @CODPLANCUENTA, " & _
                            "@OBSERVACION, "

            ' A code of 0 means none and is written as NULL; any other value is written into the
            ' text as a number, so 7 appends " 7, ".
            If codcomprobante = 0 Then
                sql = sql & "NULL, "
            Else
                sql = sql & " " & codcomprobante & ", "
            End If

            If codcondicion = 0 Then
                sql = sql & "NULL, "
            Else
                sql = sql & " " & codcondicion & ", "
            End If

            ' The user and company codes are written into the text as literals, and FECGRA takes
            ' the server clock.
            sql = sql & " @CODPLANCUENTACHEQUE,@PLAZOENTREGA,@CANTIDADDIAS,@BENEFICIARIO," & _
                       codUsuario & ", " & codEmpresa & ",GETDATE())"

            cmd.CommandText = sql
            ' Parameters are bound after CommandText is set; the order does not matter because
            ' they are matched by name.
            AgregarParametros(numproveedor, nombre, apellido, dni, ruc, direccion, telefono, celular, fax, mail, web, obs, beneficiario)
            AgregarCodigos(codzona, codciudad, codcuenta, codcuentach, plazoentrega, cantidaddias)
            cmd.ExecuteNonQuery()
            ' Clearing here means the audit call gets cmd with no parameters left from the insert,
            ' while it still carries the open transaction.
            cmd.Parameters.Clear()

            ' The flags 1,0,0 here differ from 0,1,0 in Modificar and 0,0,1 in Eliminar. An
            ' exception from this call goes to the Catch, which rolls back the insert as well.
            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 1, 0, 0, codUsuario, codEmpresa, cmd)


            ' Commit comes only after the audit call has returned, so the supplier row is never
            ' committed without the audit step having run.
            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                ' Rolls back to the start of the named transaction.
                myTrans.Rollback("InsertarProveedor")
            Catch exc As Exception
                ' If the rollback itself fails while the transaction still has a connection, the
                ' method returns False with no message; otherwise it goes on to show the original
                ' error.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Shows the error to the user in a modal dialog, then returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on success and on failure, so the next caller always starts with an empty
            ' parameter list and a closed connection.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every editable column of the supplier whose key is codigo, then logs an audit
    ''' entry, all in one transaction.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numproveedor As String, _
                           ByVal apellido As String, ByVal nombre As String, _
                           ByVal dni As String, ByVal ruc As String, ByVal beneficiario As String, ByVal direccion As String, ByVal codciudad As String,
                           ByVal codzona As String, ByVal telefono As String, ByVal celular As String,
                           ByVal fax As String, ByVal mail As String, ByVal web As String,
                           ByVal codcuenta As String, ByVal obs As String, ByVal plazoentrega As String, ByVal cantidaddias As String, ByVal codcomprobante As Long, ByVal codcondicion As Long, ByVal codcuentach As String, _
                           ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' @NUMPROVEEDOR is still bound by AgregarParametros but not used in this SET list, so
            ' NUMPROVEEDOR keeps its stored value and numproveedor only reaches the audit text.
            sql = "UPDATE PROVEEDOR SET  " & _
                "NOMBRE = @NOMBRE" & _
                ", APELLIDO = @APELLIDO,  " & _
                "NUMCEDULA = @NUMCEDULA" & _
                " , RUC = @RUC" & _
                ", DIRECCION = @DIRECCION,  " & _
                "CODZONA = @CODZONA" & _
                " , CODCIUDAD = @CODCIUDAD,  TELEFONO = @TELEFONO" & _
                ", CELULAR = @CELULAR,  " & _
                "FAX = @FAX, EMAIL = @EMAIL" & _
                ", WEB = @WEB, BENEFICIARIO = @BENEFICIARIO,  CODPLANCUENTA = @CODPLANCUENTA, OBSERVACION = @OBSERVACION, CODUSUARIO = " & codUsuario & ", "

            ' Same rule as the insert: 0 writes NULL into the column, any other value is written
            ' as a literal.
            If codcondicion <> 0 Then
                sql = sql & " CODCONDICION= " & codcondicion & " , "
            Else
                sql = sql & " CODCONDICION= NULL , "
            End If
            If codcomprobante <> 0 Then
                sql = sql & " CODCOMPROBANTE = " & codcomprobante & " ,"
            Else
                sql = sql & " CODCOMPROBANTE = NULL,"
            End If
            ' The row is chosen by the numeric key codigo written into the text. If no row
            ' matches, nothing changes, yet the audit entry is still written and True is returned.
            sql &= " CODPLANCUENTACHEQUE= @CODPLANCUENTACHEQUE,  PLAZOENTREGA= @PLAZOENTREGA , CANTIDADDIAS = @CANTIDADDIAS, CODEMPRESA = " & codEmpresa & ", FECGRA = GETDATE()  WHERE CODPROVEEDOR = " & codigo & ""


            cmd.CommandText = sql
            AgregarParametros(numproveedor, nombre, apellido, dni, ruc, direccion, telefono, celular, fax, mail, web, obs, beneficiario)
            AgregarCodigos(codzona, codciudad, codcuenta, codcuentach, plazoentrega, cantidaddias)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' Sends the update flag pattern 0,1,0 with the same description format as the insert.
            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 0, 1, 0, codUsuario, codEmpresa, cmd)


            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProveedor")
            Catch exc As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the supplier by key and logs it. Apart from codigo and the two codes, the arguments
    ''' are used only to build the audit text.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numproveedor As String, ByVal dni As String, ByVal ruc As String,
                             ByVal apellido As String, ByVal nombre As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            sql = "DELETE FROM PROVEEDOR WHERE CODPROVEEDOR = " & codigo & " "

            cmd.CommandText = sql
            ' This statement has no parameters, and nothing is cleared afterwards, so cmd reaches
            ' the audit call with whatever parameter list the last call left, normally empty.
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarProveedor")
            Catch exc As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Unlike the other write methods, this failure path shows no message and returns False
            ' on its own.
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the supplier keys of one company; the argument is matched against CODEMPRESA.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()

        ser.Abrir(sqlc)

        da = New SqlDataAdapter
        sql = ""
        ' Filters on the company only and has no ORDER BY, so row order is whatever the server
        ' returns.
        sql = "SELECT CODPROVEEDOR FROM PROVEEDOR WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Any error is caught with no message, so a failed query returns the table empty or as
            ' the last successful fill left it after the clear.
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo

    End Function

    ''' <summary>
    ''' Loads one supplier by key, joined with its zone, city, both ledger accounts, voucher type
    ''' and payment condition, into a single row.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        ' LEFT OUTER JOINs keep the supplier even when a code is NULL or has no match; the ISNULL
        ' defaults then give 0 for codes and ' ' or '' for text. CONVERT style 103 formats VALIDEZ
        ' as dd/mm/yyyy, and NULL stays NULL. The beneficiary column is aliased BENEFICARIO, so
        ' readers must use that name.
        sql = "SELECT P.CODPROVEEDOR AS CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
              "RTRIM(P.NOMBRE) + ' ' + RTRIM(P.APELLIDO) AS NOMBRE, RTRIM(P.NUMCEDULA) AS NUMCEDULA, " & _
              "RTRIM(P.RUC) AS RUC, ISNULL(RTRIM(P.DIRECCION), ' ') AS DIRECCION, " & _
              "RTRIM(P.TELEFONO) AS TELEFONO, RTRIM(P.CELULAR) AS CELULAR, " & _
              "RTRIM(P.FAX) AS FAX, ISNULL(RTRIM(P.EMAIL), ' ') AS EMAIL, " & _
              "ISNULL(RTRIM(P.BENEFICIARIO),'') AS BENEFICARIO ," & _
              " ISNULL(RTRIM(P.WEB), ' ') AS WEB, " & _
              "ISNULL(C.CODCIUDAD,0) AS CODCIUDAD, ISNULL(Z.CODZONA, 0) AS CODZONA, " & _
              "ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, ISNULL(PC.CODPLANCUENTA, 0) AS CUENTAPROVEEDOR, " & _
              "ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMCUENTAPROVEEDOR, " & _
              "ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESCUENTAPROVEEDOR, " & _
              "ISNULL(TC.CODCOMPROBANTE, 0) AS CODCOMPROBANTE, ISNULL(RTRIM(TC.NUMTIPOCOMPRO), ' ') AS NUMCOMPROBANTE, " & _
              "ISNULL(RTRIM(TC.DESCOMPROBANTE), ' ') AS DESCOMPROBANTE, " & _
              "ISNULL(CC.CODCONDICION, 0) AS CODCONDICION, ISNULL(RTRIM(CC.NUMCONDICION), ' ') AS NUMCONDICION, " & _
              "ISNULL(RTRIM(CC.DESCONDICION), ' ') AS DESCONDICION, ISNULL(PCH.CODPLANCUENTA, 0) AS CUENTACHEQUE, " & _
              "ISNULL(RTRIM(PCH.NUMPLANCUENTA), ' ') AS NUMCUENTACHEQUE, " & _
              "ISNULL(RTRIM(PCH.DESPLANCUENTA), ' ') AS DESCUENTACHEQUE, " & _
              "RTRIM(P.OBSERVACION) AS OBSERVACION, " & _
              "ISNULL(RTRIM(P.NROTIMBRADO), ' ') AS NROTIMBRADO, CONVERT(VARCHAR(10), P.VALIDEZ, 103) AS VALIDEZ,ISNULL(RTRIM(P.EXENTO), ' ') AS EXENTO," & _
              " P.CANTIDADDIAS ,P.PLAZOENTREGA" & _
              " FROM PROVEEDOR P LEFT OUTER JOIN ZONA Z ON P.CODZONA = Z.CODZONA" & _
              " LEFT OUTER JOIN CIUDAD C ON P.CODCIUDAD = C.CODCIUDAD" & _
              " LEFT OUTER JOIN PLANCUENTAS PC ON P.CODPLANCUENTA = PC.CODPLANCUENTA " & _
              " LEFT OUTER JOIN PLANCUENTAS PCH ON P.CODPLANCUENTACHEQUE = PCH.CODPLANCUENTA " & _
              "LEFT OUTER JOIN TIPOCOMPROBANTE TC ON P.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              "LEFT OUTER JOIN CONDICIONPAGO CC ON P.CODCONDICION = CC.CODCONDICION WHERE P.CODPROVEEDOR = " & codigo & " "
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
        ' Returns the shared table: one row when the key exists, none when it doesn't or the query
        ' failed.
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Builds the city pick list for one company, with each city labelled by its full place chain.
    ''' </summary>
    Public Function Zona(ByVal codEmpresa As Long) As DataTable
        dtZona.Rows.Clear()

        ser.Abrir(sqlc)
        sql = ""
        ' INNER JOINs drop any city whose zone, department or country is missing. A result reads
        ' "city / zone / department / country", sorted by city name, with CODIGO holding the city
        ' code.
        sql = "SELECT (RTRIM(C.DESCIUDAD)+' / '+RTRIM(Z.DESZONA)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(P.DESPAIS)) AS DESCRIPCION, " & _
              " C.CODCIUDAD AS CODIGO " & _
              " FROM ZONA Z " & _
              " INNER JOIN DEPARTAMENTO D ON Z.CODDEPARTAMENTO = D.CODDEPARTAMENTO " & _
              " INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS " & _
              " INNER JOIN CIUDAD C ON Z.CODZONA = C.CODZONA " & _
              " WHERE Z.CODEMPRESA = " & codEmpresa & " " & _
              " ORDER BY C.DESCIUDAD "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtZona)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtZona
    End Function


    ''' <summary>
    ''' Finds the highest numeric supplier number of a company so the caller can suggest the next
    ''' one.
    ''' </summary>
    Public Function UltimoNumero(ByVal codEmpresa As Long) As String

        Dim ultimo As Long
        ser.Abrir(sqlc)
        sql = ""
        ' ISNUMERIC skips entries such as "A3" before the cast. With "0007", "15" and "A3" the
        ' result is 15, and with no numeric entries it is 0.
        sql = "SELECT ISNULL(MAX(CAST(NUMPROVEEDOR AS NUMERIC(10))), 0) AS ULTIMO FROM PROVEEDOR " & _
              "WHERE ISNUMERIC(NUMPROVEEDOR) = 1 AND CODEMPRESA = " & codEmpresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' The aggregate always returns exactly one row, so the loop runs once.
            While dr.Read
                ultimo = dr.Item("ULTIMO")
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            dr.Close()
            ser.Cerrar(sqlc)
        End Try
        ' The Long is turned into text by the String return type, so 15 comes back as "15". If the
        ' query fails, the result is "0".
        Return ultimo

    End Function

    ''' <summary>
    ''' Lists the contacts of one supplier within one company, with their job titles, sorted by
    ''' contact name.
    ''' </summary>
    Public Function CargoContacto(ByVal codproveedor As Long, ByVal codempresa As Long) As DataTable
        dtContacto.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The comma join with N.CODCARGO = CA.CODCARGO acts as an inner join, so a contact whose
        ' title code has no match in CARGOCONTACTO is left out.
        sql = "SELECT ISNULL(N.NUMCONTACTO,'') AS CODIGO, ISNULL(N.DESNOMBRECONTACTO,'') AS NOMBRE, ISNULL(CA.DESCARGO,'') " & _
              "AS CARGO FROM NOMBRECONTACTO N,CARGOCONTACTO CA WHERE N.CODEMPRESA = " & codempresa & " AND N.CODCARGO = CA.CODCARGO " & _
              "AND N.CODPROVEEDOR = " & codproveedor & " ORDER BY N.DESNOMBRECONTACTO"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtContacto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtContacto
    End Function


    ''' <summary>
    ''' Works like Insertar but also stores NROTIMBRADO, EXENTO and an optional VALIDEZ. VALIDEZ
    ''' needs a second statement that reuses the generated key.
    ''' </summary>
    Public Function InsertarCOPIA(ByVal numproveedor As String, ByVal apellido As String,
                             ByVal nombre As String, ByVal dni As String, ByVal ruc As String, ByVal beneficiario As String, ByVal direccion As String, ByVal codciudad As String,
                             ByVal codzona As String, ByVal telefono As String, ByVal celular As String, ByVal fax As String,
                             ByVal mail As String, ByVal web As String, ByVal codcuenta As String,
                             ByVal obs As String, ByVal codcomprobante As Long, ByVal codcondicion As Long,
                             ByVal codcuentach As String, ByVal plazoentrega As String, ByVal cantidaddias As String, ByVal codUsuario As Long, ByVal Timbrado As String, ByVal validez As String, ByVal Exento As Boolean, ByVal codEmpresa As Long) As Boolean
        ' The ElseIf covers both Boolean values, so auxExento is always reset here and never keeps
        ' a value from an earlier call.
        If Exento = True Then
            auxExento = 1
        ElseIf Exento = False Then
            auxExento = 0
        End If
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Same key rule as Insertar: the highest CODPROVEEDOR in the table plus one.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPROVEEDOR), 0) + 1 FROM PROVEEDOR) " & _
            "INSERT INTO PROVEEDOR(CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, NUMCEDULA, RUC, " & _
            "DIRECCION, CODZONA, CODCIUDAD, TELEFONO, CELULAR, FAX, EMAIL, WEB, CODPLANCUENTA, OBSERVACION, CODCOMPROBANTE,CODCONDICION,CODPLANCUENTACHEQUE, "
            sql = sql & "PLAZOENTREGA,CANTIDADDIAS, BENEFICIARIO, CODUSUARIO,NROTIMBRADO, VALIDEZ, EXENTO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMPROVEEDOR, " & _
                                                       "@NOMBRE, @APELLIDO, @NUMCEDULA, @RUC, " & _
                                                       "@DIRECCION, @CODZONA, @CODCIUDAD ,  " & _
                                                       "@TELEFONO, @CELULAR, @FAX, " & _
                                                       "@EMAIL, @WEB, @CODPLANCUENTA, " & _
                                                       "@OBSERVACION, "

            If codcomprobante = 0 Then
                sql = sql & "NULL, "
            Else
                sql = sql & " " & codcomprobante & ", "
            End If

            If codcondicion = 0 Then
                sql = sql & "NULL, "
            Else
                sql = sql & " " & codcondicion & ", "
            End If

            ' VALIDEZ is always inserted as NULL here; the statement added below fills it in when
            ' a date is given.
            sql = sql & " @CODPLANCUENTACHEQUE,@PLAZOENTREGA,@CANTIDADDIAS,@BENEFICIARIO," & _
                       codUsuario & ",  @NROTIMBRADO, " & " Null , " & auxExento & "," & codEmpresa & ",GETDATE())"

            AgregarParametros(numproveedor, nombre, apellido, dni, ruc, direccion, telefono, celular, fax, mail, web, obs, beneficiario)
            AgregarCodigos(codzona, codciudad, codcuenta, codcuentach, plazoentrega, cantidaddias)
            cmd.Parameters.AddWithValue("@NROTIMBRADO", If(Timbrado, ""))

            ' In Visual Basic, a Nothing string compares equal to "", so both Nothing and "" skip
            ' the date statement and leave VALIDEZ NULL.
            If validez <> "" Then
                ' Added to the same CommandText so that @CODIGO, which is declared in this batch,
                ' still holds the new key. The string is passed as is, and SQL Server converts it
                ' to the column's type.
                sql = sql + vbCrLf + " UPDATE PROVEEDOR SET VALIDEZ = @VALIDEZ WHERE CODPROVEEDOR = @CODIGO "
                cmd.Parameters.AddWithValue("@VALIDEZ", validez)
            End If

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 1, 0, 0, codUsuario, codEmpresa, cmd)


            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarProveedor")
            Catch exc As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Works like Modificar but also writes NROTIMBRADO and EXENTO, and resets VALIDEZ before
    ''' setting it again when a new value is given.
    ''' </summary>
    Public Function ModificarCOPIA(ByVal codigo As Long, ByVal numproveedor As String, _
                           ByVal apellido As String, ByVal nombre As String, _
                           ByVal dni As String, ByVal ruc As String, ByVal beneficiario As String, ByVal direccion As String, ByVal codciudad As String,
                           ByVal codzona As String, ByVal telefono As String, ByVal celular As String,
                           ByVal fax As String, ByVal mail As String, ByVal web As String,
                           ByVal codcuenta As String, ByVal obs As String, ByVal plazoentrega As String, ByVal cantidaddias As String, ByVal codcomprobante As Long, ByVal codcondicion As Long, ByVal codcuentach As String, _
                           ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal Timbrado As String, ByVal validez As String, ByVal Exento As Boolean) As Boolean

        If Exento = True Then
            auxExento = 1
        Else
            auxExento = 0
        End If

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' VALIDEZ is first set to NULL for every call, so an empty or Nothing validez clears
            ' the stored date rather than keeping it.
            sql = "UPDATE PROVEEDOR SET  " & _
                "NOMBRE = @NOMBRE" & _
                ", APELLIDO = @APELLIDO,  " & _
                "NUMCEDULA = @NUMCEDULA" & _
                " , RUC = @RUC" & _
                ", DIRECCION = @DIRECCION,  " & _
                "CODZONA = @CODZONA" & _
                " , CODCIUDAD = @CODCIUDAD,  TELEFONO = @TELEFONO" & _
                ", CELULAR = @CELULAR,  " & _
                "FAX = @FAX, EMAIL = @EMAIL" & _
                ", WEB = @WEB, BENEFICIARIO = @BENEFICIARIO,  CODPLANCUENTA = @CODPLANCUENTA, OBSERVACION = @OBSERVACION, CODUSUARIO = " & codUsuario & ", " & _
                "NROTIMBRADO = @NROTIMBRADO, " & _
                "VALIDEZ = NULL, " & _
                "EXENTO = " & auxExento & ", "


            If codcondicion <> 0 Then
                sql = sql & " CODCONDICION= " & codcondicion & " , "
            Else
                sql = sql & " CODCONDICION= NULL , "
            End If
            If codcomprobante <> 0 Then
                sql = sql & " CODCOMPROBANTE = " & codcomprobante & " ,"
            Else
                sql = sql & " CODCOMPROBANTE = NULL,"
            End If
            sql &= " CODPLANCUENTACHEQUE= @CODPLANCUENTACHEQUE,  PLAZOENTREGA= @PLAZOENTREGA , CANTIDADDIAS = @CANTIDADDIAS, CODEMPRESA = " & codEmpresa & ", FECGRA = GETDATE()  WHERE CODPROVEEDOR = " & codigo & ""

            AgregarParametros(numproveedor, nombre, apellido, dni, ruc, direccion, telefono, celular, fax, mail, web, obs, beneficiario)
            AgregarCodigos(codzona, codciudad, codcuenta, codcuentach, plazoentrega, cantidaddias)
            cmd.Parameters.AddWithValue("@NROTIMBRADO", If(Timbrado, ""))

            ' Runs only for a non-empty value, with the same Nothing-equals-empty rule as in
            ' InsertarCOPIA.
            If validez <> "" Then
                ' The second statement runs in the same batch and transaction, and it finds the
                ' row again by the literal key codigo.
                sql = sql + vbCrLf + " UPDATE PROVEEDOR SET VALIDEZ = @VALIDEZ WHERE CODPROVEEDOR = " & codigo & " "
                cmd.Parameters.AddWithValue("@VALIDEZ", validez)
            End If

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 0, 1, 0, codUsuario, codEmpresa, cmd)


            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProveedor")
            Catch exc As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

End Class
