' Maintains DETPC rows, each keyed by CODEMPRESA, CODSUCURSAL, IP and CODCOMPROBANTE, which hold a
' number range, the last number used, a printer, a stamp number, a validity date, discount values
' and an active flag. Each method opens the shared connection sqlc through ser and builds its SQL
' in the shared sql field. Numeric keys are concatenated into the SQL text, while string values go
' as parameters on the shared cmd. Writes run inside a named ReadCommitted transaction and return
' True on commit or False after rollback. The whole-row insert, update and delete also write an
' audit entry through the same command before committing. Option Strict Off lets the late-bound
' comparisons of reader values to strings, and the Object-to-Decimal returns, compile.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Globalization
Imports Funcion.Funcion
Imports SentAuditoria
Imports BD

Public Class TalsaTra

    Dim funcion As New Funcion.Funcion
    Dim Auditoria As New Auditoria
    Dim ser As New ABD

    ''' <summary>
    ''' One connection and one command serve every method. Each method rebinds cmd to sqlc and
    ''' replaces its text and parameters, so calls on one instance must not overlap.
    ''' </summary>
    Dim sqlc As New SqlConnection
    Dim cmd As New SqlCommand
    ''' <summary>
    ''' Set at the start of each write method. The name given to BeginTransaction is the same one
    ''' that method later passes to Rollback.
    ''' </summary>
    Dim myTrans As SqlTransaction

    Dim sql As String
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim ds As DataSet
    ''' <summary>
    ''' CargarDetPc hands out this table and returns the same instance on every call. Its rows are
    ''' cleared at the start of the next call, so a caller still holding an earlier result sees it
    ''' emptied.
    ''' </summary>
    Dim dt As New DataTable("Resultado")

    ''' <summary>
    ''' Adds one DETPC row. Numeric keys and range values are written into the SQL text, and IP,
    ''' printer and stamp are sent as parameters, with a null string sent as an empty one. VALIDEZ
    ''' is inserted as NULL and set afterwards only by a second statement in the same batch when
    ''' validez is not empty. A null validez compares equal to "" in Visual Basic, so it also leaves
    ''' NULL.
    ''' </summary>
    Public Function Insertar(ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Ip As String, ByVal Codigo_Comprobante As Long, ByVal Rango1 As Long, ByVal Rango2 As Long, ByVal ULTIMO As Long, ByVal Impresora As String, ByVal Codigo_Usuario As Long, ByVal timbrado As String, ByVal validez As String) As Boolean
        ser.Abrir(sqlc)
        ' The connection is opened and the transaction begun before the Try, so a failure at
        ' either step is thrown to the caller instead of becoming False.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarDetPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "INSERT INTO DETPC(CODEMPRESA,CODSUCURSAL, IP,CODCOMPROBANTE, RANGO1, RANGO2, ULTIMO, IMPRESORA,NROTIMBRADO,VALIDEZ) " & _
                  "VALUES ( " & Codigo_Empresa & ", " & Codigo_Sucursal & _
                   ", @ip" & ", " & Codigo_Comprobante & " ," & Rango1 & ", " & Rango2 & "," & ULTIMO & ",@impresora,@timbrado, NULL)"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
            cmd.Parameters.AddWithValue("@impresora", If(Impresora, ""))
            cmd.Parameters.AddWithValue("@timbrado", If(timbrado, ""))
            If (validez <> "") Then
                ' The follow-up UPDATE finds the new row by company, branch, @ip, comprobante and
                ' both range ends. Both statements share one parameter set, so @ip is bound once
                ' for both.
                sql = sql & vbCrLf & " UPDATE DETPC SET VALIDEZ = @validez WHERE CODEMPRESA = " & Codigo_Empresa & "  and CODSUCURSAL = " & Codigo_Sucursal & " and IP = @ip and CODCOMPROBANTE = " & Codigo_Comprobante & " and  RANGO1 =  " & Rango1 & " and RANGO2 = " & Rango2 & ""
                cmd.Parameters.AddWithValue("@validez", validez)
            End If
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before the audit call, so the command that reaches
            ' InsertarTabla is still bound to myTrans but no longer carries the DETPC parameters.
            cmd.Parameters.Clear()
            ' The audit text combines lookups of the branch and comprobante descriptions with the
            ' raw range values. Nothing is committed until the next line, so if the audit call
            ' throws, the insert is rolled back with it.
            Auditoria.InsertarTabla("Rango Comprobante", "Sucursal: " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", Codigo_Sucursal, Codigo_Empresa), "Ip:" & Codigo_Ip & "Comprobante: " & funcion.Descripcion_Tabla("NUMTIPOCOMPRO", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Codigo_Comprobante, Codigo_Empresa) & " Rango1: " & Rango1 & " Rango2: " & Rango2 & " Ultimo: " & ULTIMO, 1, 0, 0, Codigo_Usuario, Codigo_Empresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Whether the rollback succeeds or throws, the method ends in False.
            Try
                myTrans.Rollback("InsertarDetPc")
            Catch ex2 As Exception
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
    ''' Reports whether any DETPC row matches company, IP, branch and comprobante. The CASE runs the
    ''' same COUNT twice and turns the result into the text 'True' or 'False'. Since a count is
    ''' never negative, the &lt;= 0 branch means no rows.
    ''' </summary>
    Public Function ExisteDetPc(ByVal Codigo_Ip As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long, ByVal Codigo_Comprobante As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and codcomprobante = " & Codigo_Comprobante & ") <= 0  then 'False' when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and codcomprobante = " & Codigo_Comprobante & ") > 0  then 'True' end as Existe "
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            dr = cmd.ExecuteReader
            Try
                ' If reading throws, the error is shown and the function falls off its end, which
                ' returns False.
                dr.Read()
                ' The CASE query has no FROM of its own, so it always yields exactly one row and
                ' Read always has a row to read.
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                ' The reader is closed before the outer Finally closes the connection. If
                ' ExecuteReader itself throws, only the outer Finally runs and the exception
                ' reaches the caller.
                dr.Close()
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    
    ''' <summary>
    ''' Deletes every DETPC row for the IP, company, branch and comprobante, then audits the
    ''' deletion in the same transaction. Rango1, Rango2 and Ultimo are strings used only in the
    ''' audit text, so they do not narrow the DELETE.
    ''' </summary>
    Public Function Eliminar(ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Ip As String, ByVal Codigo_Comprobante As Long, ByVal Rango1 As String, ByVal Rango2 As String, ByVal Ultimo As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarDetPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM DETPC WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " AND CODCOMPROBANTE = " & Codigo_Comprobante & ""
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The branch and comprobante descriptions are looked up by key, so they do not depend
            ' on the rows just deleted.
            Auditoria.InsertarTabla("Rango Comprobante", "Sucursal: " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", Codigo_Sucursal, Codigo_Empresa), "Ip:" & Codigo_Ip & " Comprobante: " & funcion.Descripcion_Tabla("NUMTIPOCOMPRO", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Codigo_Comprobante, Codigo_Empresa) & " Rango1: " & Rango1 & " Rango2: " & Rango2 & " Ultimo: " & Ultimo, 0, 0, 1, Codigo_Usuario, Codigo_Empresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarDetPc")
            Catch ex2 As Exception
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
    ''' Overwrites range, last number, printer, stamp and validity on every row matching IP,
    ''' company, branch and comprobante, then audits. Unlike Insertar, VALIDEZ is always sent as a
    ''' parameter, with a null string sent as empty. On failure the exception text is shown before
    ''' the rollback.
    ''' </summary>
    Public Function Modificar(ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Ip As String, ByVal Codigo_Comprobante As Long, ByVal Rango1 As Long, ByVal Rango2 As Long, ByVal ultimo As Long, ByVal Impresora As String, ByVal Codigo_Usuario As Long, ByVal TIMBRADO As String, ByVal VALIDEZ As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE DETPC SET RANGO1 = " & Rango1 & ", RANGO2 = " & Rango2 & ",ULTIMO = " & ultimo & ", IMPRESORA = @impresora, NROTIMBRADO = @timbrado, VALIDEZ = @validez WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " AND CODCOMPROBANTE = " & Codigo_Comprobante & ""
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@impresora", If(Impresora, ""))
            cmd.Parameters.AddWithValue("@timbrado", If(TIMBRADO, ""))
            cmd.Parameters.AddWithValue("@validez", If(VALIDEZ, ""))
            cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            Auditoria.InsertarTabla("Rango Comprobante", "Sucursal: " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", Codigo_Sucursal, Codigo_Empresa), "Ip:" & Codigo_Ip & "Comprobante: " & funcion.Descripcion_Tabla("NUMTIPOCOMPRO", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Codigo_Comprobante, Codigo_Empresa) & " Rango1: " & Rango1 & " Rango2: " & Rango2 & " Ultimo: " & ultimo, 0, 1, 0, Codigo_Usuario, Codigo_Empresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarPc")
            Catch ex2 As Exception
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
    ''' Lists one IP's DETPC rows in a branch, joined to TIPOCOMPROBANTE, so rows whose comprobante
    ''' has no match there are left out. Text columns are right-trimmed and a missing NROTIMBRADO
    ''' becomes ''. VALIDEZ is formatted with style 103 as dd/mm/yyyy, or '' when null.
    ''' </summary>
    Public Function CargarDetPc(ByVal Codigo_empresa As Long, ByVal Codigo_Ip As String, ByVal Codigo_Sucursal As Long) As DataTable
        ' Only rows are cleared. The columns built by the first Fill stay, and later fills add
        ' rows into them.
        dt.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT ISNULL(D.CODCOMPROBANTE,0) AS CODCOMPROBANTE," & _
             " RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO," & _
             " RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE," & _
             " RTRIM(D.IMPRESORA) AS IMPRESORA," & _
             " D.RANGO1, D.RANGO2, D.ULTIMO, D.CODSUCURSAL, D.IP, isnull(NROTIMBRADO,'') as NROTIMBRADO, isnull((CONVERT(VARCHAR(10),VALIDEZ,103)),'')AS VALIDEZ" & _
             " FROM DETPC D" & _
             " INNER JOIN TIPOCOMPROBANTE T" & _
             " ON D.CODCOMPROBANTE = T.CODCOMPROBANTE WHERE D.CODEMPRESA = " & Codigo_empresa & " AND D.CODSUCURSAL = " & Codigo_Sucursal & "  AND D.IP = @ip"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' A failed fill is shown, and the table is returned empty or partly filled.
            da.Fill(dt)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Returns an open reader over ULTIMO (0 when null) and trimmed IMPRESORA for one IP, branch
    ''' and comprobante. When no DETPC row matches, zero rows come back, so the caller must check
    ''' the result of Read.
    ''' </summary>
    Public Function Ultimo(ByVal Codigo_comprobante As Long, ByVal Codigo_Ip As String, ByVal Codigo_empresa As Long, ByVal Codigo_Sucursal As Long) As SqlDataReader
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT ISNULL(D.ULTIMO,0) AS ULTIMO," & _
             " ISNULL(RTRIM(D.IMPRESORA),'') AS IMPRESORA" & _
             " FROM DETPC D WHERE D.CODEMPRESA = " & Codigo_empresa & _
             " AND D.CODSUCURSAL = " & Codigo_Sucursal & _
             " AND D.IP = @ip AND D.CODCOMPROBANTE = " & Codigo_comprobante & ""
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' The Finally is empty and ser.Cerrar is never called here, so both the reader and
            ' sqlc are still open when the reader is returned, and the caller reads and closes the
            ' reader.
            Return dr
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sets only ULTIMO on the matching rows, with no audit entry. It returns True even when no row
    ''' matched, because the row count from ExecuteNonQuery is not checked.
    ''' </summary>
    Public Function ModificarUltimo(ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Ip As String, ByVal Codigo_Comprobante As Long, ByVal ultimo As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarUltimoPc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE DETPC SET ULTIMO = " & ultimo & " WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " AND CODCOMPROBANTE = " & Codigo_Comprobante & ""
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarUltimoPc")
            Catch ex2 As Exception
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
    ''' Stores the discount, total discount and the user who set them on the matching rows. Both
    ''' amounts arrive as text and are parsed with the invariant culture and NumberStyles.Float. For
    ''' example, "12.5" gives 12.5 and "1e2" gives 100. "12,5" or Nothing throws, and the exception
    ''' is then rolled back and returned as False.
    ''' </summary>
    Public Function ModificarDescuento(ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Ip As String, ByVal Codigo_Comprobante As Long, ByVal descuento As String, ByVal totaldescuento As String, ByVal Codigo_Usuario As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarDescuento")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE DETPC SET DESCUENTO = @descuento, TOTALDESCUENTO = @totaldescuento, USUDESCUENTO =  " & Codigo_Usuario & " WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " AND CODCOMPROBANTE = " & Codigo_Comprobante & ""
            cmd.Parameters.Clear()
            ' Parsing happens inside the Try after the transaction has begun, so bad text is
            ' rolled back rather than thrown to the caller.
            cmd.Parameters.AddWithValue("@descuento", Decimal.Parse(descuento, NumberStyles.Float, CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@totaldescuento", Decimal.Parse(totaldescuento, NumberStyles.Float, CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarDescuento")
            Catch ex2 As Exception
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
    ''' Follows the same CASE pattern as ExisteDetPc but counts only rows with activo=1 for the
    ''' given comprobante.
    ''' </summary>
    Public Function ActivoDetPc(ByVal Codigo_Ip As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long, ByVal Codigo_Comprobante As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and codcomprobante = " & Codigo_Comprobante & " and activo=1) <= 0  then 'False' when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and codcomprobante = " & Codigo_Comprobante & " and activo=1) > 0  then 'True' end as Existe "
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                dr.Close()
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Drops the comprobante filter and returns True when any active row exists for the IP in that
    ''' branch and company. It runs the same query as ActivoPc.
    ''' </summary>
    Public Function ActivoDetPc_sincomprobante(ByVal Codigo_Ip As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and activo=1) <= 0  then 'False' when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and activo=1) > 0  then 'True' end as Existe "
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                dr.Close()
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' activo 0 clears the flag and also resets DESCUENTO and TOTALDESCUENTO to 0 and USUDESCUENTO
    ''' to NULL, while activo 1 only sets the flag. A Codigo_Comprobante of 0 or less widens either
    ''' update to every comprobante of the IP in that branch. For example, activo 0 with comprobante
    ''' 0 deactivates and clears the discount on all of that IP's rows in the branch.
    ''' </summary>
    Public Function ModificarActivoDetpc(ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Ip As String, ByVal Codigo_Comprobante As Long, ByVal Codigo_Usuario As Long, ByVal activo As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarActivoDetpc")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Select Case activo
                Case 0
                    sql = ""
                    If Codigo_Comprobante > 0 Then
                        sql = "UPDATE DETPC SET ACTIVO = " & activo & ", DESCUENTO = 0, TOTALDESCUENTO = 0, USUDESCUENTO = NULL WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " AND CODCOMPROBANTE = " & Codigo_Comprobante & ""
                    Else
                        sql = "UPDATE DETPC SET ACTIVO = " & activo & ", DESCUENTO = 0, TOTALDESCUENTO = 0, USUDESCUENTO = NULL WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " "
                    End If
                Case 1
                    sql = ""
                    If Codigo_Comprobante > 0 Then
                        sql = "UPDATE DETPC SET ACTIVO = " & activo & " WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " AND CODCOMPROBANTE = " & Codigo_Comprobante & ""
                    Else
                        sql = "UPDATE DETPC SET ACTIVO = " & activo & " WHERE IP = @ip AND CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal & " "
                    End If
            End Select

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarActivoDetpc")
            Catch ex2 As Exception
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
    ''' True when at least one active DETPC row exists for the IP, branch and company, whatever the
    ''' comprobante.
    ''' </summary>
    Public Function ActivoPc(ByVal Codigo_Ip As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and activo=1) <= 0  then 'False' when (SELECT count(*) as cantidad FROM DETPC where codempresa = " & Codigo_Empresa & " and ip = @ip and codsucursal = " & Codigo_Sucursal & " and activo=1) > 0  then 'True' end as Existe "
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                dr.Close()
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Reads TOTALDESCUENTO for one row, with NULL read as 0. If no row matches, Read returns False
    ''' and reading the column throws. The Finally still closes the reader and the connection, and
    ''' the exception reaches the caller.
    ''' </summary>
    Public Function MaximoDescuento(ByVal Codigo_comprobante As Long, ByVal Codigo_Ip As String, ByVal Codigo_empresa As Long, ByVal Codigo_Sucursal As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT ISNULL(D.TOTALDESCUENTO,0) AS MAXIMO" & _
           " FROM DETPC D WHERE D.CODEMPRESA = " & Codigo_empresa & _
           " AND D.CODSUCURSAL = " & Codigo_Sucursal & _
           " AND D.IP = @ip AND D.CODCOMPROBANTE = " & Codigo_comprobante & ""
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            dr = cmd.ExecuteReader
            dr.Read()
            ' The return value is read from the reader before the Finally closes it.
            Return dr.Item("maximo")
        Finally
            dr.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Works like MaximoDescuento but reads TOTALCOMISION. A missing row throws to the caller after
    ''' the reader and connection are closed.
    ''' </summary>
    Public Function MaximaComision(ByVal Codigo_comprobante As Long, ByVal Codigo_Ip As String, ByVal Codigo_empresa As Long, ByVal Codigo_Sucursal As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT isnull(D.TOTALCOMISION,0) AS MAXIMO" & _
           " FROM DETPC D WHERE D.codempresa = " & Codigo_empresa & _
           " And D.CODSUCURSAL = " & Codigo_Sucursal & _
           " AND D.IP = @ip AND D.CODCOMPROBANTE = " & Codigo_comprobante & ""
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ip", If(Codigo_Ip, ""))
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            dr = cmd.ExecuteReader
            dr.Read()
            Return dr.Item("maximo")
        Finally
            dr.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function
End Class
