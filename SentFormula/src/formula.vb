' Stores and reads production recipes on SQL Server, each made of a header row in
' PRODUCCIONFORMULA (finished product, date, company) and numbered ingredient lines in
' PRODUCCIONFORMULADETALLE. Insertar, Modificar and Eliminar each open a connection through ser,
' run all their statements in one ReadCommitted transaction and report the outcome as a Boolean
' instead of throwing. The Ds methods fill a DataSet and close the connection before returning.
' The dr methods return an open reader that releases its connection only when the caller closes
' it. Connection, transaction, command and quantity live in instance fields that every call
' overwrites, so overlapping calls on one instance share them.
Imports System.Data.SqlClient

Public Class formula

    Private sql As String
    Private ser As New BD.ABD
    Private sentFuncion As New Funcion.Funcion

    Private cmd As SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    Private myTrans As SqlTransaction

    ''' <summary>
    ''' Holds the quantity text of the row being written by Insertar or Modificar; it is overwritten
    ''' for every detail row.
    ''' </summary>
    Private cantidad As String

    Private CodFamilia As String

    ''' <summary>
    ''' Writes the header and then one detail row per row of detalles, all in one transaction. It
    ''' returns True only after the commit. Any exception rolls everything back and yields False.
    ''' </summary>
    Public Function Insertar(ByVal CODPRODUCTO As String, ByVal FECHA As String, ByVal CODUSUARIO As Long, ByVal CODEMPRESA As Long, ByVal detalles As DataTable) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim iCmd As SqlCommand = cnn.CreateCommand
        Dim cuenta As Integer = 0
        myTrans = Nothing

        Try
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarFórmula")

            iCmd.Connection = cnn
            iCmd.Transaction = myTrans

            ' The new code is whatever sentFuncion.MaximoBloqueado returns for CODFORMULA, read
            ' through the open transaction, plus one: if it returns 41, the recipe gets 42.
            Dim CODFORMULA As Long = sentFuncion.MaximoBloqueado("CODFORMULA", "PRODUCCIONFORMULA", myTrans) + 1

            sql = ""
            sql = "INSERT INTO PRODUCCIONFORMULA(CodFormula, CodUsuario, Codempresa, CodProductoTerminado,Fecha, FecGra) VALUES (" & CODFORMULA & ", " & CODUSUARIO & ", '" & CODEMPRESA & "', @CodProducto, @Fecha, GETDATE())"
            iCmd.CommandText = sql
            ' Concatenating with an empty string turns a Nothing argument into an empty string, so
            ' the parameter value is never null.
            iCmd.Parameters.Add(New SqlParameter("@CodProducto", CODPRODUCTO & ""))
            iCmd.Parameters.Add(New SqlParameter("@Fecha", FECHA & ""))
            iCmd.ExecuteNonQuery()

            Dim i As Integer
            For i = 0 To detalles.Rows.Count - 1

                ' Lines are numbered 1, 2, 3 and so on, in the row order of detalles, and that
                ' number is stored as CODLINEA.
                cuenta = cuenta + 1

                ' The quantity is expected with dots as thousands separators and a comma as the
                ' decimal mark. For example, "1.234,5" loses its dots to give "1234,5", and the
                ' comma then becomes a dot, giving "1234.5".
                cantidad = detalles.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE" _
                    & "(CODFORMULA, CODPRODUCTO, CANTIDAD, CODLINEA,CODMEDIDA) VALUES (" _
                    & CODFORMULA & ", " _
                    & "@CodProducto, " _
                    & "@Cantidad,  " _
                    & cuenta & " ," _
                    & "@CodMedida) "
                iCmd.CommandText = sql
                ' Clearing removes the header's @CodProducto and @Fecha, and on later rows the
                ' previous row's values, before this row's three parameters are added.
                iCmd.Parameters.Clear()
                iCmd.Parameters.Add(New SqlParameter("@CodProducto", detalles.Rows(i)("CODPRODUCTO")))
                iCmd.Parameters.Add(New SqlParameter("@Cantidad", cantidad))
                iCmd.Parameters.Add(New SqlParameter("@CodMedida", detalles.Rows(i)("CODUNIDADMEDIDA")))
                iCmd.ExecuteNonQuery()
            Next

            ' The commit comes only after every line is inserted, so a failure on any row also
            ' undoes the header.
            myTrans.Commit()

            Return True

        Catch ex As Exception
            Try
                ' Rolling back with the name given to BeginTransaction undoes the whole
                ' transaction. If the rollback itself raises a SqlException, the method still
                ' returns False.
                If Not myTrans Is Nothing Then myTrans.Rollback("InsertarFórmula")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ' Runs after either Return, so the connection is closed on success and on failure.
            cnn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Deletes one recipe in a single transaction and returns False instead of throwing on error.
    ''' </summary>
    Public Function Eliminar(ByVal CODFORMULA As Long, ByVal Codigo_Empresa As Long) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim iCmd As SqlCommand = cnn.CreateCommand
        myTrans = Nothing

        Try
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarFamilia")

            iCmd.Connection = cnn
            iCmd.Transaction = myTrans

            sql = ""
            ' Lines go first and the header second, in the same transaction, so either both
            ' deletions persist or neither does.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & CODFORMULA & "  "
            iCmd.CommandText = sql
            iCmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & CODFORMULA & " AND CODEMPRESA = " & Codigo_Empresa & ""
            iCmd.CommandText = sql
            iCmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                If Not myTrans Is Nothing Then myTrans.Rollback("EliminarFamilia")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole recipe. It updates the finished product, FECHA and FECGRA, then deletes all
    ''' lines and reinserts detalles, numbered from 1 again.
    ''' </summary>
    Public Function Modificar(ByVal Codigo_producto As Long, ByVal fecha As Date, ByVal Codigo_Formula As Long, ByVal CODEMPRESA As Long, ByVal detalles As DataTable) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir

        Dim cuenta As Integer = 0

        Dim iCmd As SqlCommand = cnn.CreateCommand
        myTrans = Nothing

        Try
            ' Same pattern as Insertar: every statement shares iCmd and myTrans, and any failure
            ' rolls back the update, the delete and all reinserted lines together.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarFamilia")

            iCmd.Connection = cnn
            iCmd.Transaction = myTrans

            sql = ""
            sql = "UPDATE PRODUCCIONFORMULA SET CODPRODUCTOTERMINADO = '" & Codigo_producto & "', FECHA = @Fecha, FECGRA = GETDATE ()  WHERE CODFORMULA = " & Codigo_Formula & " AND CODEMPRESA = " & CODEMPRESA & ""
            iCmd.CommandText = sql
            ' The date is passed as a typed parameter rather than text, so no string date format
            ' is involved.
            iCmd.Parameters.AddWithValue("@Fecha", fecha)
            iCmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & Codigo_Formula & "  "
            iCmd.CommandText = sql
            iCmd.ExecuteNonQuery()

            Dim i As Integer
            For i = 0 To detalles.Rows.Count - 1

                cuenta = cuenta + 1

                ' Same comma-decimal conversion as in Insertar: "12,75" becomes "12.75".
                cantidad = detalles.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE" _
                    & "(CODFORMULA, CODPRODUCTO, CANTIDAD, CODLINEA,CODMEDIDA) VALUES (" _
                    & Codigo_Formula & ", " _
                    & "@CodProducto, " _
                    & "@Cantidad,  " _
                    & cuenta & " ," _
                    & "@CodMedida) "
                iCmd.CommandText = sql
                ' Clearing also drops @Fecha, which the UPDATE and DELETE no longer need.
                iCmd.Parameters.Clear()
                iCmd.Parameters.Add(New SqlParameter("@CodProducto", detalles.Rows(i)("CODPRODUCTO")))
                iCmd.Parameters.Add(New SqlParameter("@Cantidad", cantidad))
                iCmd.Parameters.Add(New SqlParameter("@CodMedida", detalles.Rows(i)("CODUNIDADMEDIDA")))
                iCmd.ExecuteNonQuery()
            Next

            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                If Not myTrans Is Nothing Then myTrans.Rollback("ModificarFamilia")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the recipe codes of one company in ascending order, in a single table.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal Codigo_de_la_Empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULA WHERE CODEMPRESA = " & Codigo_de_la_Empresa & " ORDER BY CODFORMULA"
        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns the header of one recipe with the barcode and description of its finished product.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal Codigo_Formula As Long, ByVal Codigo_Empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        ' Style 103 formats FECHA as dd/mm/yyyy text. Because of the join with PRODUCTOS, a recipe
        ' whose finished product has no PRODUCTOS row returns no rows.
        sql = " select " & _
                     " PF.CODFORMULA," & _
                     "PF.CODPRODUCTOTERMINADO ," & _
                     " RTRIM (P.CODIGOBARRA) AS CODIGOBARRA, " & _
                     " RTRIM (P.DESPRODUCTO) AS DESPRODUCTO ," & _
                    "convert (varchar(10),PF.FECHA,103) as FECHA " & _
                     "FROM  " & _
                     "PRODUCCIONFORMULA PF, PRODUCTOS P  " & _
                     "where PF.codFormula = " & Codigo_Formula & "  " & _
                     " and PF.codempresa =  " & Codigo_Empresa & " " & _
                     "AND P.CODPRODUCTO = PF.CODPRODUCTOTERMINADO  "

        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Looks up one product of the company with the name of its default unit of measure, for
    ''' example to start a new ingredient line.
    ''' </summary>
    Public Function drDetalleNuevo(ByVal Codigo_Producto As Long, ByVal Codigo_Empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT P.CODPRODUCTO,P.CODIGOBARRA,RTRIM (P.DESPRODUCTO) AS DESPRODUCTO,P.CODMEDIDA, RTRIM (UM.NUMMEDIDA) AS NUMMEDIDA  " & _
                "FROM PRODUCTOS P, UNIDADMEDIDA UM  WHERE P.CODMEDIDA = UM.CODMEDIDA And P.CODPRODUCTO = " & Codigo_Producto & " And P.CODEMPRESA = " & Codigo_Empresa & "  "

        Try
            cmd = New SqlCommand(sql, cnn)
            ' CloseConnection ties the connection to the reader. The connection stays open after
            ' return, and the caller must close the reader to release it.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)

            Return dr
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Reads the ingredient lines of one recipe with each product's last cost, description and unit
    ''' name. Lines whose product or unit is missing are dropped by the joins. With no ORDER BY,
    ''' rows do not have to come in CODLINEA order.
    ''' </summary>
    Public Function drDetalle(ByVal Codigo_Formula As Long, ByVal Codigo_Empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, PFD.CODMEDIDA, PFD.CODLINEA, P.ULTIMOCOSTO," & _
            " RTRIM (P.DESPRODUCTO) AS DESPRODUCTO," & _
            "RTRIM (P.CODIGOBARRA) AS CODIGOBARRA,UM.NUMMEDIDA " & _
            " FROM  PRODUCCIONFORMULADETALLE PFD, PRODUCTOS P, UNIDADMEDIDA UM   " & _
            "WHERE PFD.CODFORMULA = " & Codigo_Formula & " AND PFD.CODPRODUCTO = P.CODPRODUCTO  " & _
            " AND UM.CODMEDIDA = PFD.CODMEDIDA "

        Try
            cmd = New SqlCommand(sql, cnn)
            ' As in drDetalleNuevo, the caller owns the open reader and closes the connection by
            ' closing it.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)

            Return dr
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Lists ingredient lines of every recipe of the company whose finished product is
    ''' Codigo_Producto. It does not cover a single recipe.
    ''' </summary>
    Public Function DsIngrediente(ByVal Codigo_Producto As Long, ByVal Codigo_Empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        ' Unlike the other queries, DESPRODUCTO is not trimmed here, so it may carry trailing
        ' spaces.
        sql = " select P.CODIGOBARRA, p.desproducto AS DESPRODUCTO, " & _
                " PFD.codproducto, PFD.cantidad,PFD.codmedida,UM.NUMMEDIDA " & _
                " from  productos p, produccionformuladetalle PFD, produccionformula PF, UNIDADMEDIDA UM " & _
                " where PF.codproductoterminado = " & Codigo_Producto & _
                " and PF.codformula = PFD.codformula " & _
                " and PF.codempresa = " & Codigo_Empresa & " " & _
                " and P.codempresa = " & Codigo_Empresa & " " & _
                "AND UM.CODMEDIDA = PFD.CODMEDIDA " & _
                "and p.codproducto = pfd.codproducto "

        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds

    End Function

    ''' <summary>
    ''' Returns one product of the company with its default unit in a DataSet. The columns largely
    ''' match DsIngrediente, though this query returns no cantidad and takes codproducto and
    ''' codmedida from the product itself.
    ''' </summary>
    Public Function DsIngredienteNuevo(ByVal Codigo_Producto As Long, ByVal Codigo_Empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        sql = " select P.CODIGOBARRA, RTRIM (p.desproducto)  AS DESPRODUCTO, " & _
                " P.codproducto,P.codmedida,RTRIM (UM.NUMMEDIDA)AS NUMMEDIDA " & _
                " from  productos p,UNIDADMEDIDA UM " & _
                " where P.codproducto = " & Codigo_Producto & _
                "   and P.codempresa = " & Codigo_Empresa & " AND UM.CODMEDIDA = P.CODMEDIDA "

        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds
    End Function
End Class
