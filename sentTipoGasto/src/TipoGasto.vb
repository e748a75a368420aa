' Reads and writes expense types in the TIPOGASTO table and their detail rows in TIPOGASTODET,
' using a SQL Server connection obtained from BD.ABD.Abrir and released with Cerrar. Each writing
' method opens its own connection, starts a named ReadCommitted transaction, runs its statement,
' commits and returns a success value; on any exception it rolls back and returns 0 or False, and
' its Finally block closes the connection. The DsRecorrer methods fill and return a DataSet and
' close the connection, while DescripcionDet hands back an open reader. New header and detail
' codes are built as the current maximum plus one. Connection, transaction, SQL text, adapter and
' dataset live in instance fields that each call overwrites, so overlapping calls on one instance
' would share them.
Imports BD.ABD
Imports System.Data
Imports System.Data.SqlClient
Imports Funcion.Funcion
Public Class TipoGasto
    Private sql As String
    ''' <summary>
    ''' Supplies Maximo, ExistePrioridad and EstablerPrioridad, which Insertar, InsertarDet and
    ''' Modificar call before writing.
    ''' </summary>
    Private sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Only DescripcionDet uses this field; every other method declares its own local cmd, which
    ''' hides it.
    ''' </summary>
    Private cmd As System.Data.SqlClient.SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    Private myTrans As SqlTransaction
    Private strFecha As String
    Private formato As New System.Globalization.CultureInfo("es-PY", True)
    Private fecha As Date
    Private b As Date
    ''' <summary>
    ''' Returns the new CODTIPOGASTO on success and 0 on failure, so callers can test the result
    ''' against 0.
    ''' </summary>
    Public Function Insertar(ByVal NumTipoGasto As String, ByVal DesTipoGasto As String, ByVal Prioridad As Integer, ByVal CodUsuario As Int64, ByVal CodEmpresa As Int64) As Int64
        Dim objCn As New BD.ABD
        Dim cmd As SqlCommand
        cnn = New SqlConnection
        cnn = objCn.Abrir
        cmd = cnn.CreateCommand
        ' The code is read before the transaction starts. For example, if Maximo returns 7, the
        ' new row gets 8.
        Dim codTipoGasto As Int64 = sentFuncion.Maximo("CODTIPOGASTO", "TIPOGASTO") + 1

        ' Falls back to 1 only when Maximo returned -1, which makes the sum 0.
        If codTipoGasto = 0 Then codTipoGasto = 1

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoGastoInsertar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans
        ' When the new row is the priority one and the company already has a priority row,
        ' EstablerPrioridad runs first. It gets the command already bound to this transaction, and
        ' the value 0.
        If Prioridad = 1 Then
            If sentFuncion.ExistePrioridad("TIPOGASTO", "CODTIPOGASTO", CodEmpresa, "codempresa", "prioridad") = True Then
                sentFuncion.EstablerPrioridad("TIPOGASTO", CodUsuario, CodEmpresa, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", 0, cmd)
            End If
        End If

        Try
            sql = ""
            sql = "INSERT INTO TIPOGASTO (CODTIPOGASTO, NUMTIPOGASTO, DESTIPOGASTO, PRIORIDAD, CODUSUARIO, CODEMPRESA, FECGRA) " & _
            " VALUES (" & codTipoGasto & ", @NUMTIPOGASTO, @DESTIPOGASTO," & Prioridad & ", " & CodUsuario & "," & CodEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            ' A Nothing text is stored as an empty string, so the parameter always carries a
            ' value.
            cmd.Parameters.AddWithValue("@NUMTIPOGASTO", If(NumTipoGasto, ""))
            cmd.Parameters.AddWithValue("@DESTIPOGASTO", If(DesTipoGasto, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Insertar = codTipoGasto
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoGastoInsertar")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Insertar = 0
                End If
            End Try
            Insertar = 0
        Finally
            objCn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Deletes by CODTIPOGASTO alone, with no company filter. It returns True even when no row
    ''' matched, because the affected row count is not checked.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As Int64) As Boolean
        Dim objCn As New BD.ABD
        Dim cmd As SqlCommand
        cnn = New SqlConnection
        cnn = objCn.Abrir
        cmd = cnn.CreateCommand()

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoGastoEliminar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM TIPOGASTO WHERE CODTIPOGASTO = " & valor_de_la_clave_primaria & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoGastoEliminar")
            Catch ex2 As SqlException
                If myTrans.Connection Is Nothing = False Then
                    Eliminar = False
                End If
            End Try
            Eliminar = False
        Finally
            objCn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Rows are matched by NUMTIPOGASTO and company, not by CODTIPOGASTO. Every row with that
    ''' number in the company is updated, and zero matches still returns True.
    ''' </summary>
    Public Function Modificar(ByVal NumTipoGasto As String, ByVal DesTipoGasto As String, ByVal Prioridad As Integer, ByVal CodUsuario As Int64, ByVal CodEmpresa As Int64) As Boolean
        Dim objCn As New BD.ABD
        Dim cmd As SqlCommand
        cnn = New SqlConnection
        cnn = objCn.Abrir
        cmd = cnn.CreateCommand()
        b = Now
        strFecha = b

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoGastoModificar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans
        ' Same priority step as Insertar, done on the transaction-bound command before the UPDATE
        ' is set up.
        If Prioridad = 1 Then
            If sentFuncion.ExistePrioridad("TIPOGASTO", "CODTIPOGASTO", CodEmpresa, "codempresa", "prioridad") = True Then
                sentFuncion.EstablerPrioridad("TIPOGASTO", CodUsuario, CodEmpresa, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", 0, cmd)
            End If
        End If

        Try
            sql = ""
            sql = "UPDATE TIPOGASTO " & _
                  "SET DESTIPOGASTO = @DESTIPOGASTO, CODUSUARIO = " & _
                   CodUsuario & ", CODEMPRESA = " & CodEmpresa & ", " & _
                   "PRIORIDAD = " & Prioridad & ", " & _
                   "FECGRA = GETDATE () " & _
                  "WHERE NUMTIPOGASTO = @NUMTIPOGASTO " & _
                  "AND CODEMPRESA = " & CodEmpresa & ""
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESTIPOGASTO", If(DesTipoGasto, ""))
            cmd.Parameters.AddWithValue("@NUMTIPOGASTO", If(NumTipoGasto, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoGastoModificar")
            Catch ex2 As SqlException
                If myTrans.Connection Is Nothing = False Then
                    Modificar = False
                End If
            End Try
            Modificar = False
        Finally
            objCn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Returns every CODTIPOGASTO of the company in the first table of the DataSet, which Fill
    ''' names "Table". An empty result gives a table with no rows.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal CodEmpresa As Int64) As DataSet
        Dim objCn As New BD.ABD
        cnn = New SqlConnection
        cnn = objCn.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODTIPOGASTO FROM TIPOGASTO WHERE CODEMPRESA = " & CodEmpresa & "", cnn)
        ds = New DataSet
        da.Fill(ds)
        objCn.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Returns the trimmed number, description and priority of one type, filtered by both code and
    ''' company. A wrong company gives an empty table.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Int64, ByVal codigo_empresa As Int64) As DataSet
        Dim objCn As New BD.ABD
        cnn = New SqlConnection
        cnn = objCn.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(NUMTIPOGASTO) AS NUMTIPOGASTO, RTRIM(DESTIPOGASTO) AS DESTIPOGASTO, PRIORIDAD " & _
                   "FROM TIPOGASTO WHERE CODTIPOGASTO = " & codigo_de_busqueda & " AND CODEMPRESA = " & codigo_empresa & ""
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        objCn.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' On success it returns the parent CodTipoGasto that was passed in, not the new detail code.
    ''' It returns 0 on failure.
    ''' </summary>
    Public Function InsertarDet(ByVal CodTipoGasto As Int64, ByVal NumTipoGastoDet As String, ByVal DesTipoGastoDet As String, ByVal CodUsuario As Int64, ByVal CodEmpresa As Int64, ByVal CodPlanCuenta As String) As Int64
        Dim objCn As New BD.ABD
        Dim cmd As SqlCommand
        cnn = New SqlConnection
        cnn = objCn.Abrir
        cmd = cnn.CreateCommand
        Dim codTipoGastoDet As Int64 = sentFuncion.Maximo("CODTIPOGASTODET", "TIPOGASTODET") + 1

        If codTipoGastoDet = 0 Then codTipoGastoDet = 1
        ' CodPlanCuenta arrives as text. A value equal to 0 becomes the marker "NULL", which is
        ' later bound as a database NULL. Any other value is converted with CLng, so it must be
        ' numeric.
        If CodPlanCuenta = 0 Then CodPlanCuenta = "NULL"

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoGastoDetInsertar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO TIPOGASTODET (CODTIPOGASTODET, CODTIPOGASTO,  NUMTIPOGASTODET, DESTIPOGASTODET, CODUSUARIO, CODEMPRESA, FECGRA, CODPLANCUENTA) " & _
            " VALUES (" & codTipoGastoDet & ", " & CodTipoGasto & ", @NUMTIPOGASTODET, @DESTIPOGASTODET," & CodUsuario & _
            "," & CodEmpresa & ", GETDATE(), @CODPLANCUENTA)"
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NUMTIPOGASTODET", If(NumTipoGastoDet, ""))
            cmd.Parameters.AddWithValue("@DESTIPOGASTODET", If(DesTipoGastoDet, ""))
            If CodPlanCuenta = "NULL" Then
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", CLng(CodPlanCuenta))
            End If
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            InsertarDet = CodTipoGasto
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoGastoDetInsertar")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    InsertarDet = 0
                End If
            End Try
            InsertarDet = 0
        Finally
            objCn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' The detail row is identified by parent code, detail number and company together. Zero
    ''' matches still returns True.
    ''' </summary>
    Public Function EliminarDet(ByVal Codigo_de_TipoGasto As Int64, ByVal Num_De_TipoGastoDet As String, ByVal Codigo_de_Empresa As Int64) As Boolean
        Dim objCn As New BD.ABD
        Dim cmd As SqlCommand
        cnn = New SqlConnection
        cnn = objCn.Abrir
        cmd = cnn.CreateCommand()

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoGastoDetEliminar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM TIPOGASTODET WHERE CODTIPOGASTO = " & Codigo_de_TipoGasto & " AND NUMTIPOGASTODET = @NUMTIPOGASTODET" & _
                  " AND CODEMPRESA = " & Codigo_de_Empresa & ""
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NUMTIPOGASTODET", If(Num_De_TipoGastoDet, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            EliminarDet = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoGastoDetEliminar")
            Catch ex2 As SqlException
                If myTrans.Connection Is Nothing = False Then
                    EliminarDet = False
                End If
            End Try
            EliminarDet = False
        Finally
            objCn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Saves each row of Detalle, read through its "Codigo" and "Descripcion" columns, as a detail
    ''' of the given type, all inside one transaction. A failure on any row rolls back the rows
    ''' already written, so either all rows are saved or none are.
    ''' </summary>
    Public Function GrabarColumnas(ByVal Codigo_De_TipoGasto As Integer, ByVal Codigo_De_Usuario As Int64, ByVal Codigo_De_Empresa As Int64, ByVal Detalle As System.Data.DataTable) As Boolean
        Dim objcn As New BD.ABD
        cnn = New SqlConnection
        cnn = objcn.Abrir
        Dim cmd As SqlCommand
        Dim cmd2 As SqlCommand
        cmd = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarDetColumnas")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            Dim a As Integer
            For a = 0 To Detalle.Rows.Count - 1
                Dim codigo_detalle As Int64
                sql = ""
                ' Finds whether this detail number already exists in the company. cmd2 must carry
                ' myTrans, because SqlClient rejects commands without the pending transaction on a
                ' connection that has one.
                sql = "SELECT MAX(CODTIPOGASTODET) AS maximo FROM TIPOGASTODET WHERE NUMTIPOGASTODET = @NUMTIPOGASTODET AND CODEMPRESA = " & Codigo_De_Empresa & " " '-una sola vez x fila del detalle-
                cmd2 = New SqlCommand(sql, cnn, myTrans)
                ' Concatenating with "" turns a DBNull cell into an empty string instead of
                ' throwing.
                cmd2.Parameters.AddWithValue("@NUMTIPOGASTODET", "" & Detalle.Rows(a)("Codigo"))
                Try
                    dr = cmd2.ExecuteReader
                    While dr.Read
                        ' When no row matches, MAX yields NULL. Converting that DBNull to Int64
                        ' throws, and the catch below sets 0, so 0 means "not found".
                        codigo_detalle = dr("maximo")
                    End While
                Catch ex As Exception
                    codigo_detalle = 0
                Finally
                    Try
                        dr.Close()
                    Catch ex As Exception
                    End Try
                End Try
                ' cmd is reused on every pass, so earlier parameters must be removed before the
                ' same names are added again.
                cmd.Parameters.Clear()
                If codigo_detalle = 0 Then 'no existe. hacemos una insercion
                    Dim cod_det As Int64
                    ' The code is computed inside the transaction, so rows inserted earlier in
                    ' this loop count. For example, if the max is 12, the first new row gets 13
                    ' and the next gets 14.
                    cmd.CommandText = "SELECT ISNULL(MAX(CODTIPOGASTODET), 0) + 1 FROM TIPOGASTODET"
                    cod_det = cmd.ExecuteScalar()
                    sql = ""
                    sql = "INSERT INTO TIPOGASTODET(CODTIPOGASTODET, CODTIPOGASTO, NUMTIPOGASTODET, DESTIPOGASTODET, CODUSUARIO, CODEMPRESA, FECGRA) VALUES       (" & cod_det & ", " & Codigo_De_TipoGasto & ", @NUMTIPOGASTODET, @DESTIPOGASTODET, " & Codigo_De_Usuario & ", " & Codigo_De_Empresa & ", GETDATE())"
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@NUMTIPOGASTODET", "" & Detalle.Rows(a)("Codigo"))
                    cmd.Parameters.AddWithValue("@DESTIPOGASTODET", "" & Detalle.Rows(a)("Descripcion"))
                    cmd.ExecuteNonQuery()
                Else 'sino existe, actualizamos segun lo que esta en grilla para ese codigo
                    sql = ""
                    ' The update matches on detail number and parent type, while the lookup above
                    ' matched on detail number and company. A number that exists under another
                    ' type in the company therefore takes this branch, and no row is inserted.
                    sql = "UPDATE TIPOGASTODET SET DESTIPOGASTODET = @DESTIPOGASTODET, FECGRA = GETDATE(), CODUSUARIO = " & Codigo_De_Usuario & " WHERE NUMTIPOGASTODET = @NUMTIPOGASTODET AND CODTIPOGASTO = " & Codigo_De_TipoGasto & " "
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@DESTIPOGASTODET", "" & Detalle.Rows(a)("Descripcion"))
                    cmd.Parameters.AddWithValue("@NUMTIPOGASTODET", "" & Detalle.Rows(a)("Codigo"))
                    cmd.ExecuteNonQuery()
                End If
            Next
            myTrans.Commit()
            GrabarColumnas = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarDetColumnas")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    GrabarColumnas = False
                End If
            End Try
            GrabarColumnas = False
        Finally
            objcn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Keyed by detail number, company and parent type. CODEMPRESA is rewritten with the same value
    ''' used in the filter, and CodPlanCuenta is written as a number, with no NULL case.
    ''' </summary>
    Public Function ModificarDet(ByVal CodTipoGasto As Int64, ByVal NumTipoGastoDet As String, _
                                 ByVal DesTipoGastoDet As String, ByVal CodUsuario As Int64, _
                                 ByVal CodEmpresa As Int64, ByVal CodPlanCuenta As Int64) As Boolean
        Dim objCn As New BD.ABD
        Dim cmd As SqlCommand
        cnn = New SqlConnection
        cnn = objCn.Abrir
        cmd = cnn.CreateCommand()


        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoGastoDetModificar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE TIPOGASTODET " & _
                  "SET DESTIPOGASTODET = @DESTIPOGASTODET, CODUSUARIO = " & CodUsuario & ", " & _
                  "CODEMPRESA = " & CodEmpresa & ",  " & _
                  "FECGRA = GETDATE (), " & _
                  "CODPLANCUENTA = " & CodPlanCuenta & _
                  "WHERE NUMTIPOGASTODET = @NUMTIPOGASTODET " & _
                  "AND CODEMPRESA = " & CodEmpresa & " " & _
                  "AND CODTIPOGASTO = " & CodTipoGasto & ""
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESTIPOGASTODET", If(DesTipoGastoDet, ""))
            cmd.Parameters.AddWithValue("@NUMTIPOGASTODET", If(NumTipoGastoDet, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            ModificarDet = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoGastoDetModificar")
            Catch ex2 As SqlException
                If myTrans.Connection Is Nothing = False Then
                    ModificarDet = False
                End If
            End Try
            ModificarDet = False
        Finally
            objCn.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Returns the detail codes belonging to one type within one company, in the DataSet's first
    ''' table.
    ''' </summary>
    Public Function DsRecorrerCodigoDet(ByVal CodEmpresa As Int64, ByVal CodTipoGasto As Int64) As DataSet
        Dim objCn As New BD.ABD
        cnn = New SqlConnection
        cnn = objCn.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODTIPOGASTODET FROM TIPOGASTODET WHERE CODEMPRESA = " & CodEmpresa & " AND CODTIPOGASTO = " & CodTipoGasto & " ", cnn)
        ds = New DataSet
        da.Fill(ds)
        objCn.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' PREDETERMINADO is returned as 0 when the column is NULL, so readers get a number for every
    ''' row.
    ''' </summary>
    Public Function DsRecorrerDescripcionDet(ByVal codigo_de_busqueda As Int64, ByVal codigo_empresa As Int64) As DataSet
        Dim objCn As New BD.ABD
        cnn = New SqlConnection
        cnn = objCn.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(NUMTIPOGASTODET) AS NUMTIPOGASTODET, RTRIM(DESTIPOGASTODET) AS DESTIPOGASTODET, ISNULL(PREDETERMINADO, 0) AS PREDETERMINADO " & _
                   "FROM TIPOGASTODET WHERE CODTIPOGASTODET = " & codigo_de_busqueda & " AND CODEMPRESA = " & codigo_empresa & ""
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        objCn.Cerrar(cnn)
        Return ds
    End Function

    ''' <summary>
    ''' Returns an open reader on a connection this method does not close. The caller owns the
    ''' reader and must close it, which closes the connection too. A later call on the same
    ''' instance replaces the cnn and dr fields.
    ''' </summary>
    Public Function DescripcionDet(ByVal Codigo_De_TipoGasto As Int32) As SqlDataReader
        Dim objCn As New BD.ABD
        cnn = New SqlConnection
        cnn = objCn.Abrir
        sql = ""
        ' Filters only on the parent type, not on the company. PLANCUENTAS holds the account
        ' number converted with style 103 into at most 10 characters, or an empty string when the
        ' detail has no matching account.
        sql = " SELECT T.CODTIPOGASTODET," & _
              " RTRIM(T.NUMTIPOGASTODET) AS NUMTIPOGASTODET," & _
              " RTRIM(T.DESTIPOGASTODET) AS DESTIPOGASTODET, " & _
              " T.CODUSUARIO," & _
              " T.CODEMPRESA," & _
              " T.FECGRA," & _
              " ISNULL(T.PREDETERMINADO, 0) AS PREDETERMINADO, " & _
              " ISNULL((SELECT CONVERT(VARCHAR(10),P.NUMPLANCUENTA,103) FROM PLANCUENTAS P WHERE P.CODPLANCUENTA=T.CODPLANCUENTA),'') AS PLANCUENTAS " & _
              " FROM TIPOGASTODET T WHERE CODTIPOGASTO = " & Codigo_De_TipoGasto
        Try
            ' This assigns the instance field cmd, so a later call replaces it as well as cnn and
            ' dr.
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally
        End Try
    End Function

End Class
