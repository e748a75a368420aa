''' <summary>
''' Saves and reads production formulas for derived products: a header row in
''' PRODUCCIONDERIVADOFORMULA plus numbered lines in PRODUCCIONDERIVADOFORMULADETALLE. Each write
''' method opens the connection through ser and runs all its statements on the shared cmd inside one
''' named transaction. It passes that same cmd to auditoria.InsertarTabla so the audit entry is part
''' of the transaction, then commits and returns True, or rolls back and returns False. The Finally
''' block closes the connection in every case. The read methods fill DataTables through a
''' SqlDataAdapter built on the same cmd. The connection, command, transaction, sql text and loop
''' counter are fields, so every call reuses and overwrites them.
''' </summary>
Public Class FormulaDerivado
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' One command object serves every statement, so each step clears its Parameters before adding
    ''' new ones; otherwise parameters from the previous statement would still be sent.
    ''' </summary>
    Dim cmd As New SqlClient.SqlCommand
    Dim sqlc As New SqlClient.SqlConnection
    Dim myTrans As SqlClient.SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' These three tables live as long as the instance. Their methods clear the rows and refill the
    ''' same object, so a table returned earlier changes on the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Loop counter kept as a field; the loops address it as Me.i.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Holds the quantity text while it is converted from the grid's format into the one sent to
    ''' the server.
    ''' </summary>
    Dim cantidad As String

    Public Function Insertar(ByVal codProducto As Int64, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Int64, ByVal codEmpresa As Int64, ByVal detalle As DataTable, ByVal codMoneda As Int64, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        Dim codigo As Int64

        ser.Abrir(sqlc)

        ' The transaction is named so the Catch block can roll it back by that same name.
        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "InsertarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' The new code is MAX + 1, worked out in the same batch as the insert, and the
            ' trailing SELECT returns it to the reader. On an empty table ISNULL gives 0, so the
            ' first formula gets code 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFORMULA), 0) + 1 FROM PRODUCCIONDERIVADOFORMULA) " & _
                    "INSERT INTO PRODUCCIONDERIVADOFORMULA(CODFORMULA, CODUSUARIO, CODEMPRESA, CODPRODUCTO, FECHAFORMULA, RENDIMIENTO, ESTADO, " & _
                    "FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codProducto & ", @FECHAFORMULA, " & _
                    "@RENDIMIENTO, " & estado & ", GETDATE(), " & codMoneda & ", @COTIZACION1, @COTIZACION2)SELECT @CODIGO AS CODFORMULA"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Date, yield and both exchange rates go in as string parameters, and the server
            ' converts them to the column types.
            cmd.Parameters.AddWithValue("@FECHAFORMULA", fechaFormula)
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            ' The batch returns a single row, and the loop keeps the CODFORMULA from the last row
            ' read.
            dr = cmd.ExecuteReader
            While dr.Read
                codigo = dr.Item("CODFORMULA")
            End While
            ' The reader must be closed before cmd can run another statement on this connection.
            dr.Close()

            For Me.i = 0 To detalle.Rows.Count - 1

                ' Example: "1.234,5" loses its thousands dots to become "1234,5", and then the
                ' comma becomes a dot, giving "1234.5". If the two replacements were swapped, the
                ' new dot would also be stripped, giving "12345".
                cantidad = detalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                ' Line numbers follow the row order of detalle, starting at 1.
                sql = "INSERT INTO PRODUCCIONDERIVADOFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & codigo & ", " & (i + 1) & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()

            Next

            ' Clears the last line's @CODPRODUCTO and @CANTIDAD so they are not carried into the
            ' audit statement.
            cmd.Parameters.Clear()
            ' The three numeric flags differ by method: Insertar passes 1,0,0, Modificar 0,1,0 and
            ' Eliminar 0,0,1.
            auditoria.InsertarTabla("Fórmula de Derivados", codigo, codProducto, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' The commit comes after the audit insert, so the header, its lines and the audit
            ' entry are stored together or not at all.
            myTrans.Commit()

            Return True

        Catch ex As Exception
            ' If the rollback itself throws, the result is still False, whether or not the
            ' transaction still has a connection.
            Try
                myTrans.Rollback("InsertarFormula")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on the success path as well, after the commit.
            ser.Cerrar(sqlc)
        End Try

    End Function

    Public Function Modificar(ByVal codFormula As Int64, ByVal codProducto As Int64, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Int64, ByVal codEmpresa As Int64, ByVal detalle As DataTable, ByVal codMoneda As Int64, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Rows are matched only by codFormula. If no row matches, the update changes nothing
            ' and the method still goes on to replace the lines and return True.
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET CODPRODUCTO = " & codProducto & ", FECHAFORMULA = @FECHAFORMULA, " & _
                  "RENDIMIENTO = @RENDIMIENTO, ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), " & _
                  "CODMONEDA = " & codMoneda & ", COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2 " & _
                  "WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAFORMULA", fechaFormula)
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.ExecuteNonQuery()

            sql = ""
            ' The lines are replaced in full: all existing lines are deleted and detalle is
            ' reinserted, renumbered from 1. An empty detalle leaves the formula with no lines.
            sql = "DELETE FROM PRODUCCIONDERIVADOFORMULADETALLE WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.ExecuteNonQuery()

            For Me.i = 0 To detalle.Rows.Count - 1

                cantidad = detalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONDERIVADOFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & codFormula & ", " & (i + 1) & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()

            Next

            cmd.Parameters.Clear()
            ' Audit flags 0,1,0 for an update.
            auditoria.InsertarTabla("Fórmula de Derivados", codFormula, codProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            ' Unlike the other write methods, this one shows the exception text to the user before
            ' rolling back.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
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

    Public Function Eliminar(ByVal codFormula As Int64, ByVal codProducto As Int64, ByVal codUsuario As Int64, ByVal codEmpresa As Int64) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Lines are removed before the header, so no detail row is left with a CODFORMULA
            ' whose header is gone.
            sql = "DELETE FROM PRODUCCIONDERIVADOFORMULADETALLE WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONDERIVADOFORMULA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Audit flags 0,0,1 for a delete.
            auditoria.InsertarTabla("Fórmula de Derivados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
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
    ''' Returns every formula code of the company given in codigo, in ascending order, as a
    ''' one-column table.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Int64) As DataTable

        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT CODFORMULA FROM PRODUCCIONDERIVADOFORMULA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            ' The Catch block is empty, so on an error the caller gets whatever rows were filled
            ' before it, with no message.
            da.Fill(dtCodigo)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo

    End Function

    ''' <summary>
    ''' Returns the header of one formula with its product and currency data. Both joins are inner,
    ''' so if the product or currency row is missing, no row comes back.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Int64) As DataTable

        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = " SELECT PF.CODFORMULA, " & _
            " PF.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
            " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
            " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
            " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " & _
            " FROM PRODUCCIONDERIVADOFORMULA PF INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PF.CODPRODUCTO " & _
            " INNER JOIN MONEDA M ON M.CODMONEDA = PF.CODMONEDA " & _
            " WHERE PF.CODFORMULA = " & codigo

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion

    End Function

    Public Function DsRecorrerDetalle(ByVal codigo As Int64) As DataTable

        ' Each call fills a new table of its own, so the table that DsRecorrerDescripcion
        ' returns keeps its rows and columns.
        Dim dtDetalle As New DataTable("DETALLE")
        ser.Abrir(sqlc)
        sql = ""

        ' Lines come back in CODLINEA order with the product's currency and last cost. A null
        ' average cost is returned as 0.
        sql = "SELECT PFD.CODLINEA, " & _
              " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
              " FROM PRODUCCIONDERIVADOFORMULADETALLE PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
              " WHERE PFD.CODFORMULA = " & codigo & _
              "  ORDER BY PFD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDetalle

    End Function

    ''' <summary>
    ''' Reads the description, currency and cost figures of one product. COSTOPP is returned as 0
    ''' when null.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Int64) As DataTable

        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtProducto)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto

    End Function

    Public Function Activar(ByVal codFormula As Int64, ByVal codUsuario As Int64, ByVal codEmpresa As Int64) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' First every formula of the same product is set to ESTADO 0, then this one is set to
            ' 1, which leaves it as the product's only active formula. Example: formulas 4 and 7
            ' both belong to product 10; activating 7 sets both to 0 and then 7 to 1. Doing the
            ' steps in the other order would turn 7 off again.
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET ESTADO = 0 WHERE CODPRODUCTO = (SELECT CODPRODUCTO FROM PRODUCCIONDERIVADOFORMULA WHERE CODFORMULA = " & codFormula & ")"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Here the text "Activar Fórmula" goes where the write methods pass codProducto, with
            ' flags 1,0,0.
            auditoria.InsertarTabla("Fórmula de Derivados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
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

    Public Function Desactivar(ByVal codFormula As Int64, ByVal codUsuario As Int64, ByVal codEmpresa As Int64) As Boolean

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Only this formula changes, so the product can end up with no active formula.
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Same audit call as Activar, with the text "Desactivar Fórmula" and flags 1,0,0.
            auditoria.InsertarTabla("Fórmula de Derivados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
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

End Class
