' Keeps the CUENTASUCURSAL table, which links a branch and a product to five account codes that
' resolve against PLANCUENTAS, and reads those links back with their account numbers and
' descriptions. Insertar, Modificar and Eliminar follow the same sequence: open the shared
' connection through ser, start a named transaction, enlist the shared command in it, run the SQL,
' write an audit entry through auditoria with that same command, then commit, or roll back on
' error. Every one of these methods closes the connection in its Finally block. The read methods
' fill DataTables held in fields and return those same instances. All methods share one
' connection, command and SQL buffer, so an instance must not serve overlapping calls.
Imports System.Data.SqlClient
Imports Funcion
Imports SentAuditoria
Imports BD
Public Class CuentaProductoSucursal
    ''' <summary>
    ''' ser opens and closes sqlc around every method, and auditoria.InsertarTabla receives cmd so
    ''' that its audit entry runs on the same connection and transaction.
    ''' </summary>
    Private funcionGeneral As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD

    ''' <summary>
    ''' The connection, command, transaction and SQL text are reused by every method, and each call
    ''' overwrites them.
    ''' </summary>
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String

    'CODIGO
    Private dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' DsRecorrerDescripcion and CargarCuentaSucursal both return this one table. Either call
    ''' clears the rows of a table that an earlier call already returned.
    ''' </summary>
    Private dtDescripcion As New DataTable("DESCRIPCION")

    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private auxdecimal As Integer

    ''' <summary>
    ''' No connection string is set here; each method passes sqlc to ser.Abrir before using it.
    ''' </summary>
    Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    '------------------ METODOS PUBLICOS -----------------------
    Public Function Insertar(ByVal codproducto As Long, ByVal producto As String, _
                             ByVal codsucursal As String, ByVal numsucursal As String, _
                             ByVal mercaderia As String, ByVal nummercaderia As String, _
                             ByVal costo As String, ByVal numcosto As String, ByVal privado As String, _
                             ByVal numprivado As String, ByVal publico As String, ByVal numpublico As String, _
                             ByVal exenta As String, ByVal numexenta As String, ByVal dtdetalle As DataTable, ByVal codfamilia As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        ' The name given to the transaction is the one that the Catch block later passes to
        ' Rollback.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCuentaProducto")

        ' The command must be enlisted in the transaction. While the connection has an open local
        ' transaction, SqlCommand refuses to execute without it.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' An account code of "0" means no account. It becomes the marker "Null", which the
        ' parameters below turn into DBNull. For example, costo "0" stores CUENTACOSTO as NULL. A
        ' caller that passes the literal "Null" gets the same result.
        If mercaderia = "0" Then
            mercaderia = "Null"
        End If
        If costo = "0" Then
            costo = "Null"
        End If
        If privado = "0" Then
            privado = "Null"
        End If
        If publico = "0" Then
            publico = "Null"
        End If
        If exenta = "0" Then
            exenta = "Null"
        End If

        ' The command is shared, so parameters left over from any earlier call are removed first.
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@codsucursal", codsucursal)
        cmd.Parameters.AddWithValue("@codfamilia", codfamilia)
        cmd.Parameters.AddWithValue("@mercaderia", If(mercaderia = "Null", CObj(DBNull.Value), mercaderia))
        cmd.Parameters.AddWithValue("@costo", If(costo = "Null", CObj(DBNull.Value), costo))
        cmd.Parameters.AddWithValue("@privado", If(privado = "Null", CObj(DBNull.Value), privado))
        cmd.Parameters.AddWithValue("@publico", If(publico = "Null", CObj(DBNull.Value), publico))
        cmd.Parameters.AddWithValue("@exenta", If(exenta = "Null", CObj(DBNull.Value), exenta))

        Try

            sql = ""
            ' This query finds the company's products in the given family that have no row yet for
            ' this branch. codproducto is not part of the query: rows are created for the whole
            ' family, and codproducto appears only in the audit entry.
            sql = " SELECT P.CODPRODUCTO AS CODPRODUCTO, P.CODFAMILIA  " & _
            " FROM PRODUCTOS P  " & _
            " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
            " WHERE P.CODEMPRESA = " & codEmpresa & " AND P.CODFAMILIA = @codfamilia " & _
            " AND P.CODPRODUCTO  NOT IN (SELECT PP.CODPRODUCTO FROM CUENTASUCURSAL PP WHERE P.CODPRODUCTO = PP.CODPRODUCTO AND PP.CODSUCURSAL = @codsucursal) "
            cmd.CommandText = sql
            ' The reader holds the connection open, so it has to be closed before the INSERT batch
            ' can run on the same command.
            dr = cmd.ExecuteReader()
            sql = ""
            ' The loop builds one batch with an INSERT statement per product, separated by CRLF,
            ' and every statement uses the same parameters. For example, three products missing a
            ' row give three INSERTs sent in a single ExecuteNonQuery.
            While dr.Read()
                sql = sql & _
                      "INSERT INTO CUENTASUCURSAL(CODSUCURSAL,CODPRODUCTO, CUENTAMERCADERIA, CUENTACOSTO, CUENTAVENTAPRIVADO, CUENTAVENTAPUBLICO, CUENTAVENTAEXENTA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                      " VALUES(@codsucursal, " & dr("CODPRODUCTO") & " , @mercaderia, @costo, @privado ,@publico,@exenta, " & codUsuario & ", " & codEmpresa & ", GETDATE())" & vbCrLf
            End While
            dr.Close()

            ' The batch is empty when every product of the family already has a row for this
            ' branch, so no statement is sent.
            If sql <> "" Then
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            ' Parameters are cleared so that the audit call gets cmd without this method's
            ' parameters.
            cmd.Parameters.Clear()

            ' The audit runs inside the transaction, so if it fails the inserts are rolled back
            ' too. The three numeric flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in
            ' Eliminar.
            auditoria.InsertarTabla("Cuenta - Producto Sucursal", codproducto, (producto) & " Sucursal = " & numsucursal & " - " & "Cuenta Mercaderia = " & nummercaderia & " - " & _
                                    "Cuenta Costo = " & numcosto & " - " & _
                                    "Cuenta Privado = " & numprivado & " - " & _
                                    "Cuenta Publico = " & numpublico & " - " & _
                                    "Cuenta Exenta = " & numexenta, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The exception is shown to the user before the rollback is attempted.
            MsgBox(ex.ToString)
            Try
                ' The method returns False whether or not the rollback itself throws.
                myTrans.Rollback("InsertarCuentaProducto")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' This runs on every path, including the Return statements inside Try, so the
            ' connection is always handed back to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' With opcion 1, only this product's row for the branch is updated. With opcion 2, every
    ''' existing row of the family in the branch is updated and then the missing rows are inserted.
    ''' Any other value runs no data statement but still writes the audit entry, commits and returns
    ''' True.
    ''' </summary>
    Public Function Modificar(ByVal opcion As Integer, _
                              ByVal codproducto As Long, ByVal producto As String, _
                             ByVal codsucursal As String, ByVal numsucursal As String, _
                             ByVal mercaderia As String, ByVal nummercaderia As String, _
                             ByVal costo As String, ByVal numcosto As String, _
                             ByVal privado As String, ByVal numprivado As String, _
                             ByVal publico As String, ByVal numpublico As String, _
                             ByVal exenta As String, ByVal numexenta As String, _
                             ByVal dtdetalle As DataTable, _
                             ByVal codfamilia As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificaCuentaProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        If mercaderia = "0" Then
            mercaderia = "Null"
        End If
        If costo = "0" Then
            costo = "Null"
        End If
        If privado = "0" Then
            privado = "Null"
        End If
        If publico = "0" Then
            publico = "Null"
        End If
        If exenta = "0" Then
            exenta = "Null"
        End If

        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@codsucursal", codsucursal)
        cmd.Parameters.AddWithValue("@codfamilia", codfamilia)
        cmd.Parameters.AddWithValue("@mercaderia", If(mercaderia = "Null", CObj(DBNull.Value), mercaderia))
        cmd.Parameters.AddWithValue("@costo", If(costo = "Null", CObj(DBNull.Value), costo))
        cmd.Parameters.AddWithValue("@privado", If(privado = "Null", CObj(DBNull.Value), privado))
        cmd.Parameters.AddWithValue("@publico", If(publico = "Null", CObj(DBNull.Value), publico))
        cmd.Parameters.AddWithValue("@exenta", If(exenta = "Null", CObj(DBNull.Value), exenta))

        Try

            If opcion = 1 Then
                sql = ""
                ' CODSUCURSAL and CODPRODUCTO are set to the same values the WHERE clause matches,
                ' so only the five accounts, the user and the date change. If no row matches,
                ' nothing is inserted, and the method still returns True.
                sql = "UPDATE CUENTASUCURSAL " & _
    " SET CODSUCURSAL =  @codsucursal, " & _
    " CODPRODUCTO = " & codproducto & " , " & _
    "CUENTAMERCADERIA = @mercaderia, " & _
    "CUENTACOSTO = @costo, " & _
    "CUENTAVENTAPRIVADO = @privado , " & _
    "CUENTAVENTAPUBLICO = @publico, " & _
    "CUENTAVENTAEXENTA = @exenta, " & _
    " CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() " & _
    " WHERE CODPRODUCTO = " & codproducto & " " & _
    " AND CODSUCURSAL = @codsucursal AND CODEMPRESA = " & codEmpresa & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            ElseIf opcion = 2 Then
                sql = ""
                ' UPDATE ... FROM with joins limits the update to rows whose product belongs to
                ' the given family, within the branch and company.
                sql = "UPDATE CUENTASUCURSAL " & _
    " SET " & _
      "CUENTAMERCADERIA = @mercaderia, " & _
    "CUENTACOSTO = @costo, " & _
    "CUENTAVENTAPRIVADO = @privado , " & _
    "CUENTAVENTAPUBLICO = @publico, " & _
    "CUENTAVENTAEXENTA = @exenta, " & _
    " CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() " & _
    " FROM CUENTASUCURSAL CS " & _
" INNER JOIN PRODUCTOS P ON CS.CODPRODUCTO = P.CODPRODUCTO " & _
" INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
    " WHERE CS.CODSUCURSAL = @codsucursal AND F.CODFAMILIA = @codfamilia AND CS.CODEMPRESA = " & codEmpresa & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                ''---------- Primero insertarlos los producto que aun no esta en el detalle ------------
                sql = ""
                ' This is the same missing-rows query as in Insertar. It runs after the update so
                ' that newly added products receive the same accounts.
                sql = " SELECT P.CODPRODUCTO AS CODPRODUCTO, P.CODFAMILIA  " & _
                " FROM PRODUCTOS P  " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " WHERE P.CODEMPRESA = " & codEmpresa & " AND P.CODFAMILIA = @codfamilia " & _
                " AND P.CODPRODUCTO  NOT IN (SELECT PP.CODPRODUCTO FROM CUENTASUCURSAL PP WHERE P.CODPRODUCTO = PP.CODPRODUCTO AND PP.CODSUCURSAL = @codsucursal) "
                cmd.CommandText = sql
                dr = cmd.ExecuteReader()
                sql = ""
                ' The reader is closed on both branches before the shared command is used again.
                ' The INSERT batch runs only when at least one product was found, so the SQL text
                ' is never empty here.
                If dr.HasRows() Then
                    While dr.Read()
                        sql = sql & _
                              "INSERT INTO CUENTASUCURSAL(CODSUCURSAL,CODPRODUCTO, CUENTAMERCADERIA, CUENTACOSTO, CUENTAVENTAPRIVADO, CUENTAVENTAPUBLICO, CUENTAVENTAEXENTA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                              " VALUES(@codsucursal, " & dr("CODPRODUCTO") & " , @mercaderia, @costo, @privado ,@publico,@exenta, " & codUsuario & ", " & codEmpresa & ", GETDATE())" & vbCrLf
                    End While
                    dr.Close()

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                Else
                    dr.Close()
                End If
            End If
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Cuenta - Producto Sucursal", codproducto, (producto) & " Sucursal = " & numsucursal & " - " & "Cuenta Mercaderia = " & nummercaderia & " - " & _
                                    "Cuenta Costo = " & numcosto & " - " & _
                                    "Cuenta Privado = " & numprivado & " - " & _
                                    "Cuenta Publico = " & numpublico & " - " & _
                                    "Cuenta Exenta = " & numexenta, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificaCuentaProducto")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    Public Function Eliminar(ByVal opcion As Integer, ByVal codproducto As Long, ByVal producto As String, ByVal codsucursal As String, ByVal numsucursal As String, ByVal dtdetalle As DataTable, ByVal codUsuario As Long, ByVal codempresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCuentasProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@codsucursal", codsucursal)

        Try
            sql = ""

            If opcion = 1 Then
                sql = "DELETE FROM CUENTASUCURSAL WHERE CODPRODUCTO = " & codproducto & " " & _
                " AND CODSUCURSAL = @codsucursal AND CODEMPRESA = " & codempresa & " "
            Else
                sql = "DELETE FROM CUENTASUCURSAL WHERE CODPRODUCTO = " & codproducto & " AND CODEMPRESA = " & codempresa & " "
            End If

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            If opcion <> 1 Then
                ' For a deletion across all branches, the audit entry names the product with no
                ' branch number.
                auditoria.InsertarTabla("Cuentas - Producto Sucursal", (producto) & " - Todas las Cuentas ProductoSucursal", "", 0, 0, 1, codUsuario, codempresa, cmd)
            Else
                auditoria.InsertarTabla("Cuentas - Producto Sucursal", codproducto, (producto) & " Nro. Sucursal = " & numsucursal, 0, 0, 1, codUsuario, codempresa, cmd)
            End If

            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' Unlike Insertar and Modificar, no message is shown here, so the caller learns of a
            ' failure only through the False return.
            Try
                myTrans.Rollback("EliminarCuentasProducto")
            Catch ex1 As Exception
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
    ''' codigo is compared with CODEMPRESA, so the result lists the codes of all active products of
    ''' that company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Rows are cleared so that repeated calls do not pile up on the shared table. Any error is
        ' swallowed, and the table may come back empty.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & codigo & " AND PRODUCTOACTIVO = 1"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return (dtCodigo)

    End Function

    ''' <summary>
    ''' The result holds at most the rows for one product code within the company, with the barcode
    ''' and description right-trimmed.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long, ByVal codempresa As Long) As DataTable
        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODPRODUCTO, RTRIM(CODIGOBARRA) AS CODIGOBARRA, RTRIM(DESPRODUCTO) AS DESPRODUCTO FROM  PRODUCTOS " & _
        "WHERE CODPRODUCTO = " & codigo & " AND CODEMPRESA = " & codempresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return (dtDescripcion)
    End Function

    ''' <summary>
    ''' The inner joins limit results to rows whose branch and product exist. The LEFT joins keep
    ''' rows whose account is NULL or missing from PLANCUENTAS. For example, a NULL CUENTACOSTO
    ''' reads back as CUENTACOSTO 0 and NUMCUENTACOSTO ' ', and that 0 passed to Modificar as "0" is
    ''' stored again as NULL. Rows are ordered by branch number.
    ''' </summary>
    Public Function CargarCuentaSucursal(ByVal codigo_de_busqueda As Long, ByVal canDecimales As Integer, ByVal empcodigo As Long) As DataTable
        ' This method clears and refills the same table that DsRecorrerDescripcion returns.
        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = " SELECT P.CODPRODUCTO AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
" S.CODSUCURSAL AS CODSUCURSAL , RTRIM(S.NUMSUCURSAL)  AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
 " ISNULL(PC1.CODPLANCUENTA, 0) AS CUENTAMERCADERIA, " & _
  " ISNULL(RTRIM(PC1.NUMPLANCUENTA), ' ') AS NUMCUENTAMERCADERIA, " & _
  " ISNULL(RTRIM(PC1.DESPLANCUENTA), ' ') AS DESCUENTAMERCADERIA, " & _
  " ISNULL(PC2.CODPLANCUENTA, 0) AS CUENTACOSTO, " & _
  " ISNULL(RTRIM(PC2.NUMPLANCUENTA), ' ') AS NUMCUENTACOSTO, " & _
  " ISNULL(RTRIM(PC2.DESPLANCUENTA), ' ') AS DESCUENTACOSTO, " & _
  " ISNULL(PC3.CODPLANCUENTA, 0) AS CUENTAPRIVADO, " & _
  " ISNULL(RTRIM(PC3.NUMPLANCUENTA), ' ') AS NUMCUENTAPRIVADO, " & _
  " ISNULL(RTRIM(PC3.DESPLANCUENTA), ' ') AS DESCUENTAPRIVADO, " & _
  " ISNULL(PC4.CODPLANCUENTA, 0) AS CUENTAPUBLICO, " & _
  " ISNULL(RTRIM(PC4.NUMPLANCUENTA), ' ') AS NUMCUENTAPUBLICO, " & _
  " ISNULL(RTRIM(PC4.DESPLANCUENTA), ' ') AS DESCUENTAPUBLICO, " & _
  " ISNULL(PC5.CODPLANCUENTA, 0) AS CUENTAEXENTA, " & _
  " ISNULL(RTRIM(PC5.NUMPLANCUENTA), ' ') AS NUMCUENTAEXENTA, " & _
  " ISNULL(RTRIM(PC5.DESPLANCUENTA), ' ') AS DESCUENTAEXENTA " & _
" FROM CUENTASUCURSAL CS " & _
" INNER JOIN SUCURSAL S " & _
" ON CS.CODSUCURSAL = S.CODSUCURSAL " & _
" INNER JOIN PRODUCTOS P ON CS.CODPRODUCTO = P.CODPRODUCTO " & _
" LEFT OUTER JOIN PLANCUENTAS PC1 ON CS.CUENTAMERCADERIA=PC1.CODPLANCUENTA " & _
" LEFT OUTER JOIN PLANCUENTAS PC2 ON CS.CUENTACOSTO=PC2.CODPLANCUENTA " & _
" LEFT OUTER JOIN PLANCUENTAS PC3 ON CS.CUENTAVENTAPRIVADO=PC3.CODPLANCUENTA " & _
" LEFT OUTER JOIN PLANCUENTAS PC4 ON CS.CUENTAVENTAPUBLICO=PC4.CODPLANCUENTA " & _
" LEFT OUTER JOIN PLANCUENTAS PC5 ON CS.CUENTAVENTAEXENTA=PC5.CODPLANCUENTA " & _
" WHERE P.CODPRODUCTO = " & codigo_de_busqueda & " AND P.CODEMPRESA = " & empcodigo & " " & _
" ORDER BY NUMSUCURSAL "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            ' The error is shown, and the cleared table, possibly empty, is still returned.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return (dtDescripcion)
    End Function


End Class
