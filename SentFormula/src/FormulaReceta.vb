' Stores and reads production recipes: a header row in PRODUCCIONRECETA and numbered ingredient
' lines in PRODUCCIONRECETADET, joined to PRODUCTOS and MONEDA for display. Each write method
' opens the shared connection, starts a named ReadCommitted transaction on the shared command,
' runs its statements, and hands that same command to auditoria.InsertarTabla before committing.
' On any failure it rolls back and returns False. Each read method clears one of the instance's
' DataTables, fills it and returns that same object, so a later call changes what an earlier
' caller holds. ControlRecetaDet uses DsRecorrerDetalle and its errorDetalle flag to compare an
' ingredient list with existing recipes that share a recipe number.
Imports Funcion.Funcion
Imports BD.ABD
Imports SentAuditoria.Auditoria
Imports System.Data.SqlClient

Public Class FormulaReceta

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD

    ''' <summary>
    ''' Every method reuses this one connection, command and transaction field, so calls on the same
    ''' instance must not overlap.
    ''' </summary>
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String

    ''' <summary>
    ''' Each table is cleared and refilled on every call and returned by reference rather than as a
    ''' new table. dtDescripcion is filled by both DsRecorrerDescripcion and DsRecorrerDetalle.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtListaMateriaPrima As New DataTable("MateriaPrima")

    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter
    Private i As Integer
    Private cantidad As String
    ''' <summary>
    ''' Set by DsRecorrerDetalle when its query fails and read by ControlRecetaDet right after each
    ''' call.
    ''' </summary>
    Private errorDetalle As Boolean

    ''' <summary>
    ''' The connection and command are created once; every method passes the connection to ser.Abrir
    ''' before use and to ser.Cerrar afterwards.
    ''' </summary>
    Public Sub New()
        cmd = New SqlClient.SqlCommand
        sqlc = New SqlClient.SqlConnection
    End Sub

    ''' <summary>
    ''' Returns True only after the header, all detail lines and the audit row are committed
    ''' together. Exceptions from opening the connection or starting the transaction happen before
    ''' the Try and reach the caller.
    ''' </summary>
    Public Function Insertar(ByVal NroReceta As String, ByVal codProducto As Long, ByVal fechaRECETA As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal DET As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        Dim codigoReceta As Long
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarRECETA")
        Me.cmd.Connection = Me.sqlc
        Me.cmd.Transaction = Me.myTrans
        Try
            Me.sql = ""
            ' The new key is MAX+1, read under UPDLOCK and HOLDLOCK inside the transaction, so a
            ' concurrent insert waits until this one commits. On an empty table ISNULL gives 0+1 =
            ' 1; with a maximum of 41 the new key is 42. The final SELECT returns the key to the
            ' reader.
            Me.sql = "DECLARE @CODIGO AS NUMERIC(18) " + _
                   "SET @CODIGO = (SELECT ISNULL(MAX(CODRECETA), 0) + 1 FROM PRODUCCIONRECETA WITH (UPDLOCK, HOLDLOCK)) " + _
                   "INSERT INTO PRODUCCIONRECETA(CODRECETA, NUMRECETA, CODUSUARIO, CODEMPRESA, CODPRODUCTO, FECHARECETA, RENDIMIENTO, ESTADO, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) " + _
                   "VALUES(@CODIGO, @NUMRECETA, " + CStr(codUsuario) + ", " + CStr(codEmpresa) + ", " + CStr(codProducto) + ", @FECHARECETA, @RENDIMIENTO, " + CStr(estado) + ", " + "GETDATE(), " + CStr(codMoneda) + ", @COTIZACION1, @COTIZACION2)" + _
                   "SELECT @CODIGO AS CODRECETA"

            Me.cmd.CommandText = sql
            Me.cmd.Parameters.Clear()
            ' Nothing arguments are replaced by an empty string so every parameter carries a
            ' value.
            Me.cmd.Parameters.AddWithValue("@NUMRECETA", If(NroReceta, ""))
            Me.cmd.Parameters.AddWithValue("@FECHARECETA", If(fechaRECETA, ""))
            Me.cmd.Parameters.AddWithValue("@RENDIMIENTO", If(rendimiento, ""))
            Me.cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            Me.cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))

            ' Only one row is expected, and the loop keeps the last CODRECETA read. The reader
            ' must be closed before the same command runs again on this connection.
            Me.dr = Me.cmd.ExecuteReader
            Do While Me.dr.Read
                codigoReceta = Me.dr.Item("CODRECETA")
            Loop
            Me.dr.Close()
            Me.cmd.Parameters.Clear()

            ' Lines are numbered CODLINEA 1..n in DataTable order. An empty DET stores only the
            ' header.
            For Me.i = 0 To DET.Rows.Count - 1
                ' Cantidad is expected with "." as the thousands separator and "," as the decimal
                ' separator. "1.234,5" becomes "1234,5" and then "1234.5". The dots must be
                ' removed first, otherwise the converted decimal point would be stripped too. A
                ' value already written as "2.5" becomes "25".
                cantidad = CStr(DET.Rows(i).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                Me.sql = ""
                Me.sql = "INSERT INTO PRODUCCIONRECETADET(CODRECETA, CODLINEA, CODPRODUCTO, CANTIDAD) " + _
                       "VALUES (" + CStr(codigoReceta) + ", " + CStr(Me.i + 1) + ", @CODPRODUCTODET, @CANTIDAD)"
                Me.cmd.CommandText = Me.sql
                Me.cmd.Parameters.Clear()
                ' DET must have CodProducto and Cantidad columns; a missing column throws and
                ' rolls back the whole insert.
                Me.cmd.Parameters.AddWithValue("@CODPRODUCTODET", DET.Rows(Me.i).Item("CodProducto"))
                Me.cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                Me.cmd.ExecuteNonQuery()

            Next
            Me.cmd.Parameters.Clear()

            ' The audit call receives the command that carries the open transaction. Its three
            ' numeric flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            Me.auditoria.InsertarTabla("Recetas cocinados", CStr(codigoReceta), CStr(codProducto), 1, 0, 0, codUsuario, codEmpresa, CType(cmd, SqlCommand))

            Me.myTrans.Commit()
            Return True
        Catch ex As Exception
            'caso de error se deshace todo
            Try
                ' Rolls back by the name given to BeginTransaction. If the rollback itself throws,
                ' the method still returns False on every path.
                Me.myTrans.Rollback("InsertarRECETA")
            Catch ex2 As Exception
                If Not Me.myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ' Runs on success and on failure, so the connection is handed back to ser.Cerrar
            ' either way.
            Me.ser.Cerrar(Me.sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Updates the header fields except NUMRECETA and CODEMPRESA, then rewrites the whole detail.
    ''' Everything is done in one transaction, so a failed line leaves the old recipe intact.
    ''' </summary>
    Public Function Modificar(ByVal codRECETA As Long, ByVal codProducto As Long, ByVal fechaRECETA As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal DET As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarRECETA")
        Me.cmd.Connection = Me.sqlc
        Me.cmd.Transaction = Me.myTrans
        Try
            Me.sql = ""
            Me.sql = "UPDATE PRODUCCIONRECETA SET CODPRODUCTO = " + CStr(codProducto) + ", " + _
                   "FECHARECETA = @FECHARECETA, RENDIMIENTO = @RENDIMIENTO, ESTADO = " + CStr(estado) + ", " + _
                   "CODUSUARIO = " + CStr(codUsuario) + ", FECGRA = GETDATE(), CODMONEDA = " + CStr(codMoneda) + ", COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2 WHERE CODRECETA = " + CStr(codRECETA)

            Me.cmd.CommandText = sql
            Me.cmd.Parameters.Clear()
            Me.cmd.Parameters.AddWithValue("@FECHARECETA", If(fechaRECETA, ""))
            Me.cmd.Parameters.AddWithValue("@RENDIMIENTO", If(rendimiento, ""))
            Me.cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            Me.cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            Me.cmd.ExecuteNonQuery()
            Me.cmd.Parameters.Clear()

            Me.sql = ""
            ' All old lines are deleted before reinserting, so rows removed from DET disappear and
            ' CODLINEA restarts at 1.
            Me.sql = "DELETE FROM PRODUCCIONRECETADET WHERE CODRECETA = " + CStr(codRECETA)
            Me.cmd.CommandText = sql
            Me.cmd.ExecuteNonQuery()


            For Me.i = 0 To DET.Rows.Count - 1
                cantidad = CStr(DET.Rows(i).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                Me.sql = ""
                Me.sql = "INSERT INTO PRODUCCIONRECETADET(CODRECETA, CODLINEA, CODPRODUCTO, CANTIDAD) " + _
                       "VALUES (" + CStr(codRECETA) + ", " + CStr(Me.i + 1) + ", @CODPRODUCTODET, @CANTIDAD)"

                Me.cmd.CommandText = Me.sql
                Me.cmd.Parameters.Clear()
                Me.cmd.Parameters.AddWithValue("@CODPRODUCTODET", DET.Rows(Me.i).Item("CodProducto"))
                Me.cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                Me.cmd.ExecuteNonQuery()

            Next
            Me.cmd.Parameters.Clear()

            Me.auditoria.InsertarTabla("Recetas cocinados", CStr(codRECETA), CStr(codProducto), 0, 1, 0, codUsuario, codEmpresa, CType(cmd, SqlCommand))

            Me.myTrans.Commit()
            Return True

        Catch ex As Exception
            ' Unlike the other write methods, this one shows the exception text to the user before
            ' rolling back.
            MsgBox(ex.ToString)
            'caso de error se deshace todo
            Try
                Me.myTrans.Rollback("ModificarRECETA")
            Catch ex2 As Exception
                If Not Me.myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try

    End Function

    ''' <summary>
    ''' codProducto is used only for the audit row.
    ''' </summary>
    Public Function Eliminar(ByVal codRECETA As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarRECETA")
        Me.cmd.Connection = Me.sqlc
        Me.cmd.Transaction = Me.myTrans
        Try
            Me.sql = ""
            ' Detail lines are removed before the header, so no detail row is left pointing at a
            ' missing header.
            Me.sql = "DELETE FROM PRODUCCIONRECETADET WHERE CODRECETA = " + CStr(codRECETA) + " "
            Me.cmd.CommandText = sql
            Me.cmd.ExecuteNonQuery()

            Me.sql = ""
            Me.sql = "DELETE FROM PRODUCCIONRECETA WHERE CODRECETA = " + CStr(codRECETA) + " "
            Me.cmd.CommandText = sql
            Me.cmd.ExecuteNonQuery()

            Me.auditoria.InsertarTabla("Recetas cocinados", CStr(codRECETA), CStr(codProducto), 0, 0, 1, codUsuario, codEmpresa, CType(cmd, SqlCommand))

            Me.myTrans.Commit()

            Return True

        Catch ex As Exception
            'caso de error se deshace todo
            Try
                Me.myTrans.Rollback("EliminarRECETA")
            Catch ex2 As Exception
                If Not Me.myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' codigo is matched against CODEMPRESA. The method returns every recipe key of that company in
    ''' ascending order. A query error is swallowed and the cleared, possibly empty, table is
    ''' returned.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        Me.dtCodigo.Rows.Clear()
        Me.ser.Abrir(Me.sqlc)
        Me.sql = ""
        Me.sql = "SELECT CODRECETA FROM PRODUCCIONRECETA WHERE CODEMPRESA = " + CStr(codigo) + " ORDER BY CODRECETA"
        Try
            Me.cmd.Connection = sqlc
            Me.cmd.CommandText = sql
            Me.da = New SqlClient.SqlDataAdapter(cmd)
            Me.da.Fill(Me.dtCodigo)
        Catch ex As Exception

        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try

        Return Me.dtCodigo
    End Function

    ''' <summary>
    ''' Returns at most one row for the recipe key. Style 103 formats FECHA as dd/mm/yyyy. Because
    ''' of the inner joins, a recipe whose product or currency row is missing yields no rows.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        Me.dtDescripcion.Rows.Clear()
        Me.ser.Abrir(Me.sqlc)
        Me.sql = ""
        Me.sql = " SELECT LTRIM(RTRIM(PF.NUMRECETA)) AS NUMRECETA, " + _
                 " PF.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " + _
                 " RTRIM(RTRIM(P.DESPRODUCTO)) AS DESPRODUCTO, " + _
                 " CONVERT(VARCHAR(10), PF.FECHARECETA, 103) AS FECHA, " + _
                 " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " + _
                 " FROM PRODUCCIONRECETA PF INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PF.CODPRODUCTO " + _
                 " INNER JOIN MONEDA M ON M.CODMONEDA = PF.CODMONEDA " + _
                 " WHERE PF.CODRECETA = " + CStr(codigo)
        Try
            Me.cmd.Connection = sqlc
            Me.cmd.CommandText = sql
            Me.da = New SqlClient.SqlDataAdapter(cmd)
            Me.da.Fill(Me.dtDescripcion)
        Catch ex As Exception

        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try

        Return Me.dtDescripcion
    End Function

    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        ' This shares dtDescripcion with DsRecorrerDescripcion. Only rows are cleared, so columns
        ' added by that query stay in the table as empty columns.
        Me.dtDescripcion.Rows.Clear()
        ' The flag is reset before the query, so after each call it reflects that call alone.
        Me.errorDetalle = False
        Me.ser.Abrir(Me.sqlc)
        Me.sql = ""
        Me.sql = "SELECT PFD.CODLINEA, " + _
                 " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA," + _
                 " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " + _
                 " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " + _
                 " FROM PRODUCCIONRECETADET PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " + _
                 " WHERE PFD.CODRECETA = " + CStr(codigo) + " " + _
                 " ORDER BY PFD.CODLINEA"
        Try
            Me.cmd.Connection = sqlc
            Me.cmd.CommandText = sql
            Me.da = New SqlClient.SqlDataAdapter(cmd)
            Me.da.Fill(Me.dtDescripcion)
        Catch ex As Exception
            Me.errorDetalle = True
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try

        Return Me.dtDescripcion
    End Function

    ''' <summary>
    ''' Returns name, currency and cost columns for one product, with a null COSTOPP reported as 0.
    ''' Errors leave the table empty.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        Me.ser.Abrir(Me.sqlc)
        Me.dtProducto.Rows.Clear()
        Me.sql = ""
        Me.sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = " + CStr(codigoProducto) + " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(Me.dtProducto)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return Me.dtProducto
    End Function

    ''' <summary>
    ''' Sets ESTADO to 1 and audits it, passing the text "Activar Receta" where other methods pass a
    ''' product code.
    ''' </summary>
    Public Function Activar(ByVal codRECETA As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActivarRECETA")
        Me.cmd.Connection = Me.sqlc
        Me.cmd.Transaction = Me.myTrans
        Try
            Me.sql = ""
            Me.sql = "UPDATE PRODUCCIONRECETA SET ESTADO = 1 WHERE CODRECETA = " + CStr(codRECETA)
            Me.cmd.CommandText = Me.sql
            Me.cmd.ExecuteNonQuery()

            Me.auditoria.InsertarTabla("Recetas cocinados", CStr(codRECETA), "Activar Receta", 1, 0, 0, codUsuario, codEmpresa, CType(cmd, SqlCommand))

            Me.myTrans.Commit()
            Return True

        Catch ex As Exception
            'caso de error se deshace todo
            Try
                Me.myTrans.Rollback("ActivarRECETA")
            Catch ex2 As Exception
                If Not Me.myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Same as Activar but sets ESTADO to 0. It also uses the 1,0,0 audit flags.
    ''' </summary>
    Public Function Desactivar(ByVal codRECETA As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "DesactivarRECETA")
        Me.cmd.Connection = Me.sqlc
        Me.cmd.Transaction = Me.myTrans
        Try
            Me.sql = ""
            Me.sql = "UPDATE PRODUCCIONRECETA SET ESTADO = 0 WHERE CODRECETA = " + CStr(codRECETA)
            Me.cmd.CommandText = Me.sql
            Me.cmd.ExecuteNonQuery()

            Me.auditoria.InsertarTabla("Recetas cocinados", CStr(codRECETA), "Desactivar Receta", 1, 0, 0, codUsuario, codEmpresa, CType(cmd, SqlCommand))

            Me.myTrans.Commit()
            Return True

        Catch ex As Exception
            'caso de error se deshace todo
            Try
                Me.myTrans.Rollback("DesactivarRECETA")
            Catch ex2 As Exception
                If Not Me.myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Lists a recipe's ingredients in line order for display. On error the exception is shown and
    ''' the cleared table is still returned.
    ''' </summary>
    Public Function CargarDetalle(ByVal codigo As Long) As DataTable
        Me.dtListaMateriaPrima.Rows.Clear()
        Me.ser.Abrir(Me.sqlc)
        Me.sql = ""
        Me.sql = "SELECT CODRECETA AS CODIGO, RTRIM(LTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, RTRIM(LTRIM(P.DESPRODUCTO)) AS DESPRODUCTO, " + _
                 " PFD.CANTIDAD as CANTIDAD FROM PRODUCCIONRECETADET PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " + _
                 " WHERE PFD.CODRECETA = " + CStr(codigo) + " " + _
                 " ORDER BY PFD.CODLINEA"
        Try
            Me.cmd.Connection = sqlc
            Me.cmd.CommandText = sql
            Me.da = New SqlClient.SqlDataAdapter(cmd)
            Me.da.Fill(Me.dtListaMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try

        Return Me.dtListaMateriaPrima
    End Function

    ''' <summary>
    ''' Returns True when no recipe of the company with the base number, or any "/k" variant up to
    ''' the given suffix, has exactly the same products in the same order. It returns False when
    ''' such a recipe exists or when anything fails.
    ''' </summary>
    Public Function ControlRecetaDet(ByVal nroReceta As String, ByVal dtdetalle As DataTable, ByVal CodEmpresa As Integer) As Boolean
        Try
            Dim resultado As String
            Dim CodigoRecetaPrincipal As String
            Dim CodigoRecetaSecundaria As String

            Dim NumeroReceta As String
            Dim CorrealtivoReceta As String
            ' resultado is 0 while no matching recipe has been found and 1 once one matches.
            resultado = 0
            NumeroReceta = nroReceta
            CorrealtivoReceta = 0
            ' The text before the first "/" is the base number and the rest is the suffix. "120/3"
            ' gives "120" and 3. Text without "/" is used whole with suffix 0, so only the base
            ' recipe is checked.
            If nroReceta <> "" Then
                For i As Integer = 1 To nroReceta.Length
                    If Mid(nroReceta, i, 1) = "/" Then
                        NumeroReceta = Mid(nroReceta, 1, i - 1)
                        CorrealtivoReceta = Mid(nroReceta, i + 1)
                        Exit For
                    End If
                Next
            End If

            ' A result of "0" is treated as "no recipe with that number".
            CodigoRecetaPrincipal = funcion.Descripcion_Tabla("CODRECETA", "PRODUCCIONRECETA", "NUMRECETA", NumeroReceta, CodEmpresa)
            If CodigoRecetaPrincipal <> "0" Then
                Me.DsRecorrerDetalle(CodigoRecetaPrincipal)
                If Me.errorDetalle Then Return False
                ' Lists are compared only when their row counts match; otherwise resultado keeps
                ' its value. Two empty lists leave it at 0, so they never count as a match.
                If dtdetalle.Rows.Count = Me.dtDescripcion.Rows.Count Then
                    For j As Integer = 0 To dtdetalle.Rows.Count - 1
                        ' The comparison is by position, so the same products in a different order
                        ' count as different.
                        If dtdetalle.Rows(j).Item("CodProducto") <> Me.dtDescripcion.Rows(j).Item("CODPRODUCTO") Then
                            resultado = 0
                            Exit For
                        Else
                            resultado = 1
                        End If
                    Next
                End If
            End If

            If resultado = 0 Then
                ' For "120/3" this checks "120/1", "120/2" and "120/3" and stops at the first
                ' match. A non-numeric suffix throws and is caught, giving False.
                For i As Integer = 1 To CorrealtivoReceta
                    CodigoRecetaSecundaria = funcion.Descripcion_Tabla("CODRECETA", "PRODUCCIONRECETA", "NUMRECETA", NumeroReceta + "/" + CStr(i), CodEmpresa)
                    If CodigoRecetaSecundaria <> "0" Then
                        Me.DsRecorrerDetalle(CodigoRecetaSecundaria)
                        If Me.errorDetalle Then Return False
                        If dtdetalle.Rows.Count = Me.dtDescripcion.Rows.Count Then
                            For j As Integer = 0 To dtdetalle.Rows.Count - 1
                                If dtdetalle.Rows(j).Item("CodProducto") <> Me.dtDescripcion.Rows(j).Item("CODPRODUCTO") Then
                                    resultado = 0
                                    Exit For
                                Else
                                    resultado = 1
                                End If
                            Next
                        End If
                    End If
                    If resultado = 1 Then
                        Exit For
                    End If
                Next
            End If

            ' resultado 0 means no duplicate was found, so the caller gets True.
            If resultado = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
