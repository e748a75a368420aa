' Reads and writes rows of the Reparto and RepartoDetalle tables in SQL Server, filtered by a
' company code, and reads the related tables those rows join to. Every write opens a connection
' through ser.Abrir and runs one statement set inside a ReadCommitted transaction. It commits on
' success, attempts a rollback on any exception and returns a failure value, and closes through
' ser.Cerrar in Finally. Reads either fill a DataSet and close the connection, or return a reader
' opened with CloseConnection. The connection, SQL text, adapter and DataSet live in class fields
' that each call replaces. Insertar's returned key is the CODREPARTO the detail methods expect.
Imports Funcion
Imports System.Data.SqlClient
Imports BD
Public Class Reparto
    Dim sql As String
    ''' <summary>
    ''' Supplies open connections (Abrir) and closes them (Cerrar); DsTotalEntregado swaps in a
    ''' fresh instance before using it.
    ''' </summary>
    Dim ser As New ABD
    ''' <summary>
    ''' Used only by Insertar, to compute the next header key.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Holds the connection of whichever call ran last; every method overwrites it before use.
    ''' </summary>
    Dim cnn As SqlConnection
    Dim myTrans As SqlTransaction
    Dim CodReparto As Long

    ''' <summary>
    ''' Returns the new CodReparto on success and 0 on any failure, so callers can test the result
    ''' against 0 before adding detail lines.
    ''' </summary>
    Public Function Insertar(ByVal NUMREPARTO As String, ByVal CODCHOFER As Long, ByVal CODRUTA As Long, ByVal CODVEHICULO As Long, ByVal FECHAREPARTO As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long) As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim Codigo As Long
        ' The key is read on the open connection before the transaction starts, as one more than
        ' the current maximum; a result of 0 is raised to 1, so an empty table gets key 1.
        Codigo = sentFuncion.MaximoMas1("CodReparto", "REPARTO", cnn)
        If Codigo = 0 Then Codigo = 1

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarLinea")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Numeric codes are Long values concatenated into the text, while the two string
            ' values go in as parameters; FecGra is stamped by the server with GETDATE.
            sql = "INSERT INTO Reparto(CODREPARTO, CODCHOFER,CODRUTA,CODVEHICULO, CodUsuario, CodEmpresa, NumReparto, FECHAREPARTO, FecGra) VALUES ( " & Codigo & ", " & CODCHOFER & ", " & CODRUTA & "," & CODVEHICULO & "," & CodUSU & ", " & CodEmpresa & ", @NumReparto, @FechaReparto, GETDATE())"
            cmd.CommandText = sql
            ' If(x, "") turns Nothing into an empty string, so each parameter always carries a
            ' value.
            cmd.Parameters.AddWithValue("@NumReparto", If(NUMREPARTO, ""))
            cmd.Parameters.AddWithValue("@FechaReparto", If(FECHAREPARTO, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return Codigo
        Catch ex As Exception
            ' Every failure path returns 0, whether the rollback succeeds or itself raises a
            ' SqlException.
            Try
                myTrans.Rollback("InsertarReparto")
            Catch ex3 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Finally runs after both Return statements, so the connection is closed on success
            ' and on failure alike.
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Adds one detail line under an existing header, keyed by CODREPARTO, sale and product, and
    ''' returns True or False instead of a key.
    ''' </summary>
    Public Function InsertarDetalle(ByVal CODREPARTO As Long, ByVal CODVENTA As Long, ByVal CODPRODUCTO As Long, ByVal CODESTADOREPARTO As Long, ByVal FECHAREPARTO As String, ByVal FECHAENTREGA As String, ByVal CANTIDAD As String, ByVal DESCRIPCION As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarLinea")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO REPARTODETALLE(CODREPARTO, CODVENTA,CODPRODUCTO,CODESTADOREPARTO,FECHAREPARTO,FECHAENTREGA,CANTIDAD,DESCRIPCION, CodUsuario, CodEmpresa, FecGra) VALUES (" & CODREPARTO & " , " & CODVENTA & ", " & CODPRODUCTO & "," & CODESTADOREPARTO & ", @FechaReparto, @FechaEntrega, @Cantidad, @Descripcion," & CodUSU & ", " & CodEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@FechaReparto", If(FECHAREPARTO, ""))
            cmd.Parameters.AddWithValue("@FechaEntrega", If(FECHAENTREGA, ""))
            cmd.Parameters.AddWithValue("@Cantidad", If(CANTIDAD, ""))
            cmd.Parameters.AddWithValue("@Descripcion", If(DESCRIPCION, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Unlike Insertar, the full exception text is shown to the user before the rollback
            ' attempt.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarDetalleReparto")
            Catch ex3 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Removes a header and all of its detail lines; both deletes share one transaction, so a
    ''' failure in the second undoes the first.
    ''' </summary>
    Public Function Eliminar(ByVal codReparto As Long) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarReparto")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Detail lines are deleted before the header row they belong to.
            sql = "DELETE FROM RepartoDetalle WHERE codreparto = " & codReparto & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM Reparto WHERE codReparto = " & codReparto & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            ' True is returned even when no row matched, because the affected-row counts are not
            ' checked.
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarReparto")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Deletes only the detail lines matching all three codes; a call that matches nothing still
    ''' returns True.
    ''' </summary>
    Public Function EliminarDetalle(ByVal codReparto As Long, ByVal codventa As Long, ByVal codProducto As Long) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarReparto")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE  FROM RepartoDetalle " & _
            " WHERE codreparto = " & codReparto & _
        "  and codventa = " & codventa & _
            " and codproducto = " & codProducto & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarReparto")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the date, driver, route, vehicle and user of one header and re-stamps FecGra; the
    ''' update is limited to the given company, so a header code belonging to another company
    ''' changes nothing and still returns True.
    ''' </summary>
    Public Function ModificarReparto(ByVal CODREPARTO As Long, ByVal NUMREPARTO As String, ByVal CODCHOFER As Long, ByVal CODRUTA As Long, ByVal CODVEHICULO As Long, ByVal FECHAREPARTO As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Modificarlinea")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' CODReparto is compared against a quoted literal, which SQL Server converts for the
            ' comparison.
            sql = "UPDATE Reparto SET FECHAREPARTO = @FechaReparto, codChofer = " & CODCHOFER & _
                 ", codRuta = " & CODRUTA & ", CODVEHICULO = " & CODVEHICULO & _
                  ", CODUSUARIO = " & CodUSU & _
                  ", FECGRA = GETDATE () WHERE CODReparto = '" & CODREPARTO & "' and CodEmpresa = " & CodEmpresa & " "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@FechaReparto", If(FECHAREPARTO, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarlReparto")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Updates the dates and quantity of the detail line identified by header, company, sale and
    ''' product.
    ''' </summary>
    Public Function ModificarRepartoDetalle(ByVal CODREPARTO As Long, ByVal CODVENTA As String, ByVal CODPRODUCTO As Long, ByVal ESTADO As String, ByVal FECHAREPARTO As String, ByVal FECHAENTREGA As String, ByVal CANTIDAD As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long) As Boolean


        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Modificarlinea")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE REPARTODETALLE SET FECHAREPARTO = @FechaReparto" & _
                  ", FECHAENTREGA = @FechaEntrega, CANTIDAD = @Cantidad" & _
                  ", FECGRA = GETDATE () WHERE CODReparto = '" & CODREPARTO & "' and CodEmpresa = " & CodEmpresa & " AND CODVENTA = @CodVenta AND CODPRODUCTO = " & CODPRODUCTO & " "

            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@FechaReparto", If(FECHAREPARTO, ""))
            cmd.Parameters.AddWithValue("@FechaEntrega", If(FECHAENTREGA, ""))
            cmd.Parameters.AddWithValue("@Cantidad", If(CANTIDAD, ""))
            ' CODVENTA arrives as a String here, so it is bound as a parameter rather than
            ' concatenated like the other codes.
            cmd.Parameters.AddWithValue("@CodVenta", If(CODVENTA, ""))

            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarlReparto")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Returns only header codes for one company, ordered by NUMREPARTO cast to NUMERIC(10) so that
    ''' '2', '10', '9' come out as 2, 9, 10 rather than in text order; every NUMREPARTO for that
    ''' company must hold numeric text for the cast to succeed.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = "" : sql = "SELECT codReparto FROM Reparto WHERE CodEmpresa = " & Codigo_De_Empresa & " ORDER BY CAST(NUMREPARTO AS NUMERIC(10))"
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        ' Fill leaves an already open connection open, which is why Cerrar is called right after
        ' it.
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Returns the header with its driver, route and vehicle through inner joins written in WHERE,
    ''' so a header whose driver, route or vehicle row is missing yields no row; style 103 formats
    ''' dates as dd/mm/yyyy.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal Codigo_De_Reparto As Long, ByVal CODEMPRESA As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        ' The CODCHOFER column comes from the vehicle row, not from the header, so it can differ
        ' from the driver stored on the header.
        sql = " SELECT RTRIM (R.CODREPARTO) AS CODREPARTO, RTRIM(R.NUMREPARTO) AS NUMREPARTO, CONVERT (VARCHAR(10),R.FECHAREPARTO,103) AS FECHAREPARTO, RTRIM(C.NUMCHOFER) AS NUMCHOFER," & _
"RTRIM(C.DESCHOFER) AS DESCHOFER,  RTRIM (RU.CODRUTA) AS CODRUTA,  RTRIM(RU.NUMRUTA) AS NUMRUTA,RTRIM(RU.DESRUTA) AS DESRUTA ,V.CODVEHICULO,rtrim (V.NUMVEHICULO) AS NUMVEHICULO,RTRIM (V.DESVEHICULO) AS DESVEHICULO, RTRIM (V.CODCHOFER) AS CODCHOFER FROM Reparto R, CHOFERES C, RUTAS RU, VEHICULOS V WHERE  R.CODREPARTO = " & Codigo_De_Reparto & " AND R.CODVEHICULO = V.CODVEHICULO AND R.CODRUTA = RU.CODRUTA AND R.CODEMPRESA = " & CODEMPRESA & " and R.CODCHOFER = C.CODCHOFER "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function


    ''' <summary>
    ''' The returned reader reads through cnn, so cnn is left open here. The caller owns the
    ''' reader; closing it closes cnn.
    ''' </summary>
    Public Function Dsdetalle(ByVal Codigo_Reparto As Long, ByVal CODEMPRESA As Long) As SqlDataReader
        cnn = New SqlConnection
        cnn = ser.Abrir

        Dim cmd As SqlCommand = New SqlCommand
        sql = ""
        sql = " SELECT RTRIM (RD.CODVENTA) AS CODVENTA, RTRIM (RD.CODPRODUCTO) AS CODPRODUCTO, CONVERT (VARCHAR(10),RD.FECHAREPARTO,103) AS FECHAREPARTO, CONVERT (VARCHAR(10), RD.FECHAENTREGA,103)AS FECHAENTREGA,RTRIM (RD.CANTIDAD) AS CANTIDAD,RTRIM (VD.CANTIDADVENTA) AS VENDIDAS, isnull((select sum(RD1.CANTIDAD) AS CANTIDAD " & _
        " from REPARTODETALLE Rd1 " & _
        " where(RD.codVENTA = Rd1.codVENTA And RD.CODPRODUCTO = RD1.CODPRODUCTO) GROUP BY CODVENTA, CODPRODUCTO), 0) as ENTREGADOS, RTRIM (V.NUMVENTA) AS NUMVENTA, CONVERT (VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA, " & _
        " RTRIM (C.NOMBRE)+ ', ' + RTRIM (C.APELLIDO) AS CLIENTE, " & _
        " RTRIM (P.DESPRODUCTO) AS DESPRODUCTO,RTRIM (P.CODIGOBARRA) AS CODBARRA, " & _
        " (CAST ((VD.CANTIDADVENTA) - (RD.CANTIDAD)AS DECIMAL)) AS FALTANTE, RTRIM (ER.DESESTADOREPARTO) AS ESTADO, RTRIM (TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE " & _
        " FROM  REPARTODETALLE RD, VENTAS V, CLIENTES C,PRODUCTOS P, VENTASDETALLE VD,ESTADOREPARTO ER, " & _
        " TIPOCOMPROBANTE AS TC  WHERE  RD.CODREPARTO = " & Codigo_Reparto & " And RD.CODVENTA = V.CODVENTA" & _
        " And V.CODCLIENTE = C.CODCLIENTE  AND RD.CODPRODUCTO = P.CODPRODUCTO AND RD.CODVENTA = VD.CODVENTA AND " & _
         " RD.CODPRODUCTO = VD.CODPRODUCTO And RD.CODESTADOREPARTO = ER.CODESTADOREPARTO" & _
         "  AND  RD.codempresa = " & CODEMPRESA & _
        "  AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE "
        cmd = New SqlCommand(sql, cnn)
        Dim ds As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return ds
    End Function
    ''' <summary>
    ''' Lists every product of one sale with its sold quantity and the total already placed on
    ''' detail lines, ordered by product description.
    ''' </summary>
    Public Function DsDetalles(ByVal Codigo_venta As Long) As SqlDataReader
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = New SqlCommand
        sql = ""
        ' ISNULL makes ENTREGADOS 0 for a product with no detail line yet; CLIENTES is joined only
        ' to require that the sale's client exists.
        sql = " SELECT  rtrim (P.CodProducto) as CODPRODUCTO, RTRIM (P.DESPRODUCTO) AS DESPRODUCTO, " & _
        " RTRIM ( VD.CANTIDADVENTA) AS CANTIDAD,RTRIM (P.CODIGOBARRA) AS CODBARRA," & _
          " isnull((select sum(RD1.CANTIDAD) AS CANTIDAD " & _
          " from REPARTODETALLE Rd1 " & _
          " where(Rd1.codVENTA = " & Codigo_venta & " And VD.CODPRODUCTO = RD1.CODPRODUCTO) GROUP BY CODVENTA, CODPRODUCTO), 0) as ENTREGADOS " & _
          " FROM VENTAS V, CLIENTES C, PRODUCTOS P,VENTASDETALLE VD WHERE  V.CODVENTA = " & Codigo_venta & _
        "  AND  V.CODCLIENTE = C.CODCLIENTE AND  VD.CODPRODUCTO = P.CODPRODUCTO AND V.CODVENTA = VD.CODVENTA ORDER BY DESPRODUCTO "
        cmd = New SqlCommand(sql, cnn)
        ' As with Dsdetalle, the connection stays open until the caller closes the reader.
        Dim ds As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return ds
    End Function


    ''' <summary>
    ''' The value passed as Codigo_venta is matched against codreparto, so this returns every detail
    ''' column for one header within one company.
    ''' </summary>
    Public Function Dsrepartodetalle(ByVal Codigo_venta As Long, ByVal codEmpresa As Long) As DataSet


        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = "select * from repartodetalle where codreparto = " & Codigo_venta & " and codempresa = " & codEmpresa & " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Totals the quantity placed on detail lines for one sale and product across all headers and
    ''' companies; ISNULL makes the sum 0 when no line exists.
    ''' </summary>
    Public Function DsTotalEntregado(ByVal Codigo_venta As Long, ByVal Codigo_producto As Long) As Decimal
        ser = New ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT  ISNULL (SUM (RD.CANTIDAD),0) as Total " & _
              " FROM REPARTODETALLE RD  WHERE RD.CODVENTA = " & Codigo_venta & " And RD.CODPRODUCTO = " & Codigo_producto & " "
        Try
            Dim cmd As SqlCommand = New SqlCommand(sql, cnn)
            ' The reader is stored in the dr field and is closed in the inner Finally below.
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' Any error while reading or converting the total returns 0; the inner Finally
                ' then closes both the reader and the connection.
                Dim Total As Decimal = CDec(dr.Item("Total"))
                Return Total
            Catch er As Exception
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Returns the driver assigned to a vehicle, limited to vehicles of the given company; an
    ''' unknown vehicle or one without a matching driver yields an empty table.
    ''' </summary>
    Public Function BuscaChofer(ByVal cod_vehiculo As Long, ByVal CODEMPRESA As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        sql = " SELECT  RTRIM(C.NUMCHOFER) AS NUMCHOFER,RTRIM(C.DESCHOFER) AS DESCHOFER, " & _
        " RTRIM (V.CODCHOFER) AS CODCHOFER  FROM  CHOFERES C, " & _
      " VEHICULOS V" & _
        " WHERE  V.CODVEHICULO = " & cod_vehiculo & " AND V.CODCHOFER = C.CODCHOFER AND V.CODEMPRESA = " & CODEMPRESA & " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
End Class 'Reparto
