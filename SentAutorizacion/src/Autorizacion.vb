' Keeps one authorization row per workstation (IP, CODEMPRESA, CODSUCURSAL) in AUTORIZACION and
' moves it through a request, approve and reset cycle. Solicitud raises the SOLICITA flags and
' clears the matching AUTORIZA flags, Autorizar sets the AUTORIZA flags with the approving user
' and time, and Limpiar zeroes everything while keeping the row. DsRecorrerDescripcion and
' MaximoDescuento read the row back, and autorizaOrden updates an ORDENCOMPRA row the same way.
' Every method overwrites the shared sql and cnn fields, and each write runs inside its own
' transaction on a connection from ser.Abrir that ser.Cerrar closes.
Imports System.Globalization
Imports BD
Imports System.Data.SqlClient
Imports Funcion

Public Class Autorizacion
    ''' <summary>
    ''' Holds the SQL text currently being built. Each method resets it first, and the
    ''' multi-statement branches append to it.
    ''' </summary>
    Dim sql As String
    Dim cmd As SqlClient.SqlCommand
    Dim dr As SqlClient.SqlDataReader
    Dim dr1 As SqlClient.SqlDataReader
    Dim dr2 As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Overwritten by each method with the connection returned by ser.Abrir, and released through
    ''' ser.Cerrar when that method ends.
    ''' </summary>
    Dim cnn As SqlClient.SqlConnection
    Dim cnn2 As SqlClient.SqlConnection
    Dim ser As New BD.ABD
    Dim ser2 As New BD.ABD
    Dim max As New Funcion.Funcion
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas
    Dim codA As Long
    Dim costo_promedio As Decimal
    Dim ds As DataSet
    Dim dsdetalle As DataSet
    Dim myTrans As SqlClient.SqlTransaction
    Dim strFecha As String
    Dim formato As New Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    Dim b As DateTime

    Dim datacabecera As New DataTable
    Dim datadetalle As New DataTable

    ''' <summary>
    ''' The three Boolean flags say which checks need approval (due date, credit limit, discount).
    ''' Returns True after commit, or False after showing the error.
    ''' </summary>
    Public Function Solicitud(ByVal codigo_ip As Long, ByVal codigo_empresa As Long, _
                              ByVal codigo_sucursal As Long, ByVal codigo_cliente As Long, _
                              ByVal codigo_usuario As Long, ByVal total_factura As String, _
                              ByVal autorizavencimiento As Boolean, ByVal autorizalimite As Boolean, _
                              ByVal autorizadescuento As Boolean) As Boolean

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim cmd4 As SqlClient.SqlCommand = cnn.CreateCommand
        ' The command is bound to this transaction, so the existence check and the write share one
        ' unit of work that commits or rolls back together.
        Dim mytrans As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Autoriza")
        cmd4.Connection = cnn
        cmd4.Transaction = mytrans
        Try
            sql = ""
            ' The returned value is either the matching IP or 0. It only tells whether a row for
            ' this workstation already exists.
            Me.sql = "SELECT ISNULL(IP,0) AS EXISTE FROM AUTORIZACION WHERE IP = " & codigo_ip & " AND CODEMPRESA = " & _
            codigo_empresa & " AND CODSUCURSAL = " & codigo_sucursal & " "
            cmd4.CommandText = sql
            dr = cmd4.ExecuteReader
            Dim ibool As Integer = 0
            Try
                ' If no row matches, Read returns False and reading the column throws. The empty
                ' Catch swallows that, ibool stays 0, and the method takes the insert path.
                dr.Read()
                If dr.Item("existe") = 0 Then
                    ibool = 0
                Else
                    ibool = 1
                End If

            Catch
            Finally
                ' The reader must be closed before the same connection can run the INSERT or
                ' UPDATE.
                dr.Close()
            End Try

            ' A first request creates the row with the requested flags already set.
            If ibool = 0 Then
                sql = ""
                ' CInt(True) is -1 in VB, so the negation stores 1 for a requested flag and 0
                ' otherwise. For example, autorizalimite = True writes SOLICITALIMITE = 1. All
                ' AUTORIZA columns start at 0.
                Me.sql = "INSERT INTO AUTORIZACION(IP, CODEMPRESA, CODSUCURSAL, CODCLIENTE, " & _
                    " USUFAC, TOTALFACTURA, AUTORIZAVENCIMIENTO, AUTORIZALIMITE, SOLICITAVENCIMIENTO, " & _
                    "SOLICITALIMITE, AUTORIZADESCUENTO, SOLICITADESCUENTO, DESCUENTO, " & _
                    "TOTALDESCUENTO) " & _
                    "VALUES (" & codigo_ip & ", " & codigo_empresa & ", " & codigo_sucursal & _
                    ", " & codigo_cliente & ", " & codigo_usuario & ", @TOTALFACTURA" & _
                    ", 0, 0, " & -CInt(autorizavencimiento) & ", " & -CInt(autorizalimite) & ", 0, " & -CInt(autorizadescuento) & ", 0, 0)"
            Else
                ' Each requested flag adds its UPDATE to the batch.
                sql = ""
                ' A later request for the same workstation updates the existing row. Each
                ' requested check clears its AUTORIZA flag and raises its SOLICITA flag, so a
                ' fresh approval is needed even if one was granted earlier.
                If autorizavencimiento = True Then
                    Me.sql = "UPDATE AUTORIZACION SET CODCLIENTE = " & codigo_cliente & ", USUFAC = " & codigo_usuario & _
                    ", TOTALFACTURA = @TOTALFACTURA, AUTORIZAVENCIMIENTO = 0, " & _
                    "SOLICITAVENCIMIENTO = 1 WHERE IP = " & codigo_ip & _
                    " AND CODEMPRESA = " & codigo_empresa & " AND CODSUCURSAL = " & codigo_sucursal & " "
                End If
                If autorizalimite = True Then
                    ' The statement is appended to any earlier one, so asking for due date and
                    ' limit together sends two UPDATEs in one batch.
                    Me.sql = sql & " UPDATE AUTORIZACION SET CODCLIENTE = " & codigo_cliente & ", USUFAC = " & codigo_usuario & _
                    ", TOTALFACTURA = @TOTALFACTURA, AUTORIZALIMITE = 0, " & _
                    "SOLICITALIMITE = 1 WHERE IP = " & codigo_ip & _
                    " AND CODEMPRESA = " & codigo_empresa & " AND CODSUCURSAL = " & codigo_sucursal & " "
                End If
                If autorizadescuento = True Then
                    Me.sql = sql & " UPDATE AUTORIZACION SET CODCLIENTE = " & codigo_cliente & ", USUFAC = " & codigo_usuario & _
                    ", TOTALFACTURA = @TOTALFACTURA, autorizadescuento = 0, " & _
                    "SOLICITAdescuento = 1 WHERE IP = " & codigo_ip & _
                    " AND CODEMPRESA = " & codigo_empresa & " AND CODSUCURSAL = " & codigo_sucursal & " "
                End If
7:
            End If


            ' Whichever branch ran, the statement or batch goes out as a single command.
            cmd4.CommandText = sql
            ' One @TOTALFACTURA parameter serves every statement in the batch because they share
            ' this command. A Nothing total is sent as an empty string.
            cmd4.Parameters.AddWithValue("@TOTALFACTURA", If(total_factura, ""))
            cmd4.ExecuteNonQuery()
            mytrans.Commit()

            Return True
        Catch ex As Exception
            Try
                ' Rolls back the whole transaction named at BeginTransaction.
                mytrans.Rollback("Autoriza")
            Catch exSQL As SqlException
                ' If the rollback itself fails while the transaction still has its connection, the
                ' rollback error is shown instead of the original one.
                If mytrans.Connection Is Nothing = False Then
                    MsgBox("Error" & vbCrLf & exSQL.Message)
                    Return False
                End If
            End Try

            MsgBox("Error" & vbCrLf & ex.Message)
            Return False
        Finally
            ' Runs on every path, including after the Return statements above.
            ser.Cerrar(cnn)
        End Try
    End Function

    'MODIFICAR LA AUTORIZACION
    Public Function Autorizar(ByVal codigo_ip As Long, ByVal codigo_empresa As Long, _
                                ByVal codigo_sucursal As Long, ByVal codigo_usuario As Long, _
                                ByVal autorizavencimiento As Boolean, ByVal autorizalimite As Boolean, _
                                ByVal autorizadescuento As Boolean, ByVal descuento As String, _
                                ByVal totaldescuento As String) As Boolean

        ' Uses the local clock. The approval time is read once, and the same value goes to every
        ' statement in the batch.
        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture)

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim comando As SqlClient.SqlCommand = cnn.CreateCommand
        Dim mytrans As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Autoriza")
        comando.Connection = cnn
        comando.Transaction = mytrans
        Try
            sql = ""
            ' The three due-date/limit tests cover mutually exclusive combinations, so at most one
            ' of them sets sql. The discount test below appends to whatever they produced.
            If autorizavencimiento = True And autorizalimite = True Then
                sql = ""
                Me.sql = "UPDATE AUTORIZACION SET USUAUT = " & codigo_usuario & ", FECAUT = @FECAUT" & _
                    ", AUTORIZAVENCIMIENTO = 1, AUTORIZALIMITE = 1 WHERE IP = " & _
                    codigo_ip & " AND CODEMPRESA = " & codigo_empresa & " " & _
                    "AND CODSUCURSAL = " & codigo_sucursal & " " & vbCrLf
            End If
            If autorizavencimiento = True And autorizalimite = False Then
                sql = ""
                Me.sql = "UPDATE AUTORIZACION SET USUAUT = " & codigo_usuario & ", FECAUT = @FECAUT" & _
                    ", AUTORIZAVENCIMIENTO = 1 WHERE IP = " & _
                    codigo_ip & " AND CODEMPRESA = " & codigo_empresa & " " & _
                    "AND CODSUCURSAL = " & codigo_sucursal & " " & vbCrLf
            End If
            If autorizavencimiento = False And autorizalimite = True Then
                sql = ""
                Me.sql = "UPDATE AUTORIZACION SET USUAUT = " & codigo_usuario & ", FECAUT = @FECAUT" & _
                    ", AUTORIZALIMITE = 1 WHERE IP = " & _
                    codigo_ip & " AND CODEMPRESA = " & codigo_empresa & " " & _
                    "AND CODSUCURSAL = " & codigo_sucursal & " " & vbCrLf
            End If
            ' A discount approval records its approver in USUDESCUENTO rather than USUAUT and
            ' stores the approved TOTALDESCUENTO. MaximoDescuento later reads that amount back.
            If autorizadescuento = True Then
                Me.sql = sql & " UPDATE AUTORIZACION SET USUDESCUENTO = " & codigo_usuario & ", FECAUT = @FECAUT" & _
                    ", AUTORIZADESCUENTO = 1, TOTALDESCUENTO = @TOTALDESCUENTO WHERE IP = " & _
                    codigo_ip & " AND CODEMPRESA = " & codigo_empresa & " " & _
                    "AND CODSUCURSAL = " & codigo_sucursal & " "
                ' This parameter is added only when the discount statement is in the batch.
                ' @FECAUT, by contrast, is always added because every branch uses it.
                comando.Parameters.AddWithValue("@TOTALDESCUENTO", If(totaldescuento, ""))
            End If


            comando.CommandText = sql
            ' The date goes as text in the culture-free form yyyyMMdd HH:mm:ss, which the server
            ' reads the same under any date format.
            comando.Parameters.AddWithValue("@FECAUT", strFecha)
            comando.ExecuteNonQuery()
            mytrans.Commit()

            Return True
        Catch ex As Exception
            Try
                mytrans.Rollback("Autoriza")
            Catch exSQL As SqlException
                If mytrans.Connection Is Nothing = False Then
                    MsgBox("Error" & vbCrLf & exSQL.Message)
                    Return False
                End If
            End Try

            MsgBox("Error" & vbCrLf & ex.Message)
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns the workstation's row to a blank state but keeps it, so the next Solicitud for that
    ''' IP takes the UPDATE path instead of inserting.
    ''' </summary>
    Public Function Limpiar(ByVal codigo_ip As Long, ByVal codigo_empresa As Long, _
                            ByVal codigo_sucursal As Long, ByVal codigo_usuario As Long) As Boolean

        b = Now
        strFecha = b

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim comando As SqlClient.SqlCommand = cnn.CreateCommand
        Dim mytrans As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Autoriza")
        comando.Connection = cnn
        comando.Transaction = mytrans
        Try
            sql = ""
            ' CODCLIENTE and USUFAC become NULL, so the joins in DsRecorrerDescripcion no longer
            ' match this row until a new request fills them in.
            Me.sql = "UPDATE AUTORIZACION SET CODCLIENTE = NULL, USUFAC = NULL, " & _
                    "TOTALFACTURA = 0, AUTORIZAVENCIMIENTO = 0, AUTORIZALIMITE = 0, " & _
                    " USUDESCUENTO = NULL, USUAUT = NULL, SOLICITAVENCIMIENTO = 0, SOLICITALIMITE = 0, " & _
                    "AUTORIZADESCUENTO = 0, SOLICITADESCUENTO = 0, DESCUENTO = 0, TOTALDESCUENTO = 0" & _
                    " WHERE IP = " & codigo_ip & " AND CODEMPRESA = " & codigo_empresa & _
                    " AND CODSUCURSAL = " & codigo_sucursal & " "


            comando.CommandText = sql
            comando.ExecuteNonQuery()
            mytrans.Commit()

            Return True
        Catch ex As Exception
            Try
                mytrans.Rollback("Autoriza")
            Catch exSQL As SqlException
                If mytrans.Connection Is Nothing = False Then
                    MsgBox("Error" & vbCrLf & exSQL.Message)
                    Return False
                End If
            End Try

            MsgBox("Error" & vbCrLf & ex.Message)
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns one table describing the pending request for a workstation, with client, branch,
    ''' requesting user and PC name.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal Codigo_De_Pc As String, _
                                            ByVal Codigo_De_Empresa As Long) As DataSet

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlClient.SqlDataAdapter
        sql = ""
        ' The comma-separated FROM list with equality conditions acts as inner joins. A row comes
        ' back only when the client, user, branch and PC all exist. Right after Limpiar the table
        ' is therefore empty.
        Me.sql = "SELECT RTRIM(A.IP) as IP, RTRIM(P.NOMBRE) as NOMBREPC, " & _
                "isnull(A.CODCLIENTE,0) AS CODCLIENTE, " & _
                "RTRIM(C.APELLIDO)+', '+RTRIM(C.NOMBRE) AS CLIENTE, C.LIMCREDITO, " & _
                "isnull(A.CODSUCURSAL,0) as codsucursal, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, A.TOTALFACTURA, C.OBSERVACION, " & _
                "ISNULL(A.SOLICITAVENCIMIENTO,'') AS SOLICITAVENCIMIENTO, " & _
                "ISNULL(A.SOLICITALIMITE,'') AS SOLICITALIMITE, " & _
                "ISNULL(A.SOLICITADESCUENTO,'') AS SOLICITADESCUENTO, " & _
                "ISNULL(A.TOTALDESCUENTO,0) AS TOTALDESCUENTO, " & _
                "isnull(A.USUFAC,0) as CODUSUARIO, RTRIM(U.DESUSUARIO) AS DESUSUARIO " & _
                "FROM AUTORIZACION A, SUCURSAL S, CLIENTES C, USUARIO U, PC P  " & _
                "WHERE A.IP = @IP AND A.CodEmpresa = " & _
                Codigo_De_Empresa & " AND A.CODSUCURSAL = S.CODSUCURSAL AND A.CODCLIENTE = C.CODCLIENTE " & _
                "AND A.USUFAC = U.CODUSUARIO AND A.IP = P.IP AND P.CodEmpresa = " & _
                Codigo_De_Empresa & ""
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ' The workstation code is bound as a parameter. Company and branch values are concatenated
        ' numbers.
        da.SelectCommand.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, ""))
        ds = New DataSet
        ' Fill opens no connection of its own here, because cnn is already open from ser.Abrir.
        da.Fill(ds)

        ser.Cerrar(cnn)

        Return ds

    End Function

    ''' <summary>
    ''' Sets the state of one purchase order and records who authorized it and when. Returns False
    ''' on any error without showing a message.
    ''' </summary>
    Public Function autorizaOrden(ByVal cod_orden As Long, ByVal estado As Long, _
                                    ByVal usuCodigo As Long, ByVal fecha As String) As Boolean

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim comando As SqlClient.SqlCommand = cnn.CreateCommand
        Dim mytrans As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "presupuestoventas")
        comando.Connection = cnn
        comando.Transaction = mytrans
        Try
            sql = ""
            Me.sql = "UPDATE ORDENCOMPRA SET ESTADO = " & estado & ", FECHAAUTORI = @FECHAAUTORI, " & _
                    "USUAUTORI = " & usuCodigo & "  WHERE CODORDENCOMPRA = " & cod_orden & ""


            comando.CommandText = sql
            ' The date string is passed through unchanged, so its format must be one the server
            ' accepts for FECHAAUTORI.
            comando.Parameters.AddWithValue("@FECHAAUTORI", If(fecha, ""))
            comando.ExecuteNonQuery()
            mytrans.Commit()

            Return True
        Catch ex As Exception
            Try
                mytrans.Rollback("presupuestoventas")
            Catch exSQL As SqlException
                If mytrans.Connection Is Nothing = False Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns the discount total approved for this workstation, or 0 when TOTALDESCUENTO is NULL.
    ''' Codigo_comprobante does not enter the query.
    ''' </summary>
    Public Function MaximoDescuento(ByVal Codigo_comprobante As Long, ByVal Codigo_Ip As String, _
                ByVal Codigo_empresa As Long, ByVal Codigo_Sucursal As Long) As Decimal

        ' Replaces the shared ser instance with a new one before opening the connection.
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""
        Me.sql = "SELECT isnull(D.TOTALDESCUENTO,0) AS MAXIMO FROM AUTORIZACION D WHERE " & _
                "D.codempresa = " & Codigo_empresa & " And D.CODSUCURSAL = " & Codigo_Sucursal & " AND D.IP = @IP "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@IP", If(Codigo_Ip, ""))
            dr = cmd.ExecuteReader
            ' There is no Catch. If no row matches, Read returns False, reading the column throws,
            ' and that exception reaches the caller after the Finally block runs.
            dr.Read()
            ' The column value is converted implicitly to the Decimal return type.
            Return dr.Item("maximo")

        Finally
            dr.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

End Class
