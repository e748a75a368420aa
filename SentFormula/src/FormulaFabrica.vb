' Stores and reads production formulas in two parallel groups of SQL Server tables: the
' PRODUCCIONFORMULA group, where each formula is tied to one product, and the
' PRODUCCIONFORMULAFABRICA group, which has a description and a separate list of output products
' with yields. Each write method opens sqlc through ser, starts a named ReadCommitted transaction,
' and runs every statement through the one shared cmd, including the auditoria.InsertarTabla call.
' It then commits, or on any exception rolls back and returns False, and it releases sqlc in
' Finally. Each read method clears one of the class-level DataTables, fills it and returns that
' same instance. The connection, command, transaction, loop counter and tables are all fields, so
' calls on one instance must not overlap, and a table returned earlier is emptied by the next read
' that reuses it.
Imports System.Data.SqlClient
Public Class FormulaFabrica
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' cmd, sqlc and myTrans are shared by every method. Each call sets cmd.Connection again before
    ''' use, and each write also sets cmd.Transaction, so myTrans only ever refers to the
    ''' transaction of the latest write call.
    ''' </summary>
    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' Result tables are reused across calls. dtCodigo serves both code lists, dtDescripcion both
    ''' header reads, dtLinea both ingredient reads, dtDetalle both yield reads and dtProducto
    ''' ProductoDatos. Rows.Clear keeps the columns, so a Fill from a different query adds its new
    ''' columns beside the old ones.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtLinea As New DataTable("LINEA")
    ''' <summary>
    ''' i and cantidad are loop state kept as fields; every loop assigns them again before reading
    ''' them.
    ''' </summary>
    Dim i As Integer
    Dim cantidad As String

    ''' <summary>
    ''' Creates a fabrica formula with its output-product lines and ingredient lines in one
    ''' transaction, and returns True only after the commit. Cells in detalle and detalleProducto
    ''' must use a comma as the decimal mark. The header's rendimiento and both cotizaciones are
    ''' bound unchanged.
    ''' </summary>
    Function Insertar(ByVal desformula As String, ByVal fechaFormula As String, ByVal rendimiento As String, _
                      ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, _
                      ByVal detalleProducto As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        Dim codigoformula As Long
        ' BeginTransaction needs an open connection, so ser.Abrir has to run first. The name given
        ' to the transaction is the one that Rollback passes back below.
        ser.Abrir(sqlc)
        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarFormulaFabrica")
        cmd.Connection = sqlc
        ' While a local transaction is pending, SqlClient refuses commands on that connection that
        ' lack the transaction. Every statement below, the audit call included, goes through cmd,
        ' so both properties must be set here.
        cmd.Transaction = myTrans


        Try
            sql = ""
            'INSERCIÓN EN PRODUCCIONFORMULAFABRICA
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODFORMULA), 0) + 1 FROM PRODUCCIONFORMULAFABRICA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO PRODUCCIONFORMULAFABRICA(CODFORMULA, CODUSUARIO, CODEMPRESA, DESFORMULA, FECHAFORMULA, RENDIMIENTO, ESTADO, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                  "VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", @DESFORMULA, @FECHAFORMULA, @RENDIMIENTO, " & estado & ", GETDATE(), " & codMoneda & ", @COTIZACION1, @COTIZACION2)" & "SELECT @CODIGO AS CODFORMULA"
            ' The batch takes MAX(CODFORMULA)+1 as the new code, for example 42 when the highest
            ' is 41, or 1 on an empty table because ISNULL yields 0. UPDLOCK and HOLDLOCK hold the
            ' read range until commit, so a concurrent Insertar waits instead of taking the same
            ' code. The trailing SELECT returns the code to the reader.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If() turns a Nothing argument into an empty string, so the parameter is given a
            ' value instead of being sent without one.
            cmd.Parameters.AddWithValue("@DESFORMULA", If(desformula, ""))
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)

            ' The loop keeps the last CODFORMULA it reads. The batch produces a single row, and if
            ' no row arrives codigoformula stays 0.
            dr = cmd.ExecuteReader
            While (dr.Read() = True)
                codigoformula = dr("CODFORMULA")
            End While
            ' By default an open SqlDataReader blocks other commands on its connection, so it must
            ' be closed before the line inserts start.
            dr.Close()

            'INSERCIÓN EN PRODUCCIONFORMULAPRODUCTOFABRICA

            For i = 0 To detalleProducto.Rows.Count - 1
                ' This overwrites the rendimiento argument only after the header has used it, so
                ' only the line's yield changes. A DBNull cell fails the conversion to String, and
                ' the whole insert is rolled back.
                rendimiento = detalleProducto.Rows(i).Item("Rendimiento")
                ' The two Replace calls turn comma-decimal text into the period form that SQL
                ' Server parses. "1.234,5" first loses the grouping period and becomes "1234,5",
                ' then its comma becomes a period, giving "1234.5". A period typed as the decimal
                ' mark is dropped, so "2.5" becomes "25".
                rendimiento = rendimiento.Replace(".", "")
                rendimiento = rendimiento.Replace(",", ".")
                sql = ""
                ' LINEA is the row index plus one, so the lines are numbered 1 to n in the order
                ' of the DataTable rows.
                sql = "INSERT INTO PRODUCCIONFORMULAPRODUCTOFABRICA(CODFORMULA, LINEA, CODPRODUCTO, RENDIMIENTO) " & _
                    "VALUES (" & codigoformula & ", " & i + 1 & ", @CODPRODUCTO, @RENDIMIENTO)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalleProducto.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
                cmd.ExecuteNonQuery()
            Next i

            'INSERCIÓN DE DETALLE EN PRODUCCIONFORMULADETALLEFABRICA

            For i = 0 To detalle.Rows.Count - 1
                ' Cantidad gets the same separator conversion as the yields, for example "0,75"
                ' becomes "0.75".
                cantidad = detalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")


                sql = ""
                ' CODLINEA is numbered from 1 by row position, just as LINEA is in the product
                ' loop.
                sql = "INSERT INTO PRODUCCIONFORMULADETALLEFABRICA(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) " & _
                    "VALUES (" & codigoformula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
            Next i

            ' The audit call receives cmd with its parameters emptied but still bound to sqlc and
            ' myTrans. Whatever it runs through cmd is therefore part of this transaction.
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Fórmula de Balanceados Fabrica", codigoformula, desformula, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' The commit comes only after the audit call returns, so an exception raised there
            ' also undoes the formula rows.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The error text is shown to the user before the rollback; the caller only receives
            ' False.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarFormulaFabrica")
            Catch ex1 As Exception
                ' Whether or not the rollback itself throws, every path out of this Catch returns
                ' False.
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Finally still runs after the Return statements above, so on every path the
            ' parameters are cleared and sqlc is handed to ser.Cerrar.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Updates a PRODUCCIONFORMULA header and replaces its whole ingredient list in one
    ''' transaction. This group has no output-product table. codProducto is written to the header
    ''' and is also the value passed to the audit call.
    ''' </summary>
    Function Modificar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, _
                       ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            'UPDATE PRODUCCIONFORMULA
            sql = "UPDATE PRODUCCIONFORMULA SET CODPRODUCTO = " & codProducto & ", FECHAFORMULA = @FECHAFORMULA, " & _
                "RENDIMIENTO = @RENDIMIENTO, ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), CODMONEDA = " & codMoneda & ", COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2 WHERE CODFORMULA = " & codFormula & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.ExecuteNonQuery()

            sql = ""
            'DELETE EN PRODUCCIONFORMULADETALLE
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.ExecuteNonQuery()


            'INSERCIÓN DE DETALLE EN PRODUCCIONFORMULADETALLE
            For i = 0 To detalle.Rows.Count - 1
                ' The same comma-decimal conversion is applied: "1.000,25" becomes "1000,25" and
                ' then "1000.25".
                cantidad = detalle.Rows(i).Item("Cantidad")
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
            Next i

            cmd.Parameters.Clear()
            ' The three numeric audit arguments are 0, 1 and 0 here and in ModificarFabrica. They
            ' are 1, 0, 0 in Insertar and 0, 0, 1 in both delete methods.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
            Catch ex1 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Updates a fabrica header and replaces both of its child lists, output products first and
    ''' then ingredients. Either the header and both lists all change, or the rollback leaves
    ''' everything as it was.
    ''' </summary>
    Function ModificarFabrica(ByVal codFormula As Long, ByVal desformula As String, ByVal fechaFormula As String, ByVal rendimiento As String, _
                       ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal detalleProducto As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        ser.Abrir(sqlc)
        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans


        Try
            sql = ""
            'UPDATE PRODUCCIONFORMULAFABRICA
            sql = "UPDATE PRODUCCIONFORMULAFABRICA SET DESFORMULA = @DESFORMULA, FECHAFORMULA = @FECHAFORMULA, " & _
                "RENDIMIENTO = @RENDIMIENTO, ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), CODMONEDA = " & codMoneda & ", COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2 WHERE CODFORMULA = " & codFormula & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESFORMULA", If(desformula, ""))
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.ExecuteNonQuery()

            'DELETE EN PRODUCCIONFORMULAPRODUCTOFABRICA
            sql = ""
            ' All output-product lines are removed first, so after the loop the stored lines are
            ' exactly those in detalleProducto, with LINEA renumbered from 1.
            sql = "DELETE FROM PRODUCCIONFORMULAPRODUCTOFABRICA WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.ExecuteNonQuery()


            'INSERCION EN PRODUCCIONFORMULAPRODUCTOFABRICA
            For i = 0 To detalleProducto.Rows.Count - 1
                ' The header update has already used the argument, so reusing rendimiento here
                ' only affects the line values. For example, "12,5" becomes "12.5".
                rendimiento = detalleProducto.Rows(i).Item("Rendimiento")
                rendimiento = rendimiento.Replace(".", "")
                rendimiento = rendimiento.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULAPRODUCTOFABRICA(CODFORMULA, LINEA, CODPRODUCTO, RENDIMIENTO) " & _
                    "VALUES (" & codFormula & ", " & i + 1 & ", @CODPRODUCTO, @RENDIMIENTO)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalleProducto.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
                cmd.ExecuteNonQuery()
            Next i

            'DELETE EN PRODUCCIONFORMULADETALLEFABRICA
            sql = ""
            ' The ingredient list is replaced the same way, by deleting every line and reinserting
            ' from detalle.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLEFABRICA WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.ExecuteNonQuery()


            'INSERCIÓN DE DETALLE EN PRODUCCIONFORMULADETALLEFABRICA
            For i = 0 To detalle.Rows.Count - 1
                cantidad = detalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLEFABRICA(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) " & _
                    "VALUES (" & codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
            Next i

            cmd.Parameters.Clear()
            ' The audit call runs on the shared cmd inside the transaction, with the description
            ' rather than a product code as its third argument.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, desformula, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
            Catch ex1 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Deletes a PRODUCCIONFORMULA formula and its ingredient lines. Unlike the insert and modify
    ''' methods, it shows no message on error; the caller only gets False.
    ''' </summary>
    Function Eliminar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans


        Try

            'DELETE PRODUCCIONFORMULADETALLE
            sql = ""
            ' The ingredient lines are deleted before the header row, inside the same transaction.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'DELETE PRODUCCIONFORMULA
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'AUDITORIA
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
            Catch ex1 As Exception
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
    ''' Deletes ingredient lines, then output-product lines, then the fabrica header. A code that
    ''' matches no rows deletes nothing but still commits and writes an audit entry.
    ''' </summary>
    Function EliminarFabrica(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans


        Try
            'DELETE PRODUCCIONFORMULADETALLEFABRICA
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULADETALLEFABRICA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            'DELETE PRODUCCIONFORMULAPRODUCTOFABRICA
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULAPRODUCTOFABRICA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'DELETE PRODUCCIONFORMULAFABRICA
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULAFABRICA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'AUDITORIA
            auditoria.InsertarTabla("Fórmula de Balanceados Fabrica", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
            Catch ex1 As Exception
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
    ''' Lists, in ascending order, the formula codes whose CODEMPRESA equals codigo. Errors are
    ''' swallowed, so a failure returns the cleared table with no rows instead of throwing.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"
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
    ''' Like DsRecorrerCodigo, but it reads the fabrica header table and returns the same dtCodigo
    ''' instance, which replaces any earlier result.
    ''' </summary>
    Function DsRecorrerCodigofabrica(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULAFABRICA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"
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
    ''' Returns the header of one formula together with its product and currency. FECHA comes back
    ''' as dd/mm/yyyy text through CONVERT style 103. Because of the inner joins, a missing product
    ''' or currency row gives an empty table.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT PF.CODFORMULA, " & _
                      " PF.CODPRODUCTO, " & _
                      "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
                      " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                      " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
                      " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " & _
                      " FROM PRODUCCIONFORMULA PF INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PF.CODPRODUCTO " & _
                      " INNER JOIN MONEDA M ON M.CODMONEDA = PF.CODMONEDA " & _
                      " WHERE PF.CODFORMULA = " & codigo
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            ' Among the read methods, only this one reports errors to the user; the others return
            ' the empty table silently.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
    Function DsRecorrerDescripcionFabrica(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' DESFORMULA is returned under the alias CODIGOBARRA, the column name used by
        ' DsRecorrerDescripcion. Both queries fill dtDescripcion, and columns that only the other
        ' query returns stay DBNull in rows from this one.
        sql = " SELECT PF.CODFORMULA, " & _
                      " RTRIM(PF.DESFORMULA) AS CODIGOBARRA, " & _
                      " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
                      " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " & _
                      " FROM PRODUCCIONFORMULAFABRICA PF  " & _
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
    ''' Lists the ingredient lines of a PRODUCCIONFORMULA formula ordered by CODLINEA, each with its
    ''' product's currency, last cost and average cost. A NULL COSTOPP is returned as 0.
    ''' </summary>
    Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        ' This and DsRecorrerDetalleFabrica share dtLinea, so the header that
        ' DsRecorrerDescripcion returns is kept.
        dtLinea.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.CODLINEA, " & _
                     " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA," & _
                     " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                     " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
                     " FROM PRODUCCIONFORMULADETALLE PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
                     " WHERE PFD.CODFORMULA = " & codigo & " " & _
                     " ORDER BY PFD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtLinea)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtLinea
    End Function

    ''' <summary>
    ''' Gives the same columns and order as DsRecorrerDetalle but reads the fabrica ingredient
    ''' table, and it replaces whatever dtLinea held before.
    ''' </summary>
    Function DsRecorrerDetalleFabrica(ByVal codigo As Long) As DataTable
        dtLinea.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.CODLINEA, " & _
                     " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA," & _
                     " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                     " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
                     " FROM PRODUCCIONFORMULADETALLEFABRICA PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
                     " WHERE PFD.CODFORMULA = " & codigo & " " & _
                     " ORDER BY PFD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtLinea)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtLinea
    End Function
    ''' <summary>
    ''' Reads output-product yield lines from PRODUCCIONFORMULAPRODUCTOFABRICA, ordered by LINEA,
    ''' into dtDetalle. RENDIMIENTO comes back as stored.
    ''' </summary>
    Function DsRecorrerDetalleProductos(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.LINEA, " & _
                     " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA," & _
                     " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                     " PFD.RENDIMIENTO " & _
                     " FROM PRODUCCIONFORMULAPRODUCTOFABRICA PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
                     " WHERE PFD.CODFORMULA = " & codigo & " " & _
                     " ORDER BY PFD.LINEA"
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
    ''' Runs the same query into the same dtDetalle as DsRecorrerDetalleProductos, so either call
    ''' replaces the other's result.
    ''' </summary>
    Function DsRecorrerDetalleProductosFabrica(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.LINEA, " & _
                     " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA," & _
                     " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                     " PFD.RENDIMIENTO " & _
                     " FROM PRODUCCIONFORMULAPRODUCTOFABRICA PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
                     " WHERE PFD.CODFORMULA = " & codigo & " " & _
                     " ORDER BY PFD.LINEA"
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
    ''' Returns one product's description, currency and three cost columns, with a NULL COSTOPP
    ''' turned into 0. An unknown code, or any error, gives an empty table.
    ''' </summary>
    Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "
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
    ''' Makes codFormula the active formula of its product by setting every formula of that product
    ''' to 0 and then this one to 1, all in one transaction.
    ''' </summary>
    Function Activar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Order matters: run the other way round, the first update would undo the second. For
            ' example, with formulas 5, 7 and 9 for one product, Activar(7) sets all three to 0
            ' and then 7 to 1. An unknown code makes the subquery NULL, so neither update touches
            ' a row, yet the call still commits.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODPRODUCTO = (SELECT CODPRODUCTO FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & ")"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch ex1 As Exception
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
    ''' Sets ESTADO to 1 for this fabrica formula alone; the other fabrica formulas keep their
    ''' state.
    ''' </summary>
    Function ActivarFabrica(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULAFABRICA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The audit text is "Activar Fórmula" and the flags are 1, 0, 0, the same as Activar.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch ex1 As Exception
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
    ''' Sets ESTADO to 0 for one fabrica formula and audits it with the text "Desactivar Fórmula".
    ''' </summary>
    Function DesactivarFabrica(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULAFABRICA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch ex1 As Exception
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
    ''' Sets one PRODUCCIONFORMULA formula to 0 without activating any other, so its product can be
    ''' left with no formula whose ESTADO is 1.
    ''' </summary>
    Function Desactivar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        'COMENZAMOS LA TRANSACCION
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch ex1 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

End Class
