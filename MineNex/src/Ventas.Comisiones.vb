' Loads price lists, order headers and lines, and the payment lines of a cash receipt into named
' DataTables, and writes commission values for a sale inside a transaction together with an audit
' record. The read methods share one pattern: open a connection, clear their table, build the SQL
' into the shared sql field, fill through the shared adapter da, and close in Finally. Each read
' method returns the same table instance on every call, so a new call overwrites rows a caller
' still holds. The two update methods commit only after the audit insert succeeds and otherwise
' roll back and return False. Because cmd, da, sql, sqlc and cnn are shared fields, calls on one
' instance must not overlap.
Imports BD.ABD
Imports Funcion.Funcion
Imports TalsaTra.TalsaTra
Imports System.Data.SqlClient
Imports System.Globalization
Imports Funcion.Cadenas
Imports SentAuditoria.Auditoria

Partial Public Class Ventas
    ''' <summary>
    ''' Opens and closes every connection used below, either filling a passed connection or
    ''' returning a new one.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim ser2 As New BD.ABD
    Dim max As New Funcion.Funcion
    ''' <summary>
    ''' Supplies the Descripcion_Tabla lookups that turn codes (branch, voucher type, currency,
    ''' client) into the readable text stored in audit records.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas
    Dim sentdetpc As New TalsaTra.TalsaTra
    Dim formato As New CultureInfo("es-PY", True)

    ''' <summary>
    ''' Records audit movements; both update methods hand it the command that carries their open
    ''' transaction.
    ''' </summary>
    Dim auditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' The named tables are created once here and then cleared and refilled by the read methods, so
    ''' callers always receive these same instances.
    ''' </summary>
    Public Sub New()
        ser = New BD.ABD
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        dtDetalle = New DataTable("DETALLE")
        dtProducto = New DataTable("PRODUCTO")
        dtPrioridad = New DataTable("PRIORIDAD")
        dtPrecio = New DataTable("PRECIO")
        dtFormaCobro = New DataTable("FORMACOBRO")
        dtCheque = New DataTable("CHEQUE")
        dtTarjeta = New DataTable("TARJETA")
        dtNotaCredito = New DataTable("NOTACREDITO")
        dt = New DataTable
        cmd = New SqlClient.SqlCommand
        sqlc = New SqlClient.SqlConnection
    End Sub

#Region "  F U N C I O N E S "
    Public Function ProductoPrecio(ByVal codigo_de_producto As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Long) As DataTable
        ser.Abrir(sqlc)
        ' Fill appends rows, so without this clear the prices of the previous product would remain
        ' in the returned table.
        dtPrecio.Rows.Clear()
        sql = ""
        If codigo_sucursal <> 0 Then
            sql = "DECLARE @EMPRE NUMERIC(9), @SUCU NUMERIC(9) " & _
            "SET @EMPRE = " & codigo_empresa & " " & _
            "SET @SUCU = " & codigo_sucursal & " " & _
            "SELECT PR.CODPRODUCTO, PR.CODTIPOCLIENTE, " & _
            "PR.CODPRIORIDAD, PR.CODMONEDA, ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA " & _
            "FROM PRECIO PR " & _
            "WHERE PR.CODPRODUCTO = " & codigo_de_producto & " " & _
            "AND PR.CODEMPRESA = @EMPRE "
        Else
            sql = "SELECT PR.CODPRODUCTO, PR.CODTIPOCLIENTE, " & _
            "PR.CODPRIORIDAD, PR.CODMONEDA, ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA " & _
            "FROM PRECIO PR " & _
            "WHERE PR.CODPRODUCTO = " & codigo_de_producto & " AND PR.CODEMPRESA = " & codigo_empresa & " "
        End If
        ' On failure the message is shown and the table comes back empty; the Finally block closes
        ' the connection either way.
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtPrecio)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtPrecio
    End Function


#End Region

#Region " A U D I T O R I A "
    ''' <summary>
    ''' Stores importes as PROMEDIOCOMISION on one VENTAS row and writes an audit record in the same
    ''' transaction. Returns True only after commit; any failure rolls back and returns False. Most
    ''' of the remaining arguments only feed the audit text.
    ''' </summary>
    Public Function ActualizaPromedioComision(ByVal cod_venta As Long, _
                                     ByVal codigo_sucursal As Long, ByVal detalles As DataTable, _
                                     ByVal detcobranza As DataTable, _
                                     ByVal codcomprobante As Long, _
                                     ByVal codempresa As Long, _
                                     ByVal numero As String, _
                                     ByVal codmoneda As Long, _
                                     ByVal cotizacion1 As String, _
                                     ByVal cotizacion2 As String, _
                                     ByVal fecha As String, _
                                     ByVal codCliente As Long, _
                                     ByVal clientes As String, _
                                     ByVal importes As String, _
                                     ByVal codusuario As Long) As Boolean

        ser.Abrir(sqlc)
        ' The transaction is named so the rollback below can refer to it by the same name.
        Dim transaction As SqlClient.SqlTransaction = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizaPromedioComision")
        cmd.Connection = sqlc
        ' SqlClient refuses to execute a command on a connection with a pending local transaction
        ' unless the command is bound to it, so this assignment must precede ExecuteNonQuery.
        cmd.Transaction = transaction
        Try
            ' Converts the local number format to the invariant one: "1.234,56" becomes "1234,56"
            ' and then "1234.56". The order matters, because turning commas into dots first would
            ' let the next step strip the decimal point as well.
            importes = importes.Replace(".", "")
            importes = importes.Replace(",", ".")
            sql = ""
            sql = "UPDATE VENTAS SET PROMEDIOCOMISION = @PROMEDIOCOMISION " & _
                  "WHERE CODVENTA = " & cod_venta & " "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PROMEDIOCOMISION", importes)
            cmd.ExecuteNonQuery()
            ' The audit insert reuses cmd, so leftover parameters are cleared before it runs.
            cmd.Parameters.Clear()
            ' A failure in the lookups or the audit insert lands in the Catch, so the commission
            ' update is rolled back with it.
            auditoria.InsertarMovimiento("Ventas",
                                           sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codempresa),
                                           sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & " ACTUALIZA PROMEDIO COMISION. ",
                                           numero,
                                           sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa),
                                           cotizacion1,
                                           cotizacion2,
                                           fecha, Now.ToShortDateString, "ACTUALIZA PROMEDIO COMISION : ", importes,
                                           detalles.Rows.Count,
                                           0, 0, 0, codusuario, codempresa, cmd)
            transaction.Commit()
            Return True
        Catch ex As Exception
            ' The rollback can itself fail, for example when the connection is already broken;
            ' that SqlException is swallowed and both paths return False.
            Try
                transaction.Rollback("ActualizaPromedioComision")
            Catch ex2 As SqlClient.SqlException
                If transaction.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after either Return, so the connection is closed whether the commit succeeded
            ' or not.
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Updates PORCENCOMI on each line of a sale from the detalles rows, matching lines by product,
    ''' then writes one audit record and commits. Returns True on commit and False after a rollback.
    ''' Most arguments are used only in the audit text. It opens its own connection through
    ''' ser.Abrir instead of using sqlc.
    ''' </summary>
    Public Function ModificarComision(ByVal cod_venta As Long, _
                                      ByVal codMoneda As Long, ByVal codUsuario As Long, _
                                      ByVal codEmpresa As Long, _
                                      ByVal codSucursal As Integer, ByVal codCliente As Long, _
                                      ByVal codComprobante As Integer, ByVal numVenta As String, _
                                      ByVal fechaVenta As Date, ByVal cotizacion1 As String, _
                                      ByVal cotizacion2 As String, ByVal total_exenta As String, _
                                      ByVal total_gravada As String, ByVal total_iva As String, _
                                      ByVal total_descuento As String, ByVal porcendescuento As String, _
                                      ByVal codvendedor As Integer, ByVal estado As Integer, _
                                      ByVal tipoVenta As String, ByVal detalles As DataTable, _
                                      ByVal detcobranza As DataTable, ByVal modalidad As String, _
                                      ByVal codigo_ip As String, _
                                      ByVal tipoprecio As Integer, ByVal direnvio As String, _
                                      ByVal codigo_ip2 As String, ByVal codCompro As Integer, _
                                      ByVal comisionprofesional As String, ByVal codClienteprofesional As String, _
                                      ByVal codruta As Long, ByVal codcondicion As Long, ByVal codlista As Long, _
                                      ByVal codchofer As Long, ByVal numSucursal As Integer, _
                                      ByVal promedioComision As String, ByVal numSucursalPertenece As String, _
                                       Optional ByVal codpresupuesto As Long = 0) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        ' This local command shadows the shared cmd field, so this method leaves the shared
        ' command untouched.
        Dim cmd As SqlClient.SqlCommand = cnn.CreateCommand
        Dim transaction As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comisionventas")
        cmd.Connection = cnn
        cmd.Transaction = transaction
        b = Now
        strFecha = b

        Try

            ' Every row needs porcencomi and Codproducto columns. With an empty table no line is
            ' updated, but the audit record is still written with a count of 0 and the transaction
            ' commits. If a product appears in two rows, each update hits every line of that
            ' product, so the last row's value wins.
            For i As Integer = 0 To detalles.Rows.Count - 1
                ' A DBNull here cannot convert to String; the exception rolls the whole batch back
                ' and the method returns False. The conversion below maps "1.250,75" to "1250.75"
                ' and "12,5" to "12.5".
                Dim stComision As String = detalles.Rows(i)("porcencomi")
                stComision = stComision.Replace(".", "")
                stComision = stComision.Replace(",", ".")
                sql = ""
                sql = "UPDATE VENTASDETALLE SET PORCENCOMI = @PORCENCOMI " & _
                "WHERE CODVENTA = " & cod_venta & " AND CODPRODUCTO = @CODPRODUCTO  "
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PORCENCOMI", stComision)
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i)("Codproducto"))
                cmd.ExecuteNonQuery()
            Next
            ' Clears the last loop parameters before cmd is reused for the audit insert.
            cmd.Parameters.Clear()

            '-------------- INSERTAR - AUDITORIA ------------------

            auditoria.InsertarMovimiento("Ventas - Actualización de Comisión", _
                                        sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                        sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ", _
                                        numVenta, _
                                        sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), _
                                        cotizacion1, _
                                        cotizacion2, _
                                        fechaVenta, Now.ToShortDateString, "CLIENTE : " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", codCliente, codEmpresa), _
                                        "0", detalles.Rows.Count, 0, 1, 0, codUsuario, codEmpresa, cmd)
            '------------------- F I N  A U D I T O R I A --------

            transaction.Commit()
            Return True
        Catch ex As Exception
            Try
                ' Same handling as in ActualizaPromedioComision: a failed rollback is swallowed
                ' and False is returned.
                transaction.Rollback("Comisionventas")
            Catch ex2 As SqlClient.SqlException
                If transaction.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

#End Region

#Region "RECORRER"

    ''' <summary>
    ''' Returns the header of one order together with the descriptions of its client, currency,
    ''' seller, branch, voucher type, payment condition, price list and user. Every join is INNER,
    ''' so an order missing any of these referenced rows returns no rows. FECHAPEDIDO comes back as
    ''' a dd/mm/yyyy string through style 103.
    ''' </summary>
    Public Function RecorrerDescripcionPedido(ByVal codPedido As Long) As DataTable
        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""
        sql = "SELECT P.CODPEDIDO, P.CODCLIENTE, P.CODMONEDA, " & _
             "P.CODCOMPROBANTE, P.CODSUCURSAL, CONVERT(VARCHAR(10), P.FECHAPEDIDO, 103) AS FECHAPEDIDO, " & _
             "P.TOTALEXENTA, P.TOTALGRAVADA, P.TOTALIVA, P.TOTALDESCUENTO, " & _
             "P.COTIZACION1, P.COTIZACION2, P.NUMPEDIDO, P.FECGRA, " & _
             "P.TIPOPEDIDO, P.MODALIDADPAGO, P.CODVENDEDOR, RTRIM(U.DESUSUARIO) AS USUARIO, " & _
             "RTRIM(VD.NUMVENDEDOR) AS NUMVENDEDOR, " & _
             "RTRIM(VD.DESVENDEDOR) AS DESVENDEDOR, " & _
             "RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, " & _
             "(RTRIM(C.APELLIDO)+', ' + RTRIM(C.NOMBRE)) AS NOMBRECLIENTE, " & _
             "RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
             "RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
             "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
             "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
             "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
             "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, P.PORCENTAJEDESCUENTO, " & _
             "P.ESTADO, P.TIPOPRECIO, P.DIRENVIO, " & _
             "RTRIM(CP.NUMCONDICION) AS NUMCONDICION, P.CODCONDICION, " & _
             "RTRIM(CP.DESCONDICION) AS DESCONDICION, " & _
             "RTRIM(TL.NUMLISTA) AS NUMLISTA, P.CODLISTA, RTRIM(TL.DESLISTA) AS DESLISTA " & _
             "FROM PEDIDO P " & _
             "INNER JOIN CLIENTES C ON P.CODCLIENTE = C.CODCLIENTE " & _
             "INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
             "INNER JOIN VENDEDOR VD ON P.CODVENDEDOR = VD.CODVENDEDOR " & _
             "INNER JOIN SUCURSAL S ON P.CODSUCURSAL = S.CODSUCURSAL " & _
             "INNER JOIN TIPOCOMPROBANTE TC ON P.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
             "INNER JOIN CONDICIONPAGO CP ON P.CODCONDICION = CP.CODCONDICION " & _
             "INNER JOIN TIPOLISTA TL ON P.CODLISTA = TL.CODLISTA " & _
             "INNER JOIN USUARIO U ON U.CODUSUARIO = P.CODUSUARIO " & _
             "WHERE P.CODPEDIDO = " & codPedido & ""
        ' On error the message is shown and the table is returned as filled so far.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
    ''' <summary>
    ''' Returns the lines of one order sorted by LINEANUMERO, with product text and IVA rate. DESC
    ''' is a reserved word, hence the brackets. The same column is returned twice, as DESC and as
    ''' DESCUENTOLINEA. A null COSTOPROMEDIO becomes 0 and a null DESPRODUCTO becomes an empty
    ''' string. Lines whose product or IVA row is missing are dropped by the inner joins.
    ''' </summary>
    Public Function RecorrerDetallePedido(ByVal codPedido As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""
        sql = "SELECT V.CODPEDIDO, V.CODPRODUCTO, " & _
            "V.CANTIDADPEDIDO, " & _
            "ISNULL(V.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " & _
            "V.PRECIOVENTABRUTO, V.PRECIOVENTANETO, V.PRECIOVENTALISTA, " & _
            "V.COSTOULTIMO, V.IVA, V.[DESC], " & _
            "V.PORCENCOMI, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
            "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
            "P.CODMONEDA, " & _
            "P.CODIVA, " & _
            "I.COHEFICIENTE, " & _
            "V.[DESC] AS DESCUENTOLINEA, " & _
            "V.LINEANUMERO, " & _
            "I.PORCENTAJEIVA " & _
            "FROM PEDIDODETALLE V " & _
            "INNER JOIN PRODUCTOS P ON V.CODPRODUCTO = P.CODPRODUCTO " & _
            "INNER JOIN IVA I ON I.CODIVA = P.CODIVA " & _
            "WHERE V.CODPEDIDO = " & codPedido & " " & _
            "ORDER BY V.LINEANUMERO"
        ' On error the message is shown and the table is returned as filled so far; the connection
        ' is closed in Finally.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function
    ''' <summary>
    ''' Returns the card payments of one cash receipt. LINEA is CODFORMACOBRO, so each row can be
    ''' matched to its line from DsRecorrerFormasCobro. Cards whose type has no TIPOTARJETA row are
    ''' dropped by the inner join.
    ''' </summary>
    Public Function DsRecorrerTarjeta(ByVal CodigoIngreso As Long) As DataTable
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        dtTarjeta.Rows.Clear()
        sql = ""
        sql = " SELECT CT.CODFORMACOBRO AS LINEA, " & _
            "CT.CODTARJETA AS CODTARJETA,  " & _
            "RTRIM(T.NUMTIPOTARJE) AS TIPOTARJETA, " & _
            "RTRIM(LTRIM(CT.NUMTARJETA)) AS NUMERO  " & _
            "FROM CAJATARJETAS CT " & _
            "INNER JOIN TIPOTARJETA T ON CT.CODTARJETA = T.CODTARJETA " & _
            " WHERE CT.CODINGRESO = " & CodigoIngreso & " " & _
            "ORDER BY CODFORMACOBRO"
        Try
            ' The shared command is pointed at the connection returned by ser.Abrir before the
            ' adapter takes it.
            cmd.Connection = cnn
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtTarjeta)

        Catch ex As System.Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(cnn)
        End Try
        Return dtTarjeta
    End Function
    ''' <summary>
    ''' Returns the cheques of one cash receipt keyed by LINEA. The bank join is INNER, so cheques
    ''' with an unknown bank are dropped. The state join is LEFT, so cheques without a state still
    ''' appear with null NUMESTADO and DESESTADO. VENCIMIENTO is a dd/mm/yyyy string.
    ''' </summary>
    Public Function DsRecorrerCheque(ByVal CodigoIngreso As Long) As DataTable
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        dtCheque.Rows.Clear()
        sql = ""
        sql = " SELECT C.CODFORMACOBRO AS LINEA, " & _
            " C.CODBANCO AS CODBANCO, " & _
            " RTRIM(B.DESBANCO)AS BANCO, " & _
            " RTRIM(C.NUMCHEQUE) AS NUMERO, " & _
            " C.CODESTADO AS CODESTADO, " & _
            "CHE.NUMESTADO AS NUMESTADO, " & _
            "CHE.DESESTADO AS DESESTADO, " & _
            " RTRIM(C.LIBRADOR) AS LIBRADOR, " & _
            " CONVERT(VARCHAR(10), C.FECHAVCTO, 103) AS VENCIMIENTO " & _
            " FROM CAJACHEQUESRECIBIDOS C " & _
            " INNER JOIN BANCO B ON C.CODBANCO = B.CODBANCO " & _
            " LEFT OUTER JOIN ESTADOCHEQUE CHE ON CHE.CODESTADO = C.CODESTADO" & _
            " WHERE C.CODINGRESO = " & CodigoIngreso & " " & _
            "ORDER BY CODFORMACOBRO "
        Try
            cmd.Connection = cnn
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCheque)

        Catch ex As System.Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(cnn)
        End Try
        Return dtCheque
    End Function

    ''' <summary>
    ''' Returns the credit notes applied in one cash receipt, keyed by LINEA like the other payment
    ''' readers.
    ''' </summary>
    Public Function DsRecorrerNotaCredito(ByVal CodigoIngreso As Long) As DataTable
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        dtNotaCredito.Rows.Clear()
        sql = ""
        sql = "SELECT NC.CODFORMACOBRO AS LINEA, NC.NUMNOTACREDITO AS NUMERO " & _
             "FROM CAJANOTACREDITO NC " & _
             "WHERE CODINGRESO = " & CodigoIngreso & " " & _
             "ORDER BY CODFORMACOBRO"
        Try
            cmd.Connection = cnn
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtNotaCredito)

        Catch ex As System.Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(cnn)
        End Try
        Return dtNotaCredito
    End Function
    ''' <summary>
    ''' Returns the payment lines of one cash receipt with form and currency codes, exchange rates
    ''' and amount. Form and currency use INNER joins, so lines without them are dropped. The
    ''' receipt and cash-box joins are LEFT, so a line without them still appears, with NUMCAJA null
    ''' and NUMEROCAJA an empty string.
    ''' </summary>
    Public Function DsRecorrerFormasCobro(ByVal CodigoIngreso As Long) As DataTable
        ser.Abrir(sqlc)
        dtFormaCobro.Rows.Clear()
        sql = ""
        sql = "SELECT FC.CODFORMACOBRO AS LINEA, FC.CODFORCOBRO AS CODFORCOBRO, " & _
            " RTRIM(TF.NUMFORCOBRO) AS NUMFORCOBRO, " & _
            " FC.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
            " FC.COTIZACION1 AS COTIZACION1, FC.COTIZACION2 AS COTIZACION2, FC.IMPORTE AS IMPORTE," & _
            " CI.NUMCAJA AS NUMCAJA , ISNULL( C.NUMEROCAJA,'') AS NUMEROCAJA" & _
            " FROM CAJAFORMACOBRO FC " & _
            " INNER JOIN TIPOFORMACOBRO TF ON FC.CODFORCOBRO = TF.CODFORCOBRO " & _
            " INNER JOIN MONEDA M ON FC.CODMONEDA = M.CODMONEDA" & _
            " LEFT OUTER JOIN CAJAINGRESOS CI ON CI.CODINGRESO = FC.CODINGRESO" & _
            " LEFT OUTER JOIN CAJA C ON C.NUMCAJA = CI.NUMCAJA " & _
            " WHERE FC.CODINGRESO = " & CodigoIngreso & " " & _
            "ORDER BY CODFORMACOBRO "
        ' Same failure handling as the other readers: the message is shown, the table returned as
        ' filled, and sqlc closed.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtFormaCobro)

        Catch ex As System.Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtFormaCobro
    End Function

#End Region
End Class
