' Reads and writes rows of the PRECIO table, which holds sale prices keyed by company, product,
' branch, currency, priority and price list, and loads product and price data sets for display.
' Each method opens its own connection through ser.Abrir and returns it through ser.Cerrar. The
' connection, command, reader, adapter and transaction live in fields that every call overwrites,
' so calls on one instance must not overlap. Each write runs in a named ReadCommitted transaction
' that is committed on success or rolled back by that name on failure, and the Boolean result
' reports which happened. Existence checks return a Boolean built from a CASE over COUNT(*), and
' loads return a filled DataSet.
Imports System.Data.SqlClient.SqlDataReader
Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion.Funcion

Public Class PrecioVenta
    ''' <summary>
    ''' A fresh instance replaces this one at the start of ExistePrecio and ExisteDetallePrecio.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim sentfuncion As New Funcion.Funcion
    Dim sql As String
    ''' <summary>
    ''' These fields are shared by all methods and are reassigned on each call, so they hold only
    ''' the objects of the latest call.
    ''' </summary>
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection
    Dim myTrans As SqlTransaction
    Private strFecha As String
    Private formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    Dim hoy As Date

    
    ''' <summary>
    ''' Inserts one price row and returns True only after the commit. Any exception shows its full
    ''' text in a message box, attempts a rollback and returns False. Precio_Venta is sent as a
    ''' string parameter, so SQL Server converts it to the column's type.
    ''' </summary>
    Public Function Insertar(ByVal Codigo_Empresa As Long, ByVal Codigo_Producto As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_TipoCliente As Long, ByVal codigo_lista As Long, ByVal Codigo_Moneda As Long, ByVal Codigo_Prioridad As Long, ByVal Precio_Venta As String, ByVal Codigo_Usuario As Long) As Boolean
        Dim TipoCliente As String
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmdInsert As SqlCommand = cnn.CreateCommand
        hoy = Now
        strFecha = CStr(hoy)
        ' This local transaction hides the myTrans field, and the rollback below refers to it by
        ' the name given here.
        Dim myTrans As SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "PrecioVenta")
        cmdInsert.Connection = cnn
        cmdInsert.Transaction = myTrans
        ' A nonzero Long becomes its text when assigned to the string, so 3 becomes "3" and is
        ' spliced unquoted into the VALUES list.
        If Codigo_TipoCliente = 0 Then
            TipoCliente = "NULL"
        Else
            TipoCliente = Codigo_TipoCliente
        End If
        Try
            sql = ""
            ' A client type of 0 is written as NULL. FECGRA takes the server clock, not the
            ' client's.
            sql = "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODTIPOCLIENTE, CODMONEDA,CODEMPRESA, PRECIOVENTA,CODPRIORIDAD ,CODUSUARIO, FECGRA, CODLISTA) VALUES (" & Codigo_Producto & ", " & Codigo_Sucursal & ", " & TipoCliente & ", " & Codigo_Moneda & ", " & Codigo_Empresa & ", @PrecioVenta, " & Codigo_Prioridad & "," & Codigo_Usuario & ", GETDATE (), " & codigo_lista & ")"
            cmdInsert.CommandText = sql
            cmdInsert.Parameters.AddWithValue("@PrecioVenta", Precio_Venta)
            cmdInsert.ExecuteNonQuery()
            myTrans.Commit()
            Insertar = True
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' A SqlException from the rollback itself is swallowed, and whatever that branch sets,
            ' the function ends with False.
            Try
                myTrans.Rollback("PrecioVenta")
            Catch exr As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Insertar = False
                End If
            End Try
            Insertar = False
        Finally
            ' The connection is handed back on both paths, after the commit or after the rollback
            ' attempt.
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every price of the product in the company, across all branches, lists, currencies
    ''' and priorities. Unlike Insertar, failures are not shown and only yield False.
    ''' </summary>
    Public Function EliminarTodo(ByVal codproducto As Long, byVAL codempresa as long) As Boolean
        cnn = New sqlconnection
        cnn = ser.Abrir()
        Dim cmdDeleteatt As SqlCommand = cnn.CreateCommand
        ' The transaction is stored in the shared field, and the rollback below uses the name
        ' given here.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "PreciosEliminar")
        cmdDeleteatt.Connection = cnn
        cmdDeleteatt.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRECIO WHERE CODPRODUCTO=" & codproducto & " AND CODEMPRESA=" & codempresa & " "
            cmdDeleteatt.CommandText = sql
            cmdDeleteatt.ExecuteNonQuery()
            myTrans.Commit()
            EliminarTodo = True
        Catch ex As Exception
            Try
                myTrans.Rollback("PreciosEliminar")
            Catch exr As SqlException
                If myTrans.Connection IsNot Nothing Then
                    EliminarTodo = False
                End If
            End Try
            EliminarTodo = False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the prices that match branch, product, priority, currency, company and list. A
    ''' non-numeric codigo_lista makes the comparison with 0 throw before the Try, so the caller
    ''' gets that exception instead of False.
    ''' </summary>
    Public Function EliminarPrecio(ByVal codsucursal As integer, ByVal codproducto As integer, ByVal codprioridad As integer, ByVal codmoneda As integer, ByVal codigo_lista as string, ByVal codempresa As integer) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmdDeleteatt As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "PreciosEliminar")
        cmdDeleteatt.Connection = cnn
        cmdDeleteatt.Transaction = myTrans
        ' The string is converted to a number for this test, so "0" becomes the "NULL" marker and
        ' is sent as DBNull.Value below, where ISNULL matches it to a price without a list, which
        ' CargarPrecio shows as CODLISTA 0.
        If codigo_lista = 0 Then
            codigo_lista = "NULL"
        End If
        Try
            sql = ""
            ' Both sides go through ISNULL. For example, "5" matches rows whose CODLISTA is 5, and
            ' DBNull matches rows whose list is NULL or 0.
            sql = "DELETE FROM PRECIO WHERE CODSUCURSAL=" & codsucursal & " AND CODPRODUCTO=" & codproducto & " AND ISNULL(CODLISTA, 0) = ISNULL(@CodLista, 0) AND CODPRIORIDAD = " & codprioridad & " AND CODMONEDA = " & codmoneda & " AND CODEMPRESA=" & codempresa & ""
            cmdDeleteatt.CommandText = sql
            If codigo_lista = "NULL" Then
                cmdDeleteatt.Parameters.AddWithValue("@CodLista", DBNull.Value)
            Else
                cmdDeleteatt.Parameters.AddWithValue("@CodLista", codigo_lista)
            End If
            cmdDeleteatt.ExecuteNonQuery()
            myTrans.Commit()
            EliminarPrecio = True
        Catch ex As Exception
            Try
                myTrans.Rollback("PreciosEliminar")
            Catch exr As SqlException
                If myTrans.Connection IsNot Nothing Then
                    EliminarPrecio = False
                End If
            End Try
            EliminarPrecio = False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Sets the price and priority of the rows that match company, branch, product, list and
    ''' currency. It returns True after the commit even if no row matched, because the affected-row
    ''' count is not checked.
    ''' </summary>
    Public Function Modificar(ByVal Codigo_Empresa As Long, ByVal Codigo_Sucursal As Long, ByVal Codigo_Producto As Long, ByVal Codigo_TipoCliente As Long, ByVal Codigo_Moneda As Long, ByVal Codigo_Prioridad As Long, ByVal Precio_Venta As String, ByVal Codigo_Usuario As Long, ByVal codigo_lista As Long) As Boolean
        Dim TipoCliente As string
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmdUpdateatt As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPrecio")
        cmdUpdateatt.Connection = cnn
        cmdUpdateatt.Transaction = myTrans
        Try
            sql = ""
            sql = ""
            ' CODLISTA = n never matches a NULL list, so passing 0 changes only rows stored with a
            ' list of exactly 0.
            sql = "UPDATE PRECIO SET PRECIOVENTA = @PrecioVenta,  CODPRIORIDAD = " & Codigo_Prioridad & " WHERE codempresa = " & Codigo_Empresa & " and codsucursal = " & Codigo_Sucursal & " and codproducto = " & Codigo_Producto & " and CODLISTA = " & codigo_lista & "  and codmoneda = " & Codigo_Moneda & ""
            cmdUpdateatt.CommandText = sql
            cmdUpdateatt.Parameters.AddWithValue("@PrecioVenta", Precio_Venta)
            cmdUpdateatt.ExecuteNonQuery()
            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarPrecio")
            Catch exr As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                End If
            End Try
            Modificar = False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Returns one table with the product code of every product in the company. There is no Try, so
    ''' an error from Fill reaches the caller.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal empcodigo As Long) As Data.DataSet
        cnn = New Data.SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & empcodigo & ""
        da = New Data.SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Returns the product's code, barcode and description with trailing spaces trimmed. The table
    ''' is empty if the product is not in the company.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, byVAL empcodigo as long) As Data.DataSet
        cnn = New Data.SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        da = New Data.SqlClient.sqlDataAdapter("SELECT CODPRODUCTO, RTRIM(CODIGOBARRA) AS CODIGOBARRA, RTRIM(DESPRODUCTO) AS DESPRODUCTO FROM  PRODUCTOS WHERE CODPRODUCTO = " & codigo_de_busqueda & " AND CODEMPRESA = " & empcodigo & "", cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Both COUNT subqueries are the same, so the CASE yields the text 'True' or 'False'. For
    ''' example, 3 matching rows give 3 &gt; 0 and 'True'. An exception while reading is caught and
    ''' ignored, which leaves the result at its default of False. A Nothing product code is sent as
    ''' an empty string.
    ''' </summary>
    Public Function ExistePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and codproducto = @CodProducto) <= 0  then 'False' when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and codproducto = @CodProducto) > 0  then 'True' end as Existe "
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CodProducto", If(Codigo_Producto, ""))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                If (dr.Item("Existe") = "True") Then
                    ExistePrecio = True
                Else
                    ExistePrecio = False
                End If
            Catch exc As Exception
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ExistePrecio, narrowed to branch, list and currency. As in Modificar,
    ''' codlista = n does not match rows whose list is NULL.
    ''' </summary>
    Public Function ExisteDetallePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long, ByVAL Codigo_TipoCliente As Long, byVAL codlista as long, ByVAL Codigo_Moneda As Long, ByVAL Codigo_Prioridad As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & "   and codlista = " & codlista & " and codmoneda = " & Codigo_Moneda & ") <= 0  then 'False' when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & "    and codlista = " & codlista & " and codmoneda = " & Codigo_Moneda & ") > 0  then 'True' end as Existe "
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CodProducto", If(Codigo_Producto, ""))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                If (dr.Item("Existe") = "True") Then
                    ExisteDetallePrecio = True
                Else
                    ExisteDetallePrecio = False
                End If
            Catch exc As Exception
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the product's prices in the company, joined to branch, currency, priority and product
    ''' names. Inner joins drop any price whose branch, currency, priority or product has no
    ''' matching row. The list is outer-joined, so a price with no list shows CODLISTA 0 and empty
    ''' DESLISTA and NUMLISTA. STR(PRECIOVENTA,18,2) returns the price as right-aligned text with
    ''' two decimals, so 1500 becomes "1500.00" padded to 18 characters.
    ''' </summary>
    Public Function CargarPrecio(ByVal codigo_de_busqueda As Long,  byVal candecimal as long, ByVal empcodigo As Long) As Data.DataSet
        Dim cantdecimal As String 
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        Try
            ' Only the adapter's construction is inside the Try. Fill runs after it, so query
            ' errors from Fill reach the caller.
            da = New SqlDataAdapter("SELECT PR.CODSUCURSAL,RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL,RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, PR.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA,  RTRIM(M.DESMONEDA) AS DESMONEDA, PR.CODPRIORIDAD,RTRIM(PP.NUMPRIORIDAD) AS NUMPRIORIDAD,RTRIM(PP.DESPRIORIDAD) AS DESPRIORIDAD, PR.CODPRODUCTO,RTRIM(PO.CODIGOBARRA) AS CODIGOBARRA,RTRIM(PO.DESPRODUCTO) AS DESPRODUCTO, PR.CODUSUARIO, PR.CODEMPRESA, STR(PR.PRECIOVENTA,18,2) AS PRECIOVENTA, PR.FECGRA, ISNULL(TL.CODLISTA,0) AS CODLISTA, ISNULL(RTRIM(TL.DESLISTA),'') AS DESLISTA, ISNULL(RTRIM(TL.NUMLISTA),'') AS NUMLISTA FROM PRECIO PR INNER JOIN PRODUCTOS PO ON PR.CODPRODUCTO = PO.CODPRODUCTO INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD LEFT OUTER JOIN TIPOLISTA TL ON PR.CODLISTA = TL.CODLISTA WHERE PR.CODPRODUCTO = " & codigo_de_busqueda & " AND PR.CODEMPRESA = " & empcodigo & " ", cnn)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function



End Class
