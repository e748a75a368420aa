Imports System.Data.SqlClient
''' <summary>
''' Data access for goods deliveries against sales, working on VENTASENTREGA, VENTAS, VENTASDETALLE
''' and related tables. The functions that return a DataSet, string or number open a connection with
''' ser.Abrir and close it with ser.Cerrar. The functions that return an SqlDataReader open the
''' reader with CommandBehavior.CloseConnection, so the caller must close the reader to release the
''' connection. sql, cmd, dr, da, ds and cnn are fields, so every call on the same instance
''' overwrites them.
''' </summary>
Public Class EntregaMercaderia
    ''' <summary>
    ''' SQL text of the current call. Every function resets it before building its own query.
    ''' </summary>
    Dim sql As String
    Dim cmd As SqlCommand
    Dim dr As SqlDataReader, da As SqlDataAdapter
    Dim cnn As SqlConnection

    ''' <summary>
    ''' Connection helper. The code uses the connection returned by Abrir straight away, even
    ''' calling BeginTransaction on it, so it must come back already open. Cerrar is the matching
    ''' close. Several functions replace this instance with a new one before use.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim max As New Funcion.Funcion
    ''' <summary>
    ''' Used by insertar: Maximo plus one gives the starting value of codEntrega, which the SQL
    ''' batch's returned code then replaces.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas
    Dim sentdetpc As New TalsaTra.TalsaTra
    Dim codA As Long
    Dim costo_promedio As Decimal

    ''' <summary>
    ''' Filled and returned by the Ds functions and Productos_Datos. Each call assigns a new
    ''' DataSet, so a set returned earlier is not refilled by a later call.
    ''' </summary>
    Dim ds As DataSet

    Dim myTrans As SqlTransaction


    ''' <summary>
    ''' Timestamp text that insertar writes into FECGRA.
    ''' </summary>
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    ''' <summary>
    ''' Current date and time, used to build strFecha.
    ''' </summary>
    Dim b As Date

    ''' <summary>
    ''' Records a new delivery for a sale inside one ReadCommitted transaction. For each qualifying
    ''' detail row it runs one batch: allocate the next CODENTREGA, advance the DETPC counter for
    ''' this company, branch, IP and voucher type, and insert the VENTASENTREGA row. It returns True
    ''' after commit, including when NuevaEntrega is False or no row qualifies. On a database error
    ''' it shows the message and returns False.
    ''' </summary>
    Public Function insertar(ByVal codVenta As Long, _
                             ByVal codEmpresa As Long, ByVal CodComprobante As Integer, _
                             ByVal codUsuario As Long, ByVal fechaEntrega As Date, _
                             ByVal detalles As DataTable, _
                             ByVal codigo_ip As String, ByVal NuevaEntrega As Boolean) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        ser = New BD.ABD
        Dim cantidad_entregada As Decimal
        Dim cant_entrega As String
        Dim precio As Decimal
        Dim total_entrega As Decimal
        Dim cantidad_vendido As Decimal
        Dim codEntrega As String
        Dim codProducto As Long
        Dim sucursal As Integer
        Dim i As Integer


        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()

        Dim myTrans As SqlClient.SqlTransaction
        ' Every command on this connection must carry the transaction. SqlClient refuses to run a
        ' command on a connection with a pending local transaction unless the command is enlisted
        ' in it, which is why cmd.Transaction is set next.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntregaMercaderia")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        b = Microsoft.VisualBasic.Today
        b = Microsoft.VisualBasic.Now()
        ' yyyyMMdd followed by the time is a form SQL Server reads the same way whatever its
        ' language setting. The invariant culture keeps the digits and separators fixed regardless
        ' of the client's culture.
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

        If NuevaEntrega = True Then

            ' Only a starting value. When a batch runs, the code returned by its final SELECT
            ' overwrites it.
            codEntrega = (sentFuncion.Maximo("CODENTREGA", "VENTASENTREGA") + 1).ToString

            ' @ip and @fechaentrega are added once here and reused by every row's batch. A Nothing
            ' IP is sent as an empty string.
            cmd.Parameters.AddWithValue("@ip", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@fechaentrega", fechaEntrega)

            ' detalles must have the columns CodProducto, CantidadEntregada, TotalEntrega,
            ' CantidadVentas and Sucursal. An empty table runs no batch and still commits.
            For i = 0 To detalles.Rows.Count - 1
                codProducto = CLng(detalles.Rows(i).Item("CodProducto"))
                cantidad_entregada = CDec(detalles.Rows(i).Item("CantidadEntregada"))
                ' The quantity is also kept as text, because the text form, reformatted below, is
                ' what gets sent to SQL. The Decimal copy is used only for the check.
                cant_entrega = detalles.Rows(i).Item("CantidadEntregada")
                ' precio holds the row's TotalEntrega value, which the check below adds to the
                ' quantity being delivered.
                precio = CDec(detalles.Rows(i).Item("TotalEntrega"))
                cantidad_vendido = CDec(detalles.Rows(i).Item("CantidadVentas"))
                sucursal = CInt(detalles.Rows(i).Item("Sucursal"))
                ' A row is processed only when CantidadVentas is at least CantidadEntregada plus
                ' TotalEntrega and CantidadEntregada is above zero. Example: sold 10, TotalEntrega
                ' 6 and delivering 4 passes, since 10 >= 10. Delivering 5 fails, as does
                ' delivering 0, and such rows are skipped without any message.
                If cantidad_vendido >= (cantidad_entregada + precio) And cantidad_entregada > 0 Then
                    ' Turns dot-thousands and comma-decimal text into SQL form: '1.234,50' becomes
                    ' '1234,50' and then '1234.50'. The order matters, because swapping the two
                    ' Replace calls would turn the comma into a dot and then strip it. A numeric
                    ' cell becomes text through the current culture, so this assumes a culture
                    ' that writes comma decimals.
                    cant_entrega = cant_entrega.Replace(".", "")
                    cant_entrega = cant_entrega.Replace(",", ".")
                    Me.sql = ""
                    ' One batch per row. It computes MAX(CODENTREGA)+1 over the whole table (1
                    ' when the table is empty) and reads DETPC.ULTIMO+1 for the matching counter
                    ' row. It then inserts the delivery under the new code, writes the new number
                    ' back to ULTIMO and returns the code as CODIGO. Earlier inserts in the same
                    ' transaction are visible, so each qualifying row gets its own code: three
                    ' products give three consecutive CODENTREGA values. When no DETPC row
                    ' matches, @NUMERO is NULL and the UPDATE changes nothing.
                    Me.sql = "DECLARE @NUMERO NUMERIC(9), @codEntrega NUMERIC(9) SET @codEntrega = (SELECT ISNULL(MAX(codEntrega),0)+1 FROM VENTASENTREGA) " &
                    "SET @NUMERO = (SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & codEmpresa & " " &
                    "AND D.CODSUCURSAL = " & sucursal & " AND D.IP = @ip AND D.CODCOMPROBANTE = " & CodComprobante & " ) " &
                    "INSERT INTO VENTASENTREGA (CODENTREGA, CODVENTA, CODPRODUCTO,CANTIDAD, CODSUCURSAL, FECHAENTREGA, CODUSUARIO, CODEMPRESA, FECGRA) " &
                    " VALUES (@codEntrega, " & codVenta & "," & codProducto & ", @cantidad, " & sucursal & ", @fechaentrega,  " & codUsuario & ", " & codEmpresa & ", ' " & strFecha & " ') " &
                    "UPDATE DETPC SET ULTIMO =  @numero WHERE IP = @ip AND CODEMPRESA = " & codEmpresa & " AND CODSUCURSAL = " & sucursal & " AND CODCOMPROBANTE = " & CodComprobante & " " &
                    "SELECT @codEntrega AS CODIGO "
                    ' The same command serves every row, so @cantidad is created on the first
                    ' qualifying row and afterwards only its value changes, keeping a single
                    ' entry. The value goes as text and SQL converts it to the CANTIDAD type.
                    If cmd.Parameters.Contains("@cantidad") Then
                        cmd.Parameters("@cantidad").Value = cant_entrega
                    Else
                        cmd.Parameters.AddWithValue("@cantidad", cant_entrega)
                    End If
                    Try
                        cmd.CommandText = sql
                        ' The batch's final SELECT yields one row. The reader is read and closed
                        ' here, because an open reader would block the next row's command on this
                        ' connection.
                        dr = cmd.ExecuteReader
                        If dr.HasRows = True Then
                            dr.Read()
                            codEntrega = dr("CODIGO")
                            dr.Close()
                        End If
                    Catch ex As Exception
                        ' Commit is not reached on this path, so rows inserted in earlier
                        ' iterations of this call are not committed by it.
                        ser.Cerrar(cnn)
                        MsgBox(ex.ToString)
                        Return False
                    End Try
                End If
            Next
        End If

        ' Runs only after the whole loop, so all inserted rows commit together.
        myTrans.Commit()
        ser.Cerrar(cnn)
        Return True
    End Function
    ''' <summary>
    ''' Deletes delivery rows of a sale in one of three scopes chosen by TIPO: 1 removes every
    ''' delivery of the sale, 2 those of one product, 3 one delivery code for one product. CodVenta
    ''' and CodProducto go as parameters, with Nothing sent as an empty string, while codEmpresa and
    ''' CodEntrega are placed into the text. Any other TIPO leaves the command text empty, so the
    ''' execute throws and the function returns False. A delete matching no rows still returns True.
    ''' </summary>
    Public Function Eliminar(ByVal CodVenta As String, ByVal CodProducto As String, _
  ByVal TIPO As Integer, ByVal codEmpresa As Long, Optional ByVal CodEntrega As Long = 0) As Boolean
        cnn = ser.Abrir
        sql = ""
        Select Case TIPO
            Case 1
                sql = "DELETE FROM VENTASENTREGA " & _
                 " WHERE CODVENTA = @CodVenta AND CODEMPRESA = " & codEmpresa & ""
            Case 2
                sql = " DELETE FROM VENTASENTREGA " & _
                 " WHERE CODVENTA = @CodVenta AND CODPRODUCTO = @CodProducto AND CODEMPRESA = " & codEmpresa & " "
            ' CodEntrega defaults to 0, so a type 3 call that omits it targets delivery code 0.
            Case 3
                sql = "DELETE FROM  VENTASENTREGA " & _
                      " WHERE CODENTREGA = " & CodEntrega & " AND CODVENTA = @CodVenta" & _
                      "  AND CODPRODUCTO = @CodProducto AND CODEMPRESA = " & codEmpresa & " "
        End Select
        Try
            cmd = New SqlCommand(sql, cnn)
            ' Both parameters are always added; type 1's text does not reference @CodProducto, and
            ' SQL Server accepts the extra parameter.
            cmd.Parameters.AddWithValue("@CodVenta", If(CodVenta, ""))
            cmd.Parameters.AddWithValue("@CodProducto", If(CodProducto, ""))
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Return False
        Finally
            ' Closes the connection on both the success path and the error path.
            ser.Cerrar(cnn)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Applies edited delivery quantities in one transaction. Rows whose CodEntrega is "0" become
    ''' new VENTASENTREGA rows, taking CODVENTA, CODEMPRESA and CODSUCURSAL from the sale in VENTAS.
    ''' Other rows get CANTIDAD updated on their existing delivery. New rows read the column
    ''' cantidad and updated rows read CantidadEntregada, so the table needs both columns, and
    ''' Codigo must hold the sale code.
    ''' </summary>
    Public Function Modificar(ByVal cod_entrega As Long, ByVal detalles As DataTable) As Boolean

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()


        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()

        Dim myTrans As SqlClient.SqlTransaction
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntragaMercaderia")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        ' Inserted rows below take FECGRA from GETDATE() on the server.
        b = Microsoft.VisualBasic.Now()
        strFecha = b

        Dim i, t As Integer
        Dim cant_ent As String
        Dim codigoEntrega As String
        Dim nuevo_Codigo As String
        Dim totales As Long

        For i = 0 To detalles.Rows.Count - 1

            ' Codigo is compared with CODVENTA in both statements. CodEntrega is the delivery
            ' code, with "0" marking a row not yet saved. A numeric cell holding 0 also converts
            ' to "0".
            codigoEntrega = detalles.Rows(i).Item("Codigo")
            nuevo_Codigo = detalles.Rows(i).Item("CodEntrega")

            If nuevo_Codigo = "0" Then
                ' Read through cmd, which carries the open transaction.
                cmd.CommandText = "SELECT ISNULL(MAX(CODENTREGA), 0) + 1 FROM VENTASENTREGA"
                ' The maximum is read again for every new row after the previous insert, so new
                ' rows in one call get consecutive codes. Example: with a current maximum of 41,
                ' two new rows get 42 and 43.
                nuevo_Codigo = cmd.ExecuteScalar()

                    cant_ent = detalles.Rows(i).Item("cantidad")
                    ' Same conversion as in insertar: '1.234,50' becomes '1234.50'.
                    cant_ent = cant_ent.Replace(".", "")
                    cant_ent = cant_ent.Replace(",", ".")


                    Me.sql = ""

                    ' INSERT ... SELECT copies the sale's own code, company and branch. If no
                    ' VENTAS row has that code, nothing is inserted and no error is raised.
                    Me.sql = "INSERT INTO VENTASENTREGA " & _
                   "(CODPRODUCTO, CODENTREGA, CANTIDAD, CODVENTA, CODEMPRESA, CODSUCURSAL, FECGRA) " & _
                     "SELECT " & _
                   "" & detalles.Rows(i).Item("Codproducto") & ", " & nuevo_Codigo & ", " & "" & "@cantidad" & ", CODVENTA, CODEMPRESA, CODSUCURSAL, GETDATE() FROM VENTAS WHERE CODVENTA = " & codigoEntrega

                    cmd.CommandText = Me.sql
                    ' Clearing first leaves exactly one @cantidad on the shared command for each
                    ' execution.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@cantidad", If(cant_ent, ""))
                    cmd.ExecuteNonQuery()


            Else


                    cant_ent = detalles.Rows(i).Item("CantidadEntregada")
                    cant_ent = cant_ent.Replace(".", "")
                    cant_ent = cant_ent.Replace(",", ".")

                    Me.sql = ""


                    ' The row to change is identified by sale code and delivery code together.
                    ' Product and company are not part of the match.
                    Me.sql = "UPDATE VENTASENTREGA SET" & _
                         " CANTIDAD = @cantidad " & _
                         "WHERE" & _
                         " CODVENTA = " & codigoEntrega & _
                         " AND" & _
                         " CODENTREGA = " & nuevo_Codigo & ""

                    cmd.CommandText = Me.sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@cantidad", If(cant_ent, ""))
                    cmd.ExecuteNonQuery()
            End If

        Next

        ' Reached only when every row succeeded. An exception inside the loop leaves the function
        ' before this commit.
        myTrans.Commit()
        ser.Cerrar(cnn)
        Return True
    End Function

    ''' <summary>
    ''' Returns one row per sale code that has at least one delivery for the company, in
    ''' ds.Tables(0). GROUP BY collapses sales with several products or deliveries into a single
    ''' row.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()

        da = New SqlDataAdapter
        sql = ""

        sql = " SELECT VE.CODVENTA FROM VENTASENTREGA VE WHERE VE.CODEMPRESA = " & codigo_empresa & " " & _
              " GROUP BY VE.CODVENTA"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)

        Return ds
    End Function

    ''' <summary>
    ''' Returns all columns of every delivery row for one product within one sale of the company.
    ''' </summary>
    Public Function DsDetallesVenta(ByVal codigo_empresa As Long, _
                                      ByVal CodVenta As Long, ByVal CodPRoducto As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()

        da = New SqlClient.SqlDataAdapter
        sql = ""
        sql = " SELECT VE.* FROM VENTASENTREGA VE WHERE VE.CODEMPRESA = " & codigo_empresa & " " & _
              " AND VE.CODVENTA = @CodVenta AND VE.CODPRODUCTO = @CodProducto"

        da = New SqlClient.SqlDataAdapter(sql, cnn)
        da.SelectCommand.Parameters.AddWithValue("@CodVenta", CodVenta)
        da.SelectCommand.Parameters.AddWithValue("@CodProducto", CodPRoducto)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)

        Return ds
    End Function

    ''' <summary>
    ''' Loads the header of one sale: voucher type, sale number, shipping address, branch, date as
    ''' dd/mm/yyyy (style 103), client as 'Nombre, Apellido' and seller. The joins are inner joins,
    ''' so a sale lacking any related row returns no data. On error the message is shown and the
    ''' unfilled DataSet is still returned.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        ser = New BD.ABD
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlClient.SqlDataAdapter
        sql = ""
        ' A NULL shipping address or seller description comes back as an empty string rather than
        ' DBNull.
        Me.sql = " SELECT  T.CODCOMPROBANTE,RTRIM (T.NUMTIPOCOMPRO)NUMTIPOCOMPRO,RTRIM (T.DESCOMPROBANTE) AS DESCOMPROBANTE," & _
  "RTRIM (V.NUMVENTA) AS NUMVENTA,V.CODVENTA,ISNULL (RTRIM (V.DIRENVIO),'') AS DIRECCION,V.CODSUCURSAL, S.NUMSUCURSAL,RTRIM (S.DESSUCURSAL) AS DESSUCURSAL, CONVERT (VARCHAR (10), (V.FECHAVENTA),103) AS FECHAVENTA, V.CODCLIENTE ,C.NUMCLIENTE," & _
  " (RTRIM(C.NOMBRE) + ', ' +RTRIM(C.APELLIDO) ) AS CLIENTE,VEN.CODVENDEDOR,RTRIM (VEN.NUMVENDEDOR) AS NUMVENDEDOR,ISNULL (RTRIM (VEN.DESVENDEDOR),'') AS DESVENDEDOR " & _
  "FROM VENTAS V,TIPOCOMPROBANTE T,  SUCURSAL S , CLIENTES C,VENDEDOR VEN  WHERE(V.CODCOMPROBANTE = T.CODCOMPROBANTE)AND V.CODSUCURSAL = S.CODSUCURSAL AND V.CODCLIENTE = C.CODCLIENTE AND V.CODVENDEDOR = VEN.CODVENDEDOR AND V.CODVENTA =" & codigo_de_busqueda & "  AND V.CODEMPRESA = " & codigo_empresa & " "

        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(cnn)
        End Try

        Return ds
    End Function



    ''' <summary>
    ''' Returns an open reader over the sale's detail lines in LINEANUMERO order. Each line carries
    ''' the product's barcode and description, the sale's shipping address, the quantity delivered
    ''' so far for that product, the highest delivery code of the whole sale and the latest delivery
    ''' date for that product. On error a message is shown and the function returns Nothing.
    ''' </summary>
    Public Function drDetalleVentas(ByVal codigo_venta As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""

        ' Quantities come back as STR text, 15 wide with two decimals and left-padded, so 12.5
        ' reads '          12.50'. Without deliveries, CANTIDADENTREGA is '0', CODENTREGA is 0 and
        ' FECHAENTREGA is the datetime value zero.
        sql = " SELECT VD.CODVENTA, VD.CODPRODUCTO, str (VD.CANTIDADVENTA,15,2) as CANTIDADVENTA, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
              " P.CODMONEDA, P.CODIVA,   isnull((Select (V.DIRENVIO) AS DIR  from VENTAS V where V.CODVENTA = VD.CODVENTA),'') as DIRENVIO, " & _
              " isnull((Select STR (SUM(EM.CANTIDAD),15,2) AS CANTI  from VENTASENTREGA EM where EM.CODVENTA = VD.CODVENTA and EM.CODPRODUCTO = VD.CODPRODUCTO), 0) as CANTIDADENTREGA, " & _
              " isnull((Select MAX(EM.CODENTREGA) AS COD  from VENTASENTREGA EM where EM.CODVENTA = VD.CODVENTA), 0) as CODENTREGA, " & _
              " isnull((Select MAX(EM.FECHAENTREGA) AS FEC  from VENTASENTREGA EM where EM.CODVENTA = VD.CODVENTA and EM.CODPRODUCTO = VD.CODPRODUCTO), 0) as FECHAENTREGA " & _
              " FROM VENTASDETALLE VD, PRODUCTOS P " & _
              " WHERE(VD.CODVENTA = " & codigo_venta & " And VD.CODPRODUCTO = P.CODPRODUCTO) order by VD.LINEANUMERO  "
        Try

            cmd = New SqlCommand(sql, cnn)
            ' CloseConnection makes closing the reader close cnn, so the connection stays open
            ' until the caller closes the reader.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads one product of the company with its classification and account codes. Each related
    ''' number and description is looked up by a correlated subquery scoped to the same company. The
    ''' sale price comes from the PRECIO row for the given branch, client type and currency whose
    ''' priority has ORDEN = 1. Missing lookups give '' for text and 0 for numbers, so a product
    ''' without a price still returns its row, with PRECIOVENTA 0.
    ''' </summary>
    Public Function Productos_Datos(ByVal codigo_de_producto As Long, _
                                    ByVal codigo_empresa As Long, ByVal codigo_sucursal As Long, _
                                    ByVal codigo_tipocli As Long, ByVal codigo_moneda As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        da = New SqlClient.SqlDataAdapter
        cnn = ser.Abrir()

        sql = " "

        ' The arguments are copied once into T-SQL variables so the many subqueries can refer to
        ' @EMPRE, @SUCU, @TIPOCLI and @MONEDAVENTA.
        Me.sql = "DECLARE @EMPRE NUMERIC(9), @SUCU NUMERIC(9), @TIPOCLI NUMERIC(9), @MONEDAVENTA NUMERIC(9) " & _
            "SET @EMPRE = " & codigo_empresa & " SET @SUCU = " & codigo_sucursal & " SET " & _
            "@TIPOCLI = " & codigo_tipocli & " SET @MONEDAVENTA = " & codigo_moneda & " SELECT P.CODPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, P.CODFAMILIA, " & _
            "P.CODLINEA, P.CODRUBRO, P.CODIVA, P.CODMEDIDA, P.CODMONEDA, P.CODESTADOPRODUCTO, ISNULL(P.CUENTAMERCADERIA,0)AS CODCUENTAMERCADERIA , " & _
            "ISNULL(P.CUENTAVENTA,0) AS CODCUENTAVENTA, ISNULL(P.CUENTACOSTO,0) AS CODCUENTACOSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, P.COSTOANTERIOR, " & _
            "ISNULL(P.STOCKMINIMO,0) AS STOCKMINIMO, ISNULL(P.STOCKMAXIMO,0) AS STOCKMAXIMO , P.FECHAINGRESO, ISNULL(RTRIM(P.CODIGOORIGINAL),'') AS CODIGOORIGINAL, " & _
            "ISNULL(P.PORCENCOMI,0) AS PORCENCOMI,P.ULTIMOCOSTO, ISNULL(RTRIM(CAST((SELECT RTRIM(F.NUMFAMILIA) AS NUMFAMILIA FROM FAMILIA F " & _
            "WHERE P.CODFAMILIA = F.CODFAMILIA AND F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMFAMILIA, ISNULL(RTRIM(CAST((SELECT RTRIM(F.DESFAMILIA) AS DESFAMILIA FROM FAMILIA F " & _
            "WHERE P.CODFAMILIA = F.CODFAMILIA AND F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESFAMILIA, ISNULL(RTRIM(CAST((SELECT RTRIM(L.NUMLINEA) AS NUMLINEA FROM LINEA L " & _
            "WHERE P.CODLINEA = L.CODLINEA AND L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMLINEA, ISNULL(RTRIM(CAST((SELECT RTRIM(L.DESLINEA) AS DESLINEA FROM LINEA L " & _
            "WHERE P.CODLINEA = L.CODLINEA AND L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESLINEA, ISNULL(RTRIM(CAST((SELECT RTRIM(R.NUMRUBRO) AS NUMRUBRO FROM RUBRO R " & _
            "WHERE P.CODRUBRO = R.CODRUBRO AND R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMRUBRO, ISNULL(RTRIM(CAST((SELECT RTRIM(R.DESRUBRO) AS DESRUBRO FROM RUBRO R " & _
            "WHERE P.CODRUBRO = R.CODRUBRO AND R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESRUBRO, ISNULL(RTRIM(CAST((SELECT RTRIM(I.NUMIVA) AS NUMIVA FROM IVA I " & _
            "WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMIVA, ISNULL(RTRIM(CAST((SELECT RTRIM(I.DESIVA) AS DESIVA FROM IVA I " & _
            "WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESIVA, ISNULL((SELECT ISNULL(I.PORCENTAJEIVA,0) AS PORCENTAJEIVA FROM IVA I " & _
            "WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE),0) AS PORCENTAJEIVA, ISNULL((SELECT ISNULL(I.COHEFICIENTE,0) AS COHEFICIENTEIVA FROM IVA I " & _
            "WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE),0) AS COHEFICIENTEIVA, ISNULL(RTRIM(CAST((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M " & _
            "WHERE P.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA, ISNULL(RTRIM(CAST((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M " & _
            "WHERE P.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA, ISNULL(RTRIM(CAST((SELECT RTRIM(U.NUMMEDIDA) AS NUMMEDIDA FROM UNIDADMEDIDA U " & _
            "WHERE P.CODMEDIDA = U.CODMEDIDA AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMEDIDA, ISNULL(RTRIM(CAST((SELECT RTRIM(U.DESMEDIDA) AS DESMEDIDA FROM UNIDADMEDIDA U " & _
            "WHERE P.CODMEDIDA = U.CODMEDIDA AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMEDIDA, ISNULL(RTRIM(CAST((SELECT RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADPRODUCTO FROM ESTADOPRODUCTO E " & _
            "WHERE P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMESTADOPRODUCTO, ISNULL(RTRIM(CAST((SELECT RTRIM(E.DESESTADOPRODUCTO) AS DESESTADPRODUCTO FROM ESTADOPRODUCTO E " & _
            "WHERE P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESESTADOPRODUCTO, ISNULL(RTRIM(CAST((SELECT RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO FROM DESCUENTOPRODUCTO D " & _
            "WHERE P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMDESCUENTO, ISNULL((SELECT ISNULL(D.PORCENTAJEDESCUENTO,0) AS PORCENTAJEDESCUENTO FROM DESCUENTOPRODUCTO D " & _
            "WHERE P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE),0) AS PORCENTAJEDESCUENTO, ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA1 FROM PLANCUENTAS PLA " & _
            "WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTAMER, ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA1 FROM PLANCUENTAS PLA " & _
            "WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTAMER, ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA2 FROM PLANCUENTAS PLA " & _
            "WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTAVTA, ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA2 FROM PLANCUENTAS PLA " & _
            "WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTAVTA, ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA3 FROM PLANCUENTAS PLA " & _
            "WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTACOSTO, ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA3 FROM PLANCUENTAS PLA " & _
            "WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTACOSTO, ISNULL((SELECT ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA FROM PRECIO PR, PRECIOPRIORIDAD PP " & _
            " WHERE P.CODPRODUCTO = PR.CODPRODUCTO AND PR.CODEMPRESA = @EMPRE AND PR.CODSUCURSAL = @SUCU AND PR.CODTIPOCLIENTE = @TIPOCLI AND PR.CODMONEDA = @MONEDAVENTA AND PR.CODPRIORIDAD = PP.CODPRIORIDAD AND PP.ORDEN = 1),0) AS PRECIOVENTA " & _
        "FROM PRODUCTOS P WHERE P.CODPRODUCTO = " & codigo_de_producto & " AND P.CODEMPRESA = " & codigo_empresa & ""


        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)

        Return ds
    End Function

    ''' <summary>
    ''' Returns the delivered total of one product in one sale as padded STR text. Example:
    ''' deliveries of 2 and 3.5 give '           5.50'. With no deliveries, SUM is NULL and ISNULL
    ''' turns the result into '0'.
    ''' </summary>
    Public Function Producto_TotalEnt(ByVal codigo_venta As Long, _
                              ByVal codigo_de_producto As Long, ByVal CodEmpresa As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Me.sql = "SELECT ISNULL (STR (SUM (VD.CANTIDAD),15,2),0) AS ENTREGADATOTAL " & _
                 "FROM VENTASENTREGA VD WHERE   VD.CODVENTA = " & codigo_venta & " " & _
                 "AND VD.CODPRODUCTO = " & codigo_de_producto & "  " & _
                 " AND  VD.CODEMPRESA = " & CodEmpresa & " "
        Try
            Dim totalentregado As String
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                totalentregado = dr("ENTREGADATOTAL")
                Return totalentregado
            Catch ex As Exception
            Finally
                ' Runs even after the Return above, so the reader and connection are closed before
                ' the value reaches the caller.
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reader over the product's sold quantity in the sale as trimmed text with two decimals, so 8
    ''' reads '8.00'. Closing the reader closes the connection.
    ''' </summary>
    Public Function Producto_Ventas(ByVal codigo_de_producto As Long, _
                                    ByVal codigo_venta As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""

        Me.sql = "SELECT   RTRIM (STR (VD.CANTIDADVENTA,15,2))  AS CANTIDADVENTA FROM VENTASDETALLE VD WHERE VD.CODPRODUCTO = " & codigo_de_producto & " AND VD.CODVENTA = " & codigo_venta & " "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception

        Finally

        End Try
    End Function


    ''' <summary>
    ''' Reader listing each delivery of the product in the sale, with the branch description, the
    ''' date as dd/mm/yyyy and the quantity as padded STR text. The join to SUCURSAL drops
    ''' deliveries whose branch has no row there.
    ''' </summary>
    Public Function drTotalVentas(ByVal codigo_empresa As Long, ByVal CodVenta As Long, ByVal CodProducto As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Me.sql = " SELECT VE.CODENTREGA, VE.CODSUCURSAL,RTRIM (S.DESSUCURSAL)AS DESSUCURSAL, CONVERT (VARCHAR (10),VE.FECHAENTREGA,103) AS FECHAENTREGA, STR (VE.CANTIDAD,15,2) " & _
                  "AS CANTIDAD      FROM VENTASENTREGA VE, SUCURSAL S  " & _
                  " WHERE VE.CODVENTA = " & CodVenta & " And VE.CODPRODUCTO = " & CodProducto & " And VE.CODEMPRESA = " & codigo_empresa & " " & _
                  " AND VE.CODSUCURSAL =S.CODSUCURSAL "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Pending quantity is sold minus delivered, as padded STR text. Example: sold 10 and delivered
    ''' 6.5 gives '3.50'; sold 4 and delivered 5 gives '-1.00'. When the product is not in the sale
    ''' the subtraction is NULL and the result is '0'. The query returns a single row, so the loop
    ''' keeps that value.
    ''' </summary>
    Public Function Entrega_Ventas(ByVal codigo_de_producto As Long, _
                                    ByVal codigo_venta As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Dim pendiente As String
        Me.sql = " SELECT ISNULL(STR(((SELECT VD.CANTIDADVENTA FROM VENTASDETALLE VD " & _
                    "WHERE VD.CODVENTA = " & codigo_venta & " AND VD.CODPRODUCTO = " & codigo_de_producto & " ) - " & _
                    "(SELECT ISNULL ((SUM (VE.CANTIDAD)),0)FROM VENTASENTREGA VE WHERE VE.CODPRODUCTO =" & codigo_de_producto & "  " & _
                    "AND VE.CODVENTA = " & codigo_venta & ")),15,2),0)as PENDIENTE"
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Do While dr.Read
                pendiente = dr("PENDIENTE")
            Loop
            Return pendiente
        Catch ex As Exception

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed highest NUMSUCURSAL among branches where this product of the sale was
    ''' delivered. MAX on text picks the alphabetically greatest value. The result is a single space
    ''' when there is no delivery. The join to VENTASDETALLE only requires the sale line to exist.
    ''' </summary>
    Public Function Entrega_Suc(ByVal codigo_de_producto As Long, _
                                    ByVal codigo_venta As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Dim sucursales As String
        Me.sql = " SELECT  isnull((Select RTRIM(MAX(S.NUMSUCURSAL)) AS DESSUC " & _
                " from VENTASENTREGA EM, SUCURSAL S,VENTASDETALLE VD " & _
                " where EM.CODVENTA = VD.CODVENTA and EM.CODPRODUCTO = VD.CODPRODUCTO AND EM.CODSUCURSAL = S.CODSUCURSAL AND EM.CODPRODUCTO =" & codigo_de_producto & " " & _
                " AND EM.CODVENTA = " & codigo_venta & " " & _
                "  ), ' ') as DESCRISUCURSALENTREGA  "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Do While dr.Read
                sucursales = dr("DESCRISUCURSALENTREGA")
            Loop
            Return sucursales
        Catch ex As Exception

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Sold quantity of the product in the sale as a Decimal. Val parses the STR text, skipping the
    ''' padding and reading the dot as the decimal point under any culture, so '   12.50' gives
    ''' 12.5. The result is 0 when the line is absent, and the last line read wins if the product
    ''' appears more than once.
    ''' </summary>
    Public Function Total_Ventas(ByVal codigo_de_producto As Long, _
                                  ByVal codigo_venta As Long) As Decimal
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Dim ventas As Decimal
        Me.sql = "SELECT STR (VD.CANTIDADVENTA,15,2) AS CANTIDADVENTA FROM VENTASDETALLE VD WHERE VD.CODPRODUCTO = " & codigo_de_producto & " AND VD.CODVENTA = " & codigo_venta & " "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Do While dr.Read
                ventas = Val(dr("CANTIDADVENTA"))
            Loop
            Return ventas
        Catch ex As Exception

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    'Carga los Comprobantes
    Public Function CargarComprobantes(ByVal codigo_empresa As Long, ByVal condicion As String) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""

        sql = "SELECT V.CODVENTA, V.CODCLIENTE, V.CODMONEDA, V.CODCOMPROBANTE, V.CODSUCURSAL, " & _
                "V.FECHAVENTA, ISNULL(V.TOTALEXENTA, 0) AS TOTALEXENTA, ISNULL(V.TOTALGRAVADA, 0) AS TOTALGRAVADA, " & _
                "ISNULL(V.TOTALIVA, 0) AS TOTALIVA, ISNULL(V.TOTALDESCUENTO, 0) AS TOTALDESCUENTO, " & _
                "ISNULL(V.COTIZACION1, 0) AS COTIZACION1, ISNULL(V.COTIZACION2, 0) AS COTIZACION2, V.NUMVENTA, " & _
                "V.FECGRA, ISNULL(V.TIPOVENTA, 0) AS TIPOVENTA, V.MODALIDADPAGO, V.CODVENDEDOR, RTRIM(VD.NUMVENDEDOR) AS NUMVENDEDOR, " & _
                "RTRIM(VD.DESVENDEDOR) AS DESVENDEDOR, " & _
                "RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, " & _
                "(RTRIM(C.APELLIDO)+', ' + RTRIM(C.NOMBRE)) AS NOMBRECLIENTE, " & _
                "ISNULL(C.DIASVENCIMIENTO, 0) AS DIASVENCIMIENTO, " & _
                "RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
                "ISNULL(V.PORCENTAJEDESCUENTO, 0) AS PORCENTAJEDESCUENTO, V.ESTADO " & _
                "FROM VENTAS V, CLIENTES C, MONEDA M, SUCURSAL S, TIPOCOMPROBANTE TC, VENDEDOR VD " & _
                "WHERE V.CODEMPRESA = " & codigo_empresa & " AND V.CODCLIENTE = C.CODCLIENTE " & _
                "AND V.CODMONEDA = M.CODMONEDA AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODSUCURSAL = S.CODSUCURSAL " & _
                "AND V.CODVENDEDOR = VD.CODVENDEDOR AND V.ESTADO = 9 "
        ' The base text ends with a space, so condicion can begin directly with AND or ORDER BY.
        ' An empty string leaves the query as it is.
        sql += condicion
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the sale's currency code from the first row read, or 0 when the sale does not exist.
    ''' </summary>
    Public Function DevuelveMoneda(ByVal codVenta As Long) As Long
        Dim cmd As New SqlClient.SqlCommand
        ser = New BD.ABD
        Dim dr As SqlClient.SqlDataReader
        Dim codMoneda As Long

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()

        sql = ""
        sql = "SELECT CODMONEDA FROM VENTAS WHERE CODVENTA = " & codVenta & ""

        cmd.Connection = cnn
        cmd.CommandText = sql

        Try
            dr = cmd.ExecuteReader
            While dr.Read
                codMoneda = dr("CODMONEDA")
                Exit While
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            dr.Close()
            ser.Cerrar(cnn)
        End Try
        Return codMoneda
    End Function

    ''' <summary>
    ''' Total delivered of one product across all sales of the company, found through the join to
    ''' VENTAS and whatever their ESTADO. The result is rounded to two decimals, and is 0 when
    ''' nothing was delivered.
    ''' </summary>
    Public Function TotalgeneralEntregado(ByVal codigo_de_producto As Long, _
                              ByVal CodEmpresa As Long) As Decimal
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Me.sql = "SELECT ISNULL(SUM (VD.CANTIDAD),0) AS ENTREGADATOTAL " & _
                 "FROM VENTASENTREGA VD, ventas V WHERE VD.CODPRODUCTO = " & codigo_de_producto & " " & _
                 "  AND V.CODVENTA=VD.CODVENTA AND V.CODEMPRESA = " & CodEmpresa & "  "
        Try
            Dim totalentregado As String
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' Math.Round without a MidpointRounding argument rounds halves to the even digit.
                ' The value then passes through a String before CDec.
                totalentregado = Math.Round(dr("ENTREGADATOTAL"), 2)
                Return CDec(totalentregado)
            Catch ex As Exception
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Total sold of one product over the company's sales with ESTADO = 0, rounded to two decimals.
    ''' It is 0 when there are none, because ISNULL keeps SUM from returning NULL.
    ''' </summary>
    Public Function TotalgeneralVendido(ByVal codigo_de_producto As Long, _
                               ByVal codigo_empresa As Long) As Decimal
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        Dim total_cant_vendido As Decimal
        Me.sql = "SELECT ISNULL(SUM (VD.CANTIDADVENTA),0) AS CANTIDADVENTA FROM VENTASDETALLE VD, ventas v  WHERE VD.CODPRODUCTO = " & codigo_de_producto & " " & _
                "AND V.CODEMPRESA = " & codigo_empresa & "  AND VD.CODVENTA = V.CODVENTA AND V.ESTADO = 0 "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Do While dr.Read
                total_cant_vendido = Math.Round(dr("CANTIDADVENTA"), 2)
            Loop
            Return total_cant_vendido
        Catch ex As Exception

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

End Class
