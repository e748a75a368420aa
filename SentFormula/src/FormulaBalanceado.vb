' Stores production formulas in SQL Server: a header row in PRODUCCIONFORMULA plus numbered
' ingredient lines in PRODUCCIONFORMULADETALLE. The insert, modify, delete, activate and
' deactivate methods each open the connection and start a named ReadCommitted transaction. Inside
' it they run their statements and an audit record, then commit and return True, or roll back and
' return False. A Finally block closes the connection every time. The read methods refill one
' DataTable field per query and return that same object. All methods reuse the same command,
' connection, transaction, reader and loop fields, so calls on one instance must run one after
' another.
Imports System.Data
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports SentAuditoria
''' <summary>
''' Objeto de Datos de Fórmula
''' </summary>
''' <remarks></remarks>
Public Class FormulaBalanceado

#Region "Variables"

    Dim funcion As New Funcion.Funcion
    Dim auditoria As New Auditoria
    Dim ser As New ABD
    ''' <summary>
    ''' Each query method clears and refills one of these tables and returns the field itself. A
    ''' caller holding a table from an earlier call sees its rows replaced on the next call of the
    ''' same method.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim sql As String
    ''' <summary>
    ''' These fields are shared by every method. Each call rebinds cmd to sqlc and overwrites its
    ''' text and transaction.
    ''' </summary>
    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    Dim myTrans As SqlTransaction
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' i and cantidad hold loop state for the detail inserts in Insertar and Modificar.
    ''' </summary>
    Dim i As Int32
    Dim cantidad As String
#End Region

#Region "Métodos"

    ''' <summary>
    ''' Insertar formula
    ''' </summary>
    ''' <param name="codProducto">Código del Producto</param>
    ''' <param name="fechaFormula">Fecha del producto</param>
    ''' <param name="rendimiento">Rendimiento del producto</param>
    ''' <param name="estado">Estado del producto</param>
    ''' <param name="codUsuario">Codigo del Usuario</param>
    ''' <param name="codEmpresa">Codigo de la Empresa</param>
    ''' <param name="detalle">Datatable</param>
    ''' <returns>Retorna True o False</returns>
    ''' <remarks></remarks>
    Public Function Insertar(ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        Dim codFormula As Long
        ' Abrir sits outside the Try, so a failure to open reaches the caller as an exception
        ' instead of a False result. BeginTransaction needs the connection already open.
        ser.Abrir(sqlc)
        ' The transaction name is reused by the Rollback call below, so the header, the detail
        ' lines and the audit record commit or disappear together.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' The new code is MAX(CODFORMULA)+1, computed in the same batch. On an empty table
            ' ISNULL turns the null max into 0, giving 1. A highest code of 41 gives 42, which the
            ' trailing SELECT returns.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFORMULA), 0) + 1 FROM PRODUCCIONFORMULA) " & _
                  "INSERT INTO PRODUCCIONFORMULA(CODFORMULA, CODUSUARIO, CODEMPRESA, CODPRODUCTO, FECHAFORMULA, RENDIMIENTO, ESTADO, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                  "VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codProducto & ", @FECHAFORMULA, @RENDIMIENTO, " & estado & ", GETDATE(), " & codMoneda & ", @COTIZACION1, @COTIZACION2)" & _
                  "SELECT @CODIGO AS CODFORMULA"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If(x, "") turns a Nothing argument into an empty string, so each named parameter
            ' carries a value.
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", If(rendimiento, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            ' The batch returns a single row, so the value left after the loop is the new code.
            dr = cmd.ExecuteReader
            While dr.Read
                codFormula = CType(dr("CODFORMULA"), Long)
            End While

            ' The reader must be closed before cmd can run another statement on this connection.
            dr.Close()

            For i = 0 To detalle.Rows.Count - 1

                '' Le saco los puntos para los miles y los cambio comas por puntos para los decimales
                cantidad = CType(detalle.Rows(i).Item("Cantidad"), String)
                ' Dots are stripped before commas become dots; in the reverse order the new
                ' decimal dot would be removed too. '1.234,5' becomes '1234,5', then '1234.5'. A
                ' value already written as '2.5' becomes '25'.
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                ' CODLINEA is the row position plus one, so lines are numbered 1, 2, 3 in the
                ' DataTable's row order.
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) " & _
                      "VALUES (" & codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()

            Next

            ' Parameters are cleared so the audit call starts with an empty list. cmd still
            ' carries myTrans when it is handed to the audit call.
            cmd.Parameters.Clear()
            ' The three flags here are 1, 0, 0, against 0, 1, 0 in Modificar and 0, 0, 1 in
            ' Eliminar.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' A failed rollback is swallowed. Both paths end in False, and the original exception
            ' is not rethrown.
            Try
                myTrans.Rollback("InsertarFormula")
            Catch exRollback As Exception

                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If

            End Try

            Return False

        Finally
            ' The connection is closed on success and on failure alike.
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Modificar formula
    ''' </summary>
    ''' <param name="codFormula">Código de la fórmula</param>
    ''' <param name="codProducto">Código del Producto</param>
    ''' <param name="fechaFormula">Fecha del producto</param>
    ''' <param name="rendimiento">Rendimiento del producto</param>
    ''' <param name="estado">Estado del producto</param>
    ''' <param name="codUsuario">Codigo del Usuario</param>
    ''' <param name="codEmpresa">Codigo de la Empresa</param>
    ''' <param name="detalle">Datatable</param>
    ''' <returns>Retorna True o False</returns>
    ''' <remarks></remarks>
    Public Function Modificar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        ' This follows the same open-then-transaction order as Insertar, but the formula code
        ' comes from the caller instead of being generated.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' FECGRA is reset to server time on every modification. An unknown codFormula updates
            ' nothing, and detail rows are still inserted under that code.
            sql = "UPDATE PRODUCCIONFORMULA " & _
                  "SET CODPRODUCTO = " & codProducto & _
                  ", FECHAFORMULA = @FECHAFORMULA, RENDIMIENTO = @RENDIMIENTO" & _
                  ", ESTADO = " & estado & _
                  ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE()" & _
                  ", CODMONEDA = " & codMoneda & _
                  ", COTIZACION1 = @COTIZACION1" & _
                  ", COTIZACION2 = @COTIZACION2" & _
                  " WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", If(rendimiento, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            cmd.ExecuteNonQuery()

            sql = ""
            ' All existing lines are deleted and the DataTable's rows re-inserted. Line numbers
            ' restart at 1, and lines absent from detalle are gone after commit.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE " & _
                  "WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.ExecuteNonQuery()

            For i = 0 To detalle.Rows.Count - 1

                '' Le saco los puntos para los miles y los cambio comas por puntos para los decimales
                cantidad = CType(detalle.Rows(i).Item("Cantidad"), String)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) " & _
                      "VALUES (" & codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()

            Next

            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Only this write method shows the full exception text in a message box, which it does
            ' before rolling back.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
            Catch exRollback As Exception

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
    ''' Eliminar formula
    ''' </summary>
    ''' <param name="codFormula">Código de la fórmula</param>
    ''' <param name="codProducto">Código del Producto</param>
    ''' <param name="codUsuario">Codigo del Usuario</param>
    ''' <param name="codEmpresa">Codigo de la Empresa</param>
    ''' <returns>Retorna True o False</returns>
    ''' <remarks></remarks>
    Public Function Eliminar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Detail lines are removed before the header, inside the same transaction, so no line
            ' is left referring to a deleted formula.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE " & _
                  "WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULA " & _
                  "WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The audit row is written inside the transaction. If this call throws, the Catch
            ' rolls both deletes back.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
            Catch exRollback As Exception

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
    ''' Recorrer codigos
    ''' </summary>
    ''' <param name="codigo">Codigo de la empresa</param>
    ''' <returns>Retorna un datatable</returns>
    ''' <remarks></remarks>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Rows are cleared before the query. If it fails, the empty Catch leaves this table empty,
        ' and it is still returned.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Lists every formula code of the given company in ascending order.
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULA " & _
              "WHERE CODEMPRESA = " & codigo & " " & _
              "ORDER BY CODFORMULA "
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
    ''' Recorrer descripcion
    ''' </summary>
    ''' <param name="codigo">Codigo de la empresa</param>
    ''' <returns>Retorna ún datatable</returns>
    ''' <remarks></remarks>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        ' Cleared first, so a failed query returns an empty table rather than the previous
        ' formula's header.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Style 103 formats FECHAFORMULA as dd/mm/yyyy text. Because of the inner joins, a formula
        ' whose product or currency row is missing yields no row.
        sql = " SELECT PF.CODFORMULA, " & _
              " PF.CODPRODUCTO, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
              " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 , PF.RENDIMIENTO " & _
              " FROM PRODUCCIONFORMULA PF INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PF.CODPRODUCTO " & _
              " INNER JOIN MONEDA M ON M.CODMONEDA = PF.CODMONEDA " & _
              " WHERE PF.CODFORMULA = " & codigo
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Detalle de la formula
    ''' </summary>
    ''' <param name="codigo">Codigo de la fórmula</param>
    ''' <returns>Retorna Datatable</returns>
    ''' <remarks></remarks>
    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        ' Cleared first, so lines from a previously read formula never mix with this one's.
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' ISNULL turns a missing average cost into 0. Ordering by CODLINEA returns the lines in
        ' the order they were saved.
        sql = "SELECT PFD.CODLINEA,  PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
              " FROM PRODUCCIONFORMULADETALLE PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
              " WHERE PFD.CODFORMULA = " & codigo & " " & _
              " ORDER BY PFD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    ''' <summary>
    ''' Datos del producto
    ''' </summary>
    ''' <param name="codigoProducto">Código del Producto</param>
    ''' <returns>Retorna datatable</returns>
    ''' <remarks></remarks>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable

        ' Here the connection opens before the rows are cleared. As in the other readers, a query
        ' error is swallowed and the cleared table is returned.
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        ' A null COSTOPP comes back as 0, while COSTOANTERIOR and ULTIMOCOSTO are returned as
        ' stored.
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP " & _
              "FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProducto

    End Function

    ''' <summary>
    ''' Activar Fórmula
    ''' </summary>
    ''' <param name="codFormula">Código de la fórmula</param>
    ''' <param name="codUsuario">Código del Usuario</param>
    ''' <param name="codEmpresa">Código de la Empresa</param>
    ''' <returns>Retorna True o False</returns>
    ''' <remarks></remarks>
    Public Function Activar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Every formula of the same product is first set to 0, then this one to 1, leaving it
            ' the only active one for that product. Example: formulas 5 and 8 share a product and
            ' 5 is active. Activating 8 sets both to 0, then 8 to 1. If codFormula does not exist,
            ' neither update touches a row, yet the method commits and returns True.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODPRODUCTO = (SELECT CODPRODUCTO FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & ")"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Activar and Desactivar pass a text label where the other methods pass codProducto,
            ' with the same 1, 0, 0 flags as Insertar.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch exRollback As Exception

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
    ''' Desactivar Fórmula
    ''' </summary>
    ''' <param name="codFormula">Código de la fórmula</param>
    ''' <param name="codUsuario">Código del Usuario</param>
    ''' <param name="codEmpresa">Código de la Empresa</param>
    ''' <returns>Retorna True o False</returns>
    ''' <remarks></remarks>
    Public Function Desactivar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Only this formula is switched off. Other formulas of the same product keep their
            ' ESTADO, so the product can be left with none active.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch exRollback As Exception

                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If

            End Try

            Return False

        Finally
            ' As in the other write methods, the connection is closed whether the transaction
            ' committed or rolled back.
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

End Class
