' Records, deletes and reads customer container returns in SQL Server. insertar opens a connection
' and a named transaction, reserves the next return code and a free document number in one batch,
' inserts the header, then inserts each detail row and lowers the customer's container balance,
' writes an audit entry and commits. Eliminar reverses this: it adds the quantities back, deletes
' detail and header, audits and commits. The DsRecorrer functions fill class-level DataTables for
' browsing. Every method shares the same connection, command and adapter fields, so calls on one
' instance must not overlap.
Imports BD
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class DevolucionEnvase

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New ABD
    ''' <summary>
    ''' One connection and one command serve every method. Each method opens the connection through
    ''' ser.Abrir and closes it through ser.Cerrar in its Finally block.
    ''' </summary>
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' These tables are reused across calls. Each read method clears the rows before it refills, so
    ''' callers always get back the same object, and an earlier result is overwritten by the next
    ''' call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtDetalle As New DataTable("DETALLE")

    ''' <summary>
    ''' Returns the new CODDEVOLUCION. numDevolucion is not read here, because the number is worked
    ''' out in SQL.
    ''' </summary>
    Public Function insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numDevolucion As String, ByVal fechaDevolucion As String, ByVal detalles As DataTable, ByVal ip As String) As Long

        ser.Abrir(sqlc)
        ' The transaction is named so the Catch block can roll it back by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarDevolucion")


        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            Dim ExisteCodigo As Long, Cadena As String
            Dim I As Integer
            Dim ExisteComprobante As Integer
            Dim codnotapedido, NumeroComprobante As String
            sql = ""
            ' @CODIGO is MAX(CODDEVOLUCION)+1. @NUMORDEN starts at DETPC.ULTIMO+1 for this
            ' company, branch, IP and voucher type, or at 1 when no DETPC row exists, and the loop
            ' moves up past numbers already used for this voucher type. For example, if ULTIMO is
            ' 41 and 42 and 43 are taken, the loop tries 42, then 43, and stops at 44. The header
            ' is saved with 44, DETPC.ULTIMO becomes 44, and the final SELECT returns the code and
            ' the number.
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, " &
                  "@CODIGO AS NUMERIC(18) " &
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODDEVOLUCION), 0) + 1 FROM DEVOLUCIONENVASE) " &
                  "SET  @CONDICION = 10 " &
                  "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & codEmpresa & " " &
                  "AND D.CODSUCURSAL = " & codSucursal & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " &
                  "WHILE @CONDICION = 10 " &
                      "BEGIN " &
                           "SELECT @EXISTE=ISNULL(MAX(CODDEVOLUCION),0) FROM DEVOLUCIONENVASE " &
                           "WHERE NUMDEVOLUCION = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & " " &
                           "IF @EXISTE = 0 " &
                               "BEGIN " &
                                   "SET @NUMEROCOMPROBANTE = @NUMORDEN " &
                                   "SET @CONDICION=20 " &
                               "END " &
                           "ELSE " &
                               "BEGIN " &
                                   "SET @NUMORDEN=@NUMORDEN + 1 " &
                               "END " &
                      "END " &
                  "INSERT INTO DEVOLUCIONENVASE(CODDEVOLUCION, CODUSUARIO, CODEMPRESA, " &
                  "CODCLIENTE, CODCOMPROBANTE, NUMDEVOLUCION, FECHADEVOLUCION, FECGRA) " &
                  "VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " &
                  "" & codCliente & ", " & codComprobante & ", @NUMEROCOMPROBANTE, " &
                  "@FECHA, GETDATE()) " &
                  "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " &
                  "WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " AND CODSUCURSAL = " & codSucursal & " AND CODCOMPROBANTE = " & codComprobante & " " & vbNewLine &
                  "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Only the IP and the date go in as parameters; the date is passed as text for SQL
            ' Server to convert.
            cmd.Parameters.AddWithValue("@IP", ip)
            cmd.Parameters.AddWithValue("@FECHA", fechaDevolucion)
            ' The batch ends with a SELECT, so one row is expected. The reader has to be closed
            ' before cmd runs again on this connection.
            dr = cmd.ExecuteReader
            If dr.HasRows = True Then
                dr.Read()
                ExisteCodigo = dr.Item("CODIGO")
                NumeroComprobante = dr.Item("NUMERO")
                dr.Close()
            End If
            For I = 0 To detalles.Rows.Count - 1
                Dim Cantidad As String = CType(detalles.Rows(I)("Cantidad"), String)
                ' Quantities are read with '.' as the thousands mark and ',' as the decimal mark.
                ' For example, "1.234,5" becomes "1234,5", then "1234.5", which parses to 1234.5.
                ' Text typed as "2.5" would become 25.
                Cantidad = Cantidad.Replace(".", "")
                Cantidad = Cantidad.Replace(",", ".")
                sql = ""
                ' The detail row and the balance decrease run together in one batch. If
                ' ENVASECLIENTE has no row for this customer and container, the UPDATE changes
                ' nothing and raises no error.
                sql = "INSERT INTO DEVOLUCIONENVASEDETALLE(CODDEVOLUCION, CODENVASE, CANTIDAD) " &
                        "VALUES (" & ExisteCodigo & ", @CODENVASE, @CANTIDAD) " & vbNewLine &
                        "UPDATE ENVASECLIENTE SET CANTIDAD = CANTIDAD - @CANTIDAD " &
                        "WHERE CODCLIENTE = " & codCliente & " AND CODENVASE = @CODENVASE"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODENVASE", detalles.Rows(I)("CodEnvase"))
                cmd.Parameters.AddWithValue("@CANTIDAD", Decimal.Parse(Cantidad, Globalization.CultureInfo.InvariantCulture))
                cmd.ExecuteNonQuery()
            Next
            ' Parameters are cleared because the audit call receives cmd, which is still bound to
            ' the open transaction.
            cmd.Parameters.Clear()

            '---------- GRABAR EN AUDITORIA ---------
            auditoria.InsertarMovimiento("Devolución Envase", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa),
                                     funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ",
                                     NumeroComprobante, "", "", "", fechaDevolucion, Now.ToShortDateString, "", "", detalles.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)
            '----------------------------------------

            myTrans.Commit()

            ' The commit happens only after all rows and the audit succeed, so any exception
            ' before it undoes the header, the details and the DETPC update together.
            Return ExisteCodigo
        Catch ex As Exception
            ' On failure the full exception is shown and the named rollback is attempted. Every
            ' failure path returns False, which converts to 0 for this Long result, so callers can
            ' treat 0 as "not saved".
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarDevolucion")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return False
                End If
            End Try
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return False
        Finally
            ' Runs on every path, including the early returns in Catch.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' The caller's detalles rows decide how much goes back to ENVASECLIENTE, while the detail
    ''' delete goes by codDevolucion alone. The rows should therefore match the stored detail, for
    ''' example as read by DsRecorrerDetalle. numDevolucion and fechaDevolucion are used only for
    ''' the audit.
    ''' </summary>
    Public Function Eliminar(ByVal codDevolucion As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numDevolucion As String, ByVal fechaDevolucion As String, ByVal detalles As DataTable) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarDevolucion")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim I As Integer
            ' Balances are restored with the same quantity conversion used by insertar, before the
            ' detail rows are removed.
            For I = 0 To detalles.Rows.Count - 1
                Dim Cantidad As String = CType(detalles.Rows(I)("Cantidad"), String)
                Cantidad = Cantidad.Replace(".", "")
                Cantidad = Cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE ENVASECLIENTE SET CANTIDAD = CANTIDAD + @CANTIDAD " &
                      "WHERE CODCLIENTE = " & codCliente & " AND CODENVASE = @CODENVASE"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", Decimal.Parse(Cantidad, Globalization.CultureInfo.InvariantCulture))
                cmd.Parameters.AddWithValue("@CODENVASE", detalles.Rows(I)("CodEnvase"))
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            sql = ""
            ' Detail rows are deleted before the header so no detail is left referring to a
            ' removed return.
            sql = "DELETE FROM DEVOLUCIONENVASEDETALLE WHERE CODDEVOLUCION = " & codDevolucion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM DEVOLUCIONENVASE WHERE CODDEVOLUCION = " & codDevolucion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '---------- GRABAR EN AUDITORIA ---------
            auditoria.InsertarMovimiento("Devolución Envase", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa),
                                     funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ",
                                     numDevolucion, "", "", "", fechaDevolucion, Now.ToShortDateString, "", "", detalles.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)
            '----------------------------------------

            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' Any failure shows the exception, attempts the named rollback and returns False.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarDevolucion")
            Catch ex2 As SqlException
                MsgBox(ex2.ToString)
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
    ''' Returns every return code for the company. Errors are silently ignored, so a failure yields
    ''' an empty table.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODDEVOLUCION FROM DEVOLUCIONENVASE WHERE CODEMPRESA = " & codigo_empresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns the header with its date formatted as dd/mm/yyyy (style 103) and the customer name
    ''' as "APELLIDO NOMBRE". Because both joins are INNER, a return whose customer or voucher type
    ''' is missing yields no row. Errors are ignored.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT D.CODDEVOLUCION, D.CODCLIENTE, D.CODCOMPROBANTE, CONVERT(VARCHAR(10), " &
              "D.FECHADEVOLUCION, 103) AS FECHADEVOLUCION, D.NUMDEVOLUCION, " &
              "RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " &
              "(RTRIM(CL.APELLIDO)+' ' + RTRIM(CL.NOMBRE)) AS DESCLIENTE, " &
              "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
              "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE " &
              "FROM DEVOLUCIONENVASE D " &
              "INNER JOIN CLIENTES CL ON CL.CODCLIENTE = D.CODCLIENTE " &
              "INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = D.CODCOMPROBANTE " &
              "WHERE D.CODDEVOLUCION = " & codigo_de_busqueda & ""
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns the return's lines ordered by container code, with CANTIDAD as stored and not as
    ''' formatted text. Unlike the other read methods, errors here are shown to the user.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo_orden As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""
        sql = "SELECT DD.CODDEVOLUCION, DD.CODENVASE, DD.CANTIDAD, " &
              "RTRIM(E.NUMENVASE) AS NUMENVASE, RTRIM(E.DESENVASE) AS DESENVASE " &
              "FROM DEVOLUCIONENVASEDETALLE DD " &
              "INNER JOIN ENVASE E ON E.CODENVASE = DD.CODENVASE " &
              "WHERE DD.CODDEVOLUCION = " & codigo_orden & " " &
              "ORDER BY DD.CODENVASE"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function
End Class
