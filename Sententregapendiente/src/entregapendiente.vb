Imports BD
Imports System.Data.SqlClient
Imports Funcion.Funcion
Imports Funcion.Cadenas
Imports TalsaTra.TalsaTra
''' <summary>
''' Methods need no call order: each gets its own connection and rebuilds its own SQL text, so none
''' depends on another having run first.
''' </summary>
Public Class entregapendiente

    ''' <summary>
    ''' Statement text under construction. Methods without a local sql overwrite it before every
    ''' command, so nothing from an earlier call is ever executed again.
    ''' </summary>
    Dim sql As String
    Dim cmd As SqlCommand
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Provides the connection through Abrir and releases it through Cerrar. Several methods
    ''' replace it with a new instance before asking for a connection.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim cnn As SqlConnection
    ''' <summary>
    ''' This connection and ser2 are used only by DsIva and DsDescuento, so those lookups never
    ''' replace cnn while another method holds it.
    ''' </summary>
    Dim cnn2 As SqlConnection
    Dim ser2 As New BD.ABD
    Dim max As New Funcion.Funcion
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas
    Dim sentdetpc As New TalsaTra.TalsaTra
    Dim codA As Long
    Dim costo_promedio As Decimal
    Dim ds As DataSet
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Timestamp text written into FECGRA. It is rebuilt from b at the start of each writing method
    ''' in the yyyyMMdd HH:mm:ss layout with invariant culture, so the literal does not depend on
    ''' the machine's regional settings.
    ''' </summary>
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    Dim b As DateTime
    Public mIVA As DataTable
    ''' <summary>
    ''' Creates one sale header and all its detail lines in a single transaction. It returns the new
    ''' CODVENTA, or 0 after a failure and rollback. Each row of detalles must carry cantidad,
    ''' precioventabruto, precioventaneto, precioventalista, costopromedio, ultimocosto, poriva,
    ''' pordesc, porcencomi, Codproducto and codmoneda. Amounts come as text with "." for thousands
    ''' and "," for decimals.
    ''' </summary>
    Public Function insertar(ByVal codMoneda As Long, _
                             ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, _
                             ByVal codSucursal As Integer, _
                             ByVal codCliente As Long, _
                             ByVal codComprobante As Integer, _
                             ByVal numVenta As String, _
                             ByVal fechaVenta As Date, _
                             ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, _
                             ByVal total_exenta As String, _
                             ByVal total_gravada As String, _
                             ByVal total_iva As String, _
                             ByVal total_descuento As String, _
                             ByVal porcendescuento As String, _
                             ByVal codvendedor As Integer, _
                             ByVal estado As Integer, _
                             ByVal tipoVenta As String, _
                             ByVal detalles As DataTable, _
                             ByVal detcobranza As DataTable, _
                             ByVal modalidad As String, _
                             ByVal codigo_ip As String, _
                             ByVal tipoprecio As Integer, _
                             ByVal direnvio As String, _
                             ByVal codigo_ip2 As String, _
                             ByVal codCompro As Integer, _
                             ByVal comisionprofesional As String, _
                             ByVal codClienteprofesional As String, _
                              Optional ByVal codpresupuesto As Long = 0) As Long

        ' A local command is used here instead of the class field, so the header parameters added
        ' below belong only to this call.
        Dim cmd As New SqlCommand
        ser = New BD.ABD
        cnn = New SqlConnection
        ' BeginTransaction below needs the connection that Abrir returns to be open already.
        cnn = ser.Abrir()
        costo_promedio = 0
        Dim cod As Long
        Dim Trans As SqlTransaction
        Dim precio_neto As String
        Dim precio_lista As String
        Dim precio_bruto As String
        Dim cantidad As String
        Dim costoPromedio As String
        Dim costo_ultimo As String
        Dim iva As String
        Dim descuento As String
        Dim porcencomi As String
        ' The argument is text compared with a number, so "0" matches. It is swapped for the
        ' marker text NULL, and that marker later sends DBNull to CODCLIENTEPROFESIONAL instead of
        ' a code.
        If codClienteprofesional = 0 Then
            codClienteprofesional = "NULL"
        End If
        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)

        ' The transaction name given here is the same one passed to Rollback in the Catch block.
        Trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")

        cmd.Connection = cnn
        cmd.Transaction = Trans

        Try
            sql = ""
            ' Single batch. It takes MAX(CODVENTA)+1 (for example 41 becomes 42, and an empty
            ' table gives 1) under UPDLOCK and HOLDLOCK. Those locks are held until the
            ' transaction ends, so two concurrent inserts cannot read the same maximum. The batch
            ' then inserts the header, stores @NUMVENTA as ULTIMO in the DETPC row for this IP,
            ' company, branch and codCompro, and finally selects the new code as CODIGO.
            sql = "DECLARE @CODVENTA NUMERIC(9) " _
            & "SET @CODVENTA = (SELECT ISNULL(MAX(CODVENTA),0)+1 FROM VENTAS WITH (UPDLOCK, HOLDLOCK)) " _
            & "INSERT INTO VENTAS(CODVENTA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCLIENTE, " _
            & "CODCOMPROBANTE, NUMVENTA, FECHAVENTA, PORCENTAJEDESCUENTO, CODVENDEDOR, TIPOVENTA, COTIZACION1, " _
            & "COTIZACION2, MODALIDADPAGO, TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALDESCUENTO, ESTADO, FECGRA, " _
            & "TIPOPRECIO, DIRENVIO, COMISIONPROFESIONAL, CODCLIENTEPROFESIONAL) " _
            & " VALUES (@CODVENTA, " & codMoneda & ", " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & codCliente & ", " _
            & codComprobante & ", @NUMVENTA, @FECHAVENTA, @PORCENDESCUENTO, " & codvendedor & ", @TIPOVENTA, @COTIZACION1, " _
            & "@COTIZACION2, @MODALIDAD, @TOTALEXENTA, @TOTALGRAVADA, @TOTALIVA, @TOTALDESCUENTO, " _
            & estado & ", '" & strFecha & "', " & tipoprecio & ", @DIRENVIO, @COMISIONPROFESIONAL, @CODCLIENTEPROFESIONAL) " _
            & "UPDATE DETPC SET ULTIMO = @NUMVENTA WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " AND CODSUCURSAL = " & codSucursal & " AND CODCOMPROBANTE = " & codCompro & " " _
            & "SELECT @CODVENTA AS CODIGO "

            ' If(x, "") turns a Nothing argument into empty text. This way every parameter in the
            ' batch is supplied with a value rather than left without one.
            cmd.Parameters.AddWithValue("@NUMVENTA", If(numVenta, ""))
            cmd.Parameters.AddWithValue("@FECHAVENTA", fechaVenta)
            cmd.Parameters.AddWithValue("@PORCENDESCUENTO", If(porcendescuento, ""))
            cmd.Parameters.AddWithValue("@TIPOVENTA", If(tipoVenta, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            cmd.Parameters.AddWithValue("@TOTALEXENTA", If(total_exenta, ""))
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", If(total_gravada, ""))
            cmd.Parameters.AddWithValue("@TOTALIVA", If(total_iva, ""))
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", If(total_descuento, ""))
            cmd.Parameters.AddWithValue("@COMISIONPROFESIONAL", If(comisionprofesional, ""))
            ' The NULL marker set at the top becomes a real database null here. Any other text is
            ' sent as given.
            If codClienteprofesional = "NULL" Then
                cmd.Parameters.AddWithValue("@CODCLIENTEPROFESIONAL", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@CODCLIENTEPROFESIONAL", If(codClienteprofesional, ""))
            End If
            cmd.Parameters.AddWithValue("@MODALIDAD", If(modalidad, ""))
            cmd.Parameters.AddWithValue("@DIRENVIO", If(direnvio, ""))
            ' The DETPC row is matched with codigo_ip2, not codigo_ip.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip2, ""))
            cmd.CommandText = sql

            ' The reader returns the single CODIGO row from the batch. If no row comes back, cod
            ' stays 0. The reader is closed before the detail loop because the connection cannot
            ' run another command while a reader is open on it.
            dr = cmd.ExecuteReader
            If dr.HasRows = True Then
                dr.Read()
                cod = dr.Item("CODIGO")
                dr.Close()
            End If

            Dim cont As Integer
            ' Adds one VENTASDETALLE row per row of detalles, all inside the same transaction as
            ' the header. An empty table gives a header with no lines.
            For cont = 0 To detalles.Rows.Count - 1 Step +1

                ' Each amount is normalised in two steps: thousands dots are removed first, then
                ' the decimal comma becomes a dot. For example, "1.250,5" becomes "1250,5" and
                ' then "1250.5". Doing it in the other order would strip the decimal point and
                ' give "12505".
                cantidad = detalles.Rows(cont).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                precio_bruto = detalles.Rows(cont).Item("precioventabruto")
                precio_bruto = precio_bruto.Replace(".", "")
                precio_bruto = precio_bruto.Replace(",", ".")

                precio_neto = detalles.Rows(cont).Item("precioventaneto")
                precio_neto = precio_neto.Replace(".", "")
                precio_neto = precio_neto.Replace(",", ".")

                precio_lista = detalles.Rows(cont).Item("precioventalista")
                precio_lista = precio_lista.Replace(".", "")
                precio_lista = precio_lista.Replace(",", ".")

                costoPromedio = detalles.Rows(cont).Item("costopromedio")
                costoPromedio = costoPromedio.Replace(".", "")
                costoPromedio = costoPromedio.Replace(",", ".")

                costo_ultimo = detalles.Rows(cont).Item("ultimocosto")
                costo_ultimo = costo_ultimo.Replace(".", "")
                costo_ultimo = costo_ultimo.Replace(",", ".")

                iva = detalles.Rows(cont).Item("poriva")
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")

                descuento = detalles.Rows(cont).Item("pordesc")
                descuento = descuento.Replace(".", "")
                descuento = descuento.Replace(",", ".")

                porcencomi = detalles.Rows(cont).Item("porcencomi")
                porcencomi = porcencomi.Replace(".", "")
                porcencomi = porcencomi.Replace(",", ".")

                sql = ""
                ' The new CODVENTA is embedded as a number. The other values go through
                ' parameters.
                sql = "INSERT INTO VENTASDETALLE(CODPRODUCTO, CODVENTA, CODMONEDA, CANTIDADVENTA, " _
                & "PRECIOVENTABRUTO, PRECIOVENTANETO, PRECIOVENTALISTA, COSTOPROMEDIO, COSTOULTIMO, " _
                & "IVA, [DESC], PORCENCOMI) VALUES (@CODPRODUCTO, " & cod & ", @CODMONEDADET, @CANTIDAD, @PRECIOBRUTO, @PRECIONETO, @PRECIOLISTA, @COSTOPROMEDIO, @COSTOULTIMO, " _
                & "@IVA, @DESC, @PORCENCOMI) "

                ' Clearing drops the header parameters and the previous row's values, so each line
                ' runs with exactly its own eleven parameters.
                cmd.Parameters.Clear()
                ' Product and currency codes are passed as the objects stored in the DataTable,
                ' with no text conversion.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(cont).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@CODMONEDADET", detalles.Rows(cont).Item("codmoneda"))
                cmd.Parameters.AddWithValue("@CANTIDAD", If(cantidad, ""))
                cmd.Parameters.AddWithValue("@PRECIOBRUTO", If(precio_bruto, ""))
                cmd.Parameters.AddWithValue("@PRECIONETO", If(precio_neto, ""))
                cmd.Parameters.AddWithValue("@PRECIOLISTA", If(precio_lista, ""))
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", If(costoPromedio, ""))
                cmd.Parameters.AddWithValue("@COSTOULTIMO", If(costo_ultimo, ""))
                cmd.Parameters.AddWithValue("@IVA", If(iva, ""))
                cmd.Parameters.AddWithValue("@DESC", If(descuento, ""))
                cmd.Parameters.AddWithValue("@PORCENCOMI", If(porcencomi, ""))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' The commit happens only after the header and every line succeed. Any earlier failure
            ' leaves nothing saved.
            Trans.Commit()
            insertar = cod

        Catch e As Exception
            ' Attempt to roll back the transaction. 
            Try
                ' Rolls back the header, the DETPC update and any lines already inserted.
                Trans.Rollback("Comprobanteventas")
            Catch ex2 As SqlException
                ' This catch block will handle any errors that may have occurred 
                ' on the server that would cause the rollback to fail, such as 
                ' a closed connection.
                If Not Trans.Connection Is Nothing Then
                    ' If the rollback itself fails while the transaction still has a connection,
                    ' that error is shown and 0 is returned straight away.
                    MsgBox("Error" & vbCrLf & ex2.Message)
                    insertar = 0
                    Exit Function
                End If
            End Try
            ' After a successful rollback, the original error is shown and 0 is returned.
            MsgBox("Error" & vbCrLf & e.Message)
            insertar = 0

        Finally
            ' Runs on success, on failure and after Exit Function, so the connection from Abrir is
            ' always handed back to Cerrar.
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Deletes a sale in one transaction, lines first and then the header, and returns True after
    ''' the commit. Stock in PRODUCTOSUCURSAL and instalments in FACTURACOBRAR are not changed here.
    ''' Failures roll back and return False without showing a message.
    ''' </summary>
    Public Function eliminar(ByVal cod_venta As Long, _
                             ByVal codigo_sucursal As Long, _
                             ByVal detalles As DataTable, _
                             ByVal detcobranza As DataTable) As Boolean

        ser = New BD.ABD
        cnn = New SqlConnection

        ' This uses the class-level cmd field, replaced with a new command for this call.
        cmd = New SqlCommand

        cnn = ser.Abrir()

        Dim Trans As SqlTransaction
        Trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")

        cmd.Connection = cnn
        cmd.Transaction = Trans

        Try
            sql = ""
            ' The lines go before the header because they refer to it through CODVENTA.
            sql = "DELETE FROM ventasdetalle WHERE CODVENTA = " & cod_venta & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ventas WHERE codventa = " & cod_venta & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Trans.Commit()
            eliminar = True


        Catch e As Exception
            ' Attempt to roll back the transaction. 
            Try
                Trans.Rollback("Comprobanteventas")
            Catch ex2 As SqlException
                ' This catch block will handle any errors that may have occurred 
                ' on the server that would cause the rollback to fail, such as 
                ' a closed connection.
                If Not Trans.Connection Is Nothing Then
                    eliminar = False
                    Exit Function
                End If
            End Try
            eliminar = False

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites an existing sale in one transaction. It gives the old line quantities back to
    ''' branch stock, replaces the lines, and updates the header. When estado is "0", it also takes
    ''' the new quantities out of stock. Instalments in FACTURACOBRAR are always deleted, but
    ''' rebuilt from detcobranza only when estado is "0". Returns True on commit and False after a
    ''' rollback.
    ''' </summary>
    Public Function Modificar(ByVal cod_venta As Long, _
                              ByVal codigo_moneda As Long, _
                             ByVal codigo_usuario As Long, _
                             ByVal codigo_empresa As Long, _
                             ByVal codigo_sucursal As Integer, _
                             ByVal codigo_cliente As Long, _
                             ByVal codigo_comprobante As Integer, _
                             ByVal numero_venta As String, _
                             ByVal fecha_venta As Date, _
                             ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, _
                             ByVal total_exenta As String, _
                             ByVal total_gravada As String, _
                             ByVal total_iva As String, _
                             ByVal total_descuento As String, _
                             ByVal porcendescuento As String, _
                             ByVal codvendedor As Integer, _
                             ByVal estado As String, _
                             ByVal tipoventa As Long, _
                             ByVal detalles As DataTable, _
                             ByVal detcobranza As DataTable, _
                             ByVal modalidad As String) As Boolean

        Dim cmd As SqlCommand
        Dim i As Integer
        Dim Trans As SqlTransaction

        cnn = New SqlConnection
        cnn = ser.Abrir()

        ' CreateCommand already ties the command to cnn. The transaction still has to be assigned
        ' to it explicitly below.
        cmd = cnn.CreateCommand()

        Trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")

        cmd.Connection = cnn
        cmd.Transaction = Trans

        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)

        Try
            ' The inner Try handles rollback. The outer Finally closes the connection however the
            ' inner block ends, including through Exit Function.
            Try

                sql = ""
                ' The old lines must be read before they are deleted below, so their quantities
                ' can be returned to stock.
                sql = "select * from ventasdetalle where codventa = " & cod_venta & ""
                cmd.CommandText = sql
                dr = cmd.ExecuteReader

                ' In-memory copy of the old lines (Lin, Cantidad, CodProducto). It lets the reader
                ' be closed before the stock updates run on the same connection. Columns are
                ' accessed by name, so their order in the table does not matter.
                Dim detAnterior As New DataTable("detanterior")
                Dim dtColumn1 As New DataColumn("Lin", GetType(Long))
                Dim dtColumn2 As New DataColumn("CodProducto", GetType(Long))
                Dim dtColumn3 As New DataColumn("Cantidad", GetType(String))

                detAnterior.Columns.Add(dtColumn1)
                detAnterior.Columns.Add(dtColumn3)
                detAnterior.Columns.Add(dtColumn2)

                While dr.Read()
                    ' N is the 1-based row number. The row is added first and then filled through
                    ' Rows(N - 1), which is the row just added.
                    Dim N As Integer = detAnterior.Rows.Count + 1
                    Dim fila As DataRow = detAnterior.NewRow()
                    fila("Lin") = N
                    detAnterior.Rows.Add(fila)
                    detAnterior.Rows(N - 1).Item("Codproducto") = dr.Item("Codproducto")
                    detAnterior.Rows(N - 1).Item("Cantidad") = dr.Item("Cantidadventa")
                End While

                ' Must be closed before the UPDATE statements, since the connection cannot run a
                ' command while this reader is open.
                dr.Close()

                ' Adds every old quantity back to PRODUCTOSUCURSAL for codigo_sucursal, whatever
                ' the sale's previous ESTADO was. The stock is taken out again further down only
                ' when estado is "0". A product with no row for that branch is not affected,
                ' because the UPDATE matches nothing.
                For i = 0 To detAnterior.Rows.Count - 1 Step +1

                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + '" & Funcion.Cadenas.Reemplazar(detAnterior.Rows(i).Item("Cantidad"), ",", ".") & "' " _
                    & "WHERE CODSUCURSAL = " & codigo_sucursal & " AND CODPRODUCTO = " & detAnterior.Rows(i).Item("Codproducto") & ""
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                Next

                sql = ""
                ' The old lines are removed only after their quantities have been restored. The
                ' new lines are inserted after the header update.
                sql = "DELETE FROM ventasdetalle WHERE codventa = " & cod_venta & ""

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""


                ' CODEMPRESA, TIPOPRECIO, DIRENVIO, CODVENDEDOR and the professional fields are
                ' not in this SET, so they keep their stored values. tipoventa is written as a
                ' quoted literal.
                sql = "UPDATE VENTAS SET CODMONEDA = " & codigo_moneda & ", CODUSUARIO = " & codigo_usuario & ", CODSUCURSAL = " & codigo_sucursal & ", CODCLIENTE = " & codigo_cliente & ", " _
                      & "CODCOMPROBANTE = " & codigo_comprobante & ", NUMVENTA = @NUMVENTA, PORCENTAJEDESCUENTO = @PORCENDESCUENTO, FECHAVENTA = @FECHAVENTA, " & _
                      "TIPOVENTA = '" & tipoventa & "', COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2, " _
                      & "MODALIDADPAGO = @MODALIDAD, ESTADO = @ESTADO, " _
                       & "TOTALEXENTA = @TOTALEXENTA, TOTALGRAVADA = @TOTALGRAVADA, TOTALIVA = @TOTALIVA, TOTALDESCUENTO = @TOTALDESCUENTO, FECGRA = '" & strFecha & "' " _
                      & "WHERE CODVENTA = " & cod_venta & ""

                ' The command has no parameters yet at this point, so these eleven are the only
                ' ones used by the header UPDATE.
                cmd.Parameters.AddWithValue("@NUMVENTA", If(numero_venta, ""))
                cmd.Parameters.AddWithValue("@FECHAVENTA", fecha_venta)
                cmd.Parameters.AddWithValue("@MODALIDAD", If(modalidad, ""))
                cmd.Parameters.AddWithValue("@PORCENDESCUENTO", If(porcendescuento, ""))
                ' The exchange rates only have their comma swapped for a dot through Reemplazar.
                ' Unlike the line amounts, no thousands dots are removed first.
                cmd.Parameters.AddWithValue("@COTIZACION1", If(Funcion.Cadenas.Reemplazar(cotizacion1, ",", "."), ""))
                cmd.Parameters.AddWithValue("@COTIZACION2", If(Funcion.Cadenas.Reemplazar(cotizacion2, ",", "."), ""))
                cmd.Parameters.AddWithValue("@ESTADO", If(estado, ""))
                cmd.Parameters.AddWithValue("@TOTALEXENTA", If(total_exenta, ""))
                cmd.Parameters.AddWithValue("@TOTALGRAVADA", If(total_gravada, ""))
                cmd.Parameters.AddWithValue("@TOTALIVA", If(total_iva, ""))
                cmd.Parameters.AddWithValue("@TOTALDESCUENTO", If(total_descuento, ""))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                ''inserta detalles

                For i = 0 To detalles.Rows.Count - 1 Step +1

                    sql = ""
                    sql = "INSERT INTO VENTASDETALLE(CODPRODUCTO, CODVENTA, CODMONEDA, CANTIDADVENTA, PRECIOVENTABRUTO, PRECIOVENTANETO, PRECIOVENTALISTA, COSTOPROMEDIO, COSTOULTIMO, IVA, [DESC], PORCENCOMI) " &
                         "VALUES (@CODPRODUCTO, " & cod_venta & ", @CODMONEDADET, @CANTIDAD, @PRECIOBRUTO, @PRECIONETO, @PRECIOLISTA, @COSTOPROMEDIO, @COSTOULTIMO, @IVA, @DESC, @PORCENCOMI)"

                    ' Clears the header parameters so each line insert starts fresh. The lines go
                    ' in with the same eleven values and the same dot-then-comma conversion as in
                    ' insertar.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i).Item("Codproducto"))
                    cmd.Parameters.AddWithValue("@CODMONEDADET", detalles.Rows(i).Item("codmoneda"))
                    ' The inner Reemplazar call is given "." and "", and the outer call is given
                    ' "," and ".", applied to the row's Cantidad. This is the same order as the
                    ' Replace calls in insertar.
                    cmd.Parameters.AddWithValue("@CANTIDAD", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("Cantidad"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@PRECIOBRUTO", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("Precioventabruto"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@PRECIONETO", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("Precioventaneto"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@PRECIOLISTA", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("Precioventalista"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@COSTOPROMEDIO", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("costopromedio"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@COSTOULTIMO", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("ultimocosto"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@IVA", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("poriva"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@DESC", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("pordesc"), ".", ""), ",", "."), ""))
                    cmd.Parameters.AddWithValue("@PORCENCOMI", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("porcencomi"), ".", ""), ",", "."), ""))
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()


                Next

                ''SI ESTADO = 0 SE REALIZA EL DESCUENTO DE STOCK

                If estado = "0" Then
                    ' Takes each new line's quantity out of branch stock only for estado "0".
                    ' Other states leave the stock as restored above.
                    For i = 0 To detalles.Rows.Count - 1 Step +1

                        Dim conta As Integer
                        ' @CANTIDAD and @FECHAVENTA are set up now because the INSERT branch below
                        ' needs them as well as the existence check.
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i).Item("Codproducto"))
                        cmd.Parameters.AddWithValue("@CANTIDAD", If(Funcion.Cadenas.Reemplazar(Funcion.Cadenas.Reemplazar(detalles.Rows(i).Item("Cantidad"), ".", ""), ",", "."), ""))
                        cmd.Parameters.AddWithValue("@FECHAVENTA", fecha_venta)
                        sql = ""
                        ' Finds whether the product already has a stock row in this branch. With
                        ' no row, dr.Read returns False, reading "existe" throws, and the empty
                        ' Catch leaves conta at 0, so the INSERT branch runs.
                        sql = "select isnull(codproducto,0) as existe from productosucursal where codsucursal = " & codigo_sucursal & " and codproducto = @CODPRODUCTO"

                        cmd.CommandText = sql
                        dr = cmd.ExecuteReader
                        conta = 0
                        Try
                            dr.Read()
                            ' "existe" is 0 only when the row exists but its CODPRODUCTO is null.
                            ' That case is also treated as a missing row.
                            If dr.Item("existe") = 0 Then
                                conta = 0
                            Else
                                conta = 1
                            End If
                        Catch
                        Finally
                            dr.Close()
                        End Try

                        If conta = 0 Then

                            sql = ""
                            ' Creates the branch row with the sold quantity as negative stock (for
                            ' example 4 becomes -4). STOCKINICIAL is 0 and ULTIMOINVENTARIO is the
                            ' sale date.
                            sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, " & _
                                                             "STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                                                               "VALUES (@CODPRODUCTO, " & codigo_sucursal & ", @CANTIDAD *-1, 0, @FECHAVENTA, '" & strFecha & "')"
                        Else
                            sql = ""
                            ' The branch row exists, so the sold quantity is subtracted from its
                            ' current CANTIDAD.
                            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " _
                            & "WHERE CODSUCURSAL = " & codigo_sucursal & " AND CODPRODUCTO = @CODPRODUCTO"
                        End If

                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()


                    Next

                End If

                sql = ""
                ' Deleted for every estado. Only estado "0" rebuilds the instalments below.
                sql = "DELETE FROM FACTURACOBRAR WHERE CODVENTA = " & cod_venta & ""

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                If estado = "0" Then

                    ' Each row of detcobranza must carry cuota, vencimiento and importe. The
                    ' amount gets the same dot/comma conversion as the lines, and SALDOCUOTA
                    ' starts equal to IMPORTECUOTA.
                    For i = 0 To detcobranza.Rows.Count - 1 Step +1

                        Dim importe As String = detcobranza.Rows(i).Item("importe")
                        importe = importe.Replace(".", "")
                        importe = importe.Replace(",", ".")

                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@CUOTA", detcobranza.Rows(i).Item("cuota"))
                        cmd.Parameters.AddWithValue("@VENCIMIENTO", detcobranza.Rows(i).Item("vencimiento"))
                        cmd.Parameters.AddWithValue("@IMPORTE", If(importe, ""))
                        sql = ""
                        sql = "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, CODUSUARIO, " & _
                                                        "CODEMPRESA, FECHAVCTO, IMPORTECUOTA, " & _
                                                        "SALDOCUOTA, FECGRA) " & _
                                                        "VALUES (" & cod_venta & ", @CUOTA, " & codigo_usuario & ", " & "" & codigo_empresa & ", @VENCIMIENTO, @IMPORTE, @IMPORTE, '" & strFecha & "')"

                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()

                    Next

                End If

                ' One commit covers the stock restore, the line replacement, the header update,
                ' the stock deduction and the instalments.
                Trans.Commit()
                Modificar = True

                ' Leaves with True. The outer Finally still closes the connection.
                Exit Function

            Catch e As Exception
                ' Attempt to roll back the transaction. 
                Try
                    ' Undoes every step of this call, including stock changes already made.
                    Trans.Rollback("Comprobanteventas")
                Catch ex2 As SqlException
                    ' This catch block will handle any errors that may have occurred 
                    ' on the server that would cause the rollback to fail, such as 
                    ' a closed connection.
                    If Not Trans.Connection Is Nothing Then
                        Modificar = False
                        Exit Function
                    End If
                End Try
                Modificar = False
            End Try
        Finally
            ser.Cerrar(cnn)


        End Try
    End Function
    ''' <summary>
    ''' Returns the CODVENTA list for one company and price type, leaving out ESTADO 5. With "N",
    ''' only sales that no PRESUPUESTOVENTAS row points to are listed. Any other value lists only
    ''' sales with such a row. A sale pointed to by several rows appears once per row.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long, ByVal tipoprecio As Integer, Optional ByVal con_presupuesto As String = "N") As DataSet

        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        sql = ""
        If con_presupuesto = "N" Then
            ' The "is not null" filter is needed because NOT IN against a list that contains NULL
            ' matches no rows at all, which would return an empty result.
            sql = "select codventa from ventas V where V.tipoprecio = " & tipoprecio & " and V.codempresa = " & codigo_empresa & " and V.ESTADO <> 5 and v.codventa not in (select prs.codventas from presupuestoventas prs where prs.codventas is not null)"
        Else
            sql = "select codventa from ventas V, PRESUPUESTOVENTAS PRS where V.tipoprecio = " & tipoprecio & " and PRS.CODVENTAS = V.CODVENTA AND V.codempresa = " & codigo_empresa & " and V.ESTADO <> 5 "
        End If

        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds

    End Function
    ''' <summary>
    ''' Returns one sale with client, seller, currency, branch and voucher type descriptions.
    ''' Because of the inner joins, a sale missing any of those rows comes back empty, as does one
    ''' with ESTADO 5. FECHAVENTA is returned as dd/mm/yyyy text (style 103). Professional-client
    ''' fields default to empty text and budget fields to 0. Each scalar subquery expects at most
    ''' one PRESUPUESTOVENTAS row per sale.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        Dim sql As String
        sql = "SELECT V.CODVENTA, V.CODCLIENTE, V.CODMONEDA, V.CODCOMPROBANTE, V.CODSUCURSAL, " & _
                        "ISNULL(V.CODCLIENTEPROFESIONAL,0) AS CODCLIENTEPROFESIONAL, V.COMISIONPROFESIONAL, " & _
                        "CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAVENTA, " & _
                  "V.TOTALEXENTA, V.TOTALGRAVADA, V.TOTALIVA, V.TOTALDESCUENTO, V.COTIZACION1, " & _
                  "V.COTIZACION2, V.NUMVENTA, V.FECGRA, V.TIPOVENTA, V.MODALIDADPAGO, V.CODVENDEDOR, " & _
                  "RTRIM(VD.NUMVENDEDOR) AS NUMVENDEDOR, " & _
                    "RTRIM(VD.DESVENDEDOR) AS DESVENDEDOR, " & _
                    "RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, " & _
                    "(RTRIM(C.APELLIDO)+', ' + RTRIM(C.NOMBRE)) AS NOMBRECLIENTE, " & _
                    "ISNULL((SELECT RTRIM(CL.NUMCLIENTE) FROM CLIENTES CL " & _
                                "WHERE V.CODCLIENTEPROFESIONAL=CL.CODCLIENTE), '') AS NUMCLIENTEPROFESIONAL," & _
                    "ISNULL((SELECT (RTRIM(CL.APELLIDO)+', ' + RTRIM(CL.NOMBRE)) FROM CLIENTES CL " & _
                                "WHERE V.CODCLIENTEPROFESIONAL=CL.CODCLIENTE), '') AS NOMBRECLIENTEPROFESIONAL," & _
                    "RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
                    "RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                    "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
                    "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                    "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
                    "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
                    "V.PORCENTAJEDESCUENTO, " & _
                    "V.ESTADO, " & _
                  "V.TIPOPRECIO, V.DIRENVIO, " & _
                  "ISNULL((SELECT PRS.CODPRESUPUESTO AS CODPRESUPUESTO FROM PRESUPUESTOVENTAS PRS WHERE PRS.CODVENTAS = V.CODVENTA),0) AS CODPRESUPUESTO, " & _
                  "ISNULL((SELECT PRS.NUMPRESUPUESTO AS NUMPRESUPUESTO FROM PRESUPUESTOVENTAS PRS WHERE PRS.CODVENTAS = V.CODVENTA),0) AS NUMPRESUPUESTO, " & _
                  "ISNULL((SELECT TC.NUMTIPOCOMPRO AS NUMCOMPROPRESU FROM PRESUPUESTOVENTAS PRS, TIPOCOMPROBANTE TC WHERE PRS.CODVENTAS = V.CODVENTA AND PRS.CODCOMPROBANTE = TC.CODCOMPROBANTE),0) AS NUMCOMPROPRESU, " & _
                  "ISNULL((SELECT TC.DESCOMPROBANTE AS DESCOMPROPRESU FROM PRESUPUESTOVENTAS PRS, TIPOCOMPROBANTE TC WHERE PRS.CODVENTAS = V.CODVENTA AND PRS.CODCOMPROBANTE = TC.CODCOMPROBANTE),0) AS DESCOMPROPRESU " & _
                  "FROM VENTAS V INNER JOIN CLIENTES C " & _
                    "ON V.CODCLIENTE = C.CODCLIENTE " & _
                    "INNER JOIN MONEDA M " & _
                    "ON V.CODMONEDA = M.CODMONEDA " & _
                    "INNER JOIN VENDEDOR VD " & _
                    "ON V.CODVENDEDOR = VD.CODVENDEDOR " & _
                    "INNER JOIN SUCURSAL S " & _
                    "ON V.CODSUCURSAL = S.CODSUCURSAL " & _
                    "INNER JOIN TIPOCOMPROBANTE TC " & _
                    "ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                    "WHERE V.CODVENTA = " & codigo_de_busqueda & " AND V.ESTADO <> 5 "

        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds
    End Function
    ''' <summary>
    ''' Returns an open reader over the sale's lines in LINEANUMERO order, joined with product and
    ''' IVA data. A line whose product has no IVA row is left out. The caller must close the reader,
    ''' which also closes the connection. On error it shows the exception and returns Nothing.
    ''' </summary>
    Public Function drDetalle(ByVal codigo_venta As Long) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT V.CODVENTA, V.CODPRODUCTO, V.CANTIDADVENTA, ISNULL(V.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " & _
                                "V.PRECIOVENTABRUTO, V.PRECIOVENTANETO, V.PRECIOVENTALISTA, V.COSTOULTIMO, V.IVA, V.[DESC], V.PORCENCOMI, " & _
                                "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
                                "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA, I.COHEFICIENTE " & _
                                  "FROM VENTASDETALLE V INNER JOIN PRODUCTOS P " & _
                                        "ON V.CODPRODUCTO = P.CODPRODUCTO " & _
                                        "INNER JOIN IVA I " & _
                                        "ON I.CODIVA = P.CODIVA " & _
                                        "WHERE V.CODVENTA = " & codigo_venta & " order by v.LINEANUMERO"

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Returns one product row with its family, line, category, IVA, currency, unit, state,
    ''' discount and account descriptions, all looked up for the same company. PRECIOVENTA is the
    ''' price for the given branch, client type and currency whose priority has ORDEN 1, or 0 when
    ''' there is none. Missing descriptions come back as empty text or 0.
    ''' </summary>
    Public Function Productos_Datos(ByVal codigo_de_producto As Long, _
                                     ByVal codigo_empresa As Long, _
                                     ByVal codigo_sucursal As Long, _
                                     ByVal codigo_tipocli As Long, _
                                     ByVal codigo_moneda As Long) As DataSet

        Dim sql As String

        cnn = New SqlConnection
        da = New SqlDataAdapter
        cnn = ser.Abrir()
        sql = ""
        ' The four codes are declared once at the top of the batch so every subquery below filters
        ' on the same values.
        sql = "DECLARE @EMPRE NUMERIC(9), @SUCU NUMERIC(9), @TIPOCLI NUMERIC(9), @MONEDAVENTA NUMERIC(9) " _
        & "SET @EMPRE = " & codigo_empresa & " " _
        & "SET @SUCU = " & codigo_sucursal & " " _
        & "SET @TIPOCLI = " & codigo_tipocli & " " _
        & "SET @MONEDAVENTA = " & codigo_moneda & " " _
        & "SELECT P.CODPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, P.CODFAMILIA, P.CODLINEA, " _
        & "P.CODRUBRO, P.CODIVA, P.CODMEDIDA, P.CODMONEDA, P.CODESTADOPRODUCTO, ISNULL(P.CUENTAMERCADERIA,0)AS CODCUENTAMERCADERIA, " _
        & "ISNULL(P.CUENTAVENTA,0) AS CODCUENTAVENTA, ISNULL(P.CUENTACOSTO,0) AS CODCUENTACOSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, P.COSTOANTERIOR, ISNULL(P.STOCKMINIMO,0) AS STOCKMINIMO," _
        & "ISNULL(P.STOCKMAXIMO,0) AS STOCKMAXIMO , P.FECHAINGRESO, " _
        & "ISNULL(RTRIM(P.CODIGOORIGINAL),'') AS CODIGOORIGINAL, ISNULL(P.PORCENCOMI,0) AS PORCENCOMI, P.ULTIMOCOSTO, P.PRODUCTOACTIVO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(F.NUMFAMILIA) AS NUMFAMILIA FROM FAMILIA F WHERE P.CODFAMILIA = F.CODFAMILIA AND F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMFAMILIA," _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(F.DESFAMILIA) AS DESFAMILIA FROM FAMILIA F WHERE P.CODFAMILIA = F.CODFAMILIA AND F.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESFAMILIA," _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(L.NUMLINEA) AS NUMLINEA FROM LINEA L WHERE P.CODLINEA = L.CODLINEA AND L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMLINEA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(L.DESLINEA) AS DESLINEA FROM LINEA L WHERE P.CODLINEA = L.CODLINEA AND L.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESLINEA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(R.NUMRUBRO) AS NUMRUBRO FROM RUBRO R WHERE P.CODRUBRO = R.CODRUBRO AND R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMRUBRO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(R.DESRUBRO) AS DESRUBRO FROM RUBRO R WHERE P.CODRUBRO = R.CODRUBRO AND R.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESRUBRO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(I.NUMIVA) AS NUMIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMIVA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(I.DESIVA) AS DESIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESIVA, " _
        & "ISNULL((SELECT ISNULL(I.PORCENTAJEIVA,0) AS PORCENTAJEIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE),0) AS PORCENTAJEIVA, " _
        & "ISNULL((SELECT ISNULL(I.COHEFICIENTE,0) AS COHEFICIENTEIVA FROM IVA I WHERE P.CODIVA = I.CODIVA AND I.CODEMPRESA = @EMPRE),0) AS COHEFICIENTEIVA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE P.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE P.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(U.NUMMEDIDA) AS NUMMEDIDA FROM UNIDADMEDIDA U WHERE P.CODMEDIDA = U.CODMEDIDA AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMEDIDA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(U.DESMEDIDA) AS DESMEDIDA FROM UNIDADMEDIDA U WHERE P.CODMEDIDA = U.CODMEDIDA AND U.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMEDIDA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADPRODUCTO FROM ESTADOPRODUCTO E WHERE P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMESTADOPRODUCTO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(E.DESESTADOPRODUCTO) AS DESESTADPRODUCTO FROM ESTADOPRODUCTO E WHERE P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO AND E.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESESTADOPRODUCTO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO FROM DESCUENTOPRODUCTO D WHERE P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMDESCUENTO, " _
        & "ISNULL((SELECT ISNULL(D.PORCENTAJEDESCUENTO,0) AS PORCENTAJEDESCUENTO FROM DESCUENTOPRODUCTO D WHERE P.CODDESCUENTO = D.CODDESCUENTO AND D.CODEMPRESA = @EMPRE),0) AS PORCENTAJEDESCUENTO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA1 FROM PLANCUENTAS PLA WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTAMER, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA1 FROM PLANCUENTAS PLA WHERE P.CUENTAMERCADERIA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTAMER, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA2 FROM PLANCUENTAS PLA WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTAVTA, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA2 FROM PLANCUENTAS PLA WHERE P.CUENTAVENTA = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTAVTA," _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA3 FROM PLANCUENTAS PLA WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMCTACOSTO, " _
        & "ISNULL(RTRIM(CAST((SELECT RTRIM(PLA.DESPLANCUENTA) AS DESCUENTA3 FROM PLANCUENTAS PLA WHERE P.CUENTACOSTO = PLA.CODPLANCUENTA AND PLA.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCTACOSTO, " _
        & "ISNULL((SELECT ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA FROM PRECIO PR, PRECIOPRIORIDAD PP WHERE P.CODPRODUCTO = PR.CODPRODUCTO AND PR.CODEMPRESA = @EMPRE AND PR.CODSUCURSAL = @SUCU AND PR.CODTIPOCLIENTE = @TIPOCLI AND PR.CODMONEDA = @MONEDAVENTA AND PR.CODPRIORIDAD = PP.CODPRIORIDAD AND PP.ORDEN = 1),0) AS PRECIOVENTA " _
        & "FROM PRODUCTOS P " _
        & "WHERE P.CODPRODUCTO = " & codigo_de_producto & " AND P.CODEMPRESA = " & codigo_empresa & ""

        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds

    End Function
    ''' <summary>
    ''' Returns an open reader over the company's VENTASCONFIG row, with null settings returned as
    ''' 0. Closing the reader also closes the connection. Errors are swallowed and Nothing is
    ''' returned.
    ''' </summary>
    Public Function BuscarConfiguracion(ByVal Codigo_Empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT V.CODCONFIG, V.CODEMPRESA, isnull(V.VENCIMIENTOFACTURA, 0) as VENCIMIENTOFACTURA, " _
        & " isnull(V.PORCIENTODESCUENTO, 0) as PORCIENTODESCUENTO, " _
        & " isnull(V.CONTROLLIMITE, 0) as CONTROLLIMITE, " _
        & " isnull(V.MODIFICAPRECIO, 0) as MODIFICAPRECIO, " _
        & " isnull(V.STOCKNEGATIVO, 0) as STOCKNEGATIVO " _
        & " FROM VENTASCONFIG V WHERE V.CODEMPRESA = " & Codigo_Empresa & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader over a sale's instalments. Columns are aliased cuota, importe and
    ''' vencimiento, the names Modificar expects in detcobranza. Errors are not caught here.
    ''' </summary>
    Public Function drfaccob(ByVal codigo_venta As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "select f.codventa, f.codnumerocuota as cuota, f.importecuota as importe, f.fechavcto as vencimiento, f.fecgra " _
            & "from facturacobrar f " _
            & "where f.codventa = " & codigo_venta & " "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader with the product's CANTIDAD in one branch. It has no row when the
    ''' branch has no stock row, the same case Modificar handles by inserting. Errors are swallowed
    ''' and Nothing is returned.
    ''' </summary>
    Public Function Producto_Sucursal(ByVal codigo_de_producto As Long, _
                                       ByVal codigo_sucursal As Long) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT PS.CANTIDAD " _
        & "FROM PRODUCTOSUCURSAL PS " _
        & "WHERE PS.CODPRODUCTO = " & codigo_de_producto & " " _
        & "AND PS.CODSUCURSAL = " & codigo_sucursal & " "

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Returns every PRECIO row of the product for one company and branch: one row per client type,
    ''' priority and currency, with null prices as 0. On failure it returns Nothing.
    ''' </summary>
    Public Function Producto_Precio(ByVal codigo_de_producto As Long, _
                                    ByVal codigo_empresa As Long, _
                                    ByVal codigo_sucursal As Long) As DataSet

        Dim sql As String
        cnn = New SqlConnection
        cnn = ser.Abrir()

        da = New SqlDataAdapter

        sql = ""
        sql = "DECLARE @empre numeric(9), @sucu numeric(9) " _
        & "set @empre = " & codigo_empresa & " " _
        & "set @sucu = " & codigo_sucursal & " " _
        & "SELECT PR.CODPRODUCTO, PR.CODTIPOCLIENTE, PR.CODPRIORIDAD, PR.CODMONEDA, " _
        & "ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA " _
        & "FROM PRECIO PR " _
        & "WHERE PR.CODPRODUCTO = " & codigo_de_producto & " " _
        & "AND PR.CODEMPRESA = @EMPRE AND PR.CODSUCURSAL = @SUCU"

        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet()
            da.Fill(ds)
            ser.Cerrar(cnn)
            Return ds
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Generic lookup. It selects the caller-named code, number and description columns, trimming
    ''' the last two, from the caller-named table, for one company's rows with ORDEN = 1. The names
    ''' are placed into the SQL text as given.
    ''' </summary>
    Public Function OrdenPrioridad(ByVal campo_Cod As String, ByVal campo_Num As String, ByVal campo_Des As String, _
                               ByVal nombre_tabla As String, ByVal valor_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()

        da = New SqlDataAdapter

        sql = ""
        sql = "SELECT  " & campo_Cod & " , rtrim(" & campo_Num & ") as " & campo_Num & _
              " , rtrim(" & campo_Des & ") as  " & campo_Des & _
              "  FROM " & nombre_tabla & _
              "  WHERE CODEMPRESA = " & valor_empresa & "  AND ORDEN = 1"

        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ser.Cerrar(cnn)
        Return ds

    End Function
    ''' <summary>
    ''' Returns an open reader over the company's ESTADO 9 sales with joined descriptions and null
    ''' totals shown as 0. condicion is appended verbatim after "AND V.ESTADO = 9", so it must
    ''' continue the WHERE clause or add an ORDER BY, for example " AND V.CODSUCURSAL = 2".
    ''' </summary>
    Public Function CargarComprobantes(ByVal codigo_empresa As Long, ByVal condicion As String) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT V.CODVENTA, V.CODCLIENTE, V.CODMONEDA, V.CODCOMPROBANTE, V.CODSUCURSAL, " _
        & "V.FECHAVENTA, ISNULL(V.TOTALEXENTA, 0) AS TOTALEXENTA, ISNULL(V.TOTALGRAVADA, 0) AS TOTALGRAVADA, " _
        & "ISNULL(V.TOTALIVA, 0) AS TOTALIVA, ISNULL(V.TOTALDESCUENTO, 0) AS TOTALDESCUENTO, " _
        & "ISNULL(V.COTIZACION1, 0) AS COTIZACION1, ISNULL(V.COTIZACION2, 0) AS COTIZACION2, " _
        & "V.NUMVENTA, V.FECGRA, ISNULL(V.TIPOVENTA, 0) AS TIPOVENTA, V.MODALIDADPAGO, " _
        & "V.CODVENDEDOR, RTRIM(VD.NUMVENDEDOR) AS NUMVENDEDOR, RTRIM(VD.DESVENDEDOR) AS DESVENDEDOR, " _
        & "RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, (RTRIM(C.APELLIDO)+', ' + RTRIM(C.NOMBRE)) AS NOMBRECLIENTE, " _
        & "ISNULL(C.DIASVENCIMIENTO, 0) AS DIASVENCIMIENTO, " _
        & "RTRIM(M.NUMMONEDA) AS NUMMONEDA, " _
        & "RTRIM(M.DESMONEDA) AS DESMONEDA, " _
        & "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " _
        & "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
        & "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " _
        & "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
        & "ISNULL(V.PORCENTAJEDESCUENTO, 0) AS PORCENTAJEDESCUENTO, V.ESTADO " _
        & "FROM VENTAS V, CLIENTES C, MONEDA M, SUCURSAL S, TIPOCOMPROBANTE TC, VENDEDOR VD " _
        & "WHERE V.CODEMPRESA = " & codigo_empresa & " " _
        & "AND V.CODCLIENTE = C.CODCLIENTE AND V.CODMONEDA = M.CODMONEDA " _
        & "AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODSUCURSAL = S.CODSUCURSAL AND V.CODVENDEDOR = VD.CODVENDEDOR " _
        & "AND V.ESTADO = 9 "
        sql = sql + condicion

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally
        End Try
    End Function
    ''' <summary>
    ''' For each dtGenerar row marked autorizado, it sets the sale to ESTADO 0 with the user and
    ''' timestamp. It then creates NumeroCuotas rows in FACTURACOBRAR that share out TotalFactura.
    ''' All sales in the table commit together, or all roll back together.
    ''' </summary>
    Public Function ModificaEstado(ByVal dtGenerar As DataTable, ByVal usuCodigo As Long, _
                               ByVal empCodigo As Long) As Boolean

        'Abrimos la conexion
        cnn = New SqlConnection
        cnn = ser.Abrir()
        'creamos instancia del comando
        Dim cmd As SqlCommand
        'creamos nuestra transaccion
        Dim Trans As SqlTransaction

        cmd = cnn.CreateCommand()

        'Iniciamos la transaccion
        Trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ComprobanteDesmarca")
        'le pasamos la transaccion al comando
        cmd.Connection = cnn
        cmd.Transaction = Trans

        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)

        Try
            Dim p As Integer
            Dim cuota As Integer
            Dim diasVencimiento As Integer
            Dim cantidadDecimal As Integer
            Dim importeTotalFactura As Decimal
            Dim importeCuota As Decimal
            Dim sumando As Decimal
            Dim importeCuotaOp As Decimal
            Dim cuotaSinDecimales As Integer
            Dim restando As Decimal
            Dim importe As String

            Try
                For a As Integer = 0 To dtGenerar.Rows.Count - 1 Step +1
                    'Si en listaGenerar envia valor de autorizado
                    If Not IsDBNull(dtGenerar.Rows(a).Item("autorizado")) Then

                        Dim [boolean] As Boolean

                        [boolean] = dtGenerar.Rows(a).Item("autorizado")

                        If [boolean] = True Then

                            sql = ""
                            sql = "UPDATE VENTAS SET ESTADO = 0, CODUSUARIO = " & usuCodigo & ", " _
                                      & "FECGRA = '" & strFecha & "' " _
                                      & "WHERE CODVENTA = " & dtGenerar.Rows(a).Item("codventa") & " "
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()


                            ' Resets the running totals per sale, so one sale's instalments never
                            ' carry sums over into the next sale.
                            p = 0
                            cuota = 0
                            diasVencimiento = 0
                            cantidadDecimal = 0
                            importeTotalFactura = 0
                            sumando = 0
                            importeCuota = 0
                            p = 0

                            cuota = dtGenerar.Rows(a).Item("NumeroCuotas")
                            diasVencimiento = dtGenerar.Rows(a).Item("DiasVencimiento")
                            cantidadDecimal = dtGenerar.Rows(a).Item("CantDecimales")
                            fecha = dtGenerar.Rows(a).Item("PrimerVencimiento")
                            importeTotalFactura = dtGenerar.Rows(a).Item("TotalFactura")


                            ' The even share is rounded to CantDecimales, for example 1000 / 3
                            ' with 0 decimals gives 333. NumeroCuotas of 0 makes the Decimal
                            ' division throw, which rolls back the whole batch.
                            importeCuota = Math.Round(importeTotalFactura / cuota, cantidadDecimal)

                            ' The last instalment absorbs the rounding difference. With 1000 split
                            ' in 3, the sum reaches 999, so the last one becomes 334. With 200
                            ' split in 3, each is 67 and the sum is 201, so the last one becomes
                            ' 66.
                            For p = 1 To cuota Step +1

                                ' Days are added before the first insert, so the first due date is
                                ' already PrimerVencimiento plus DiasVencimiento. With 30 days,
                                ' instalments fall on day 30, 60, 90 and so on after
                                ' PrimerVencimiento.
                                fecha = fecha.AddDays(diasVencimiento)

                                sumando = sumando + importeCuota
                                If p = cuota Then
                                    Select Case sumando
                                        Case Is < importeTotalFactura
                                            restando = importeTotalFactura - sumando
                                            importeCuota = importeCuota + restando
                                        Case Is > importeTotalFactura
                                            importeCuotaOp = sumando - importeTotalFactura
                                            importeCuota = importeCuota - importeCuotaOp
                                    End Select

                                End If
                                importe = ""
                                ' Net effect is a dot-decimal literal. 333.5 becomes "333,5", no
                                ' dots remain to strip, and the comma becomes a dot again, giving
                                ' "333.5". This text goes into the SQL unquoted.
                                importe = importeCuota.ToString(System.Globalization.CultureInfo.InvariantCulture).Replace(".", ",")
                                importe = importe.Replace(".", "")
                                importe = importe.Replace(",", ".")
                                ' A single instalment is numbered 0. Otherwise instalments are
                                ' numbered 1 to NumeroCuotas.
                                If cuota = 1 Then cuotaSinDecimales = 0 Else cuotaSinDecimales = p

                                'Aqui ingresaba a las cuotas
                                sql = ""
                                ' The same amount fills IMPORTECUOTA and SALDOCUOTA. FECGRA here
                                ' comes from the server's GETDATE(), not from strFecha.
                                sql = "INSERT INTO FACTURACOBRAR(CODNUMEROCUOTA, CODUSUARIO, CODEMPRESA, CODVENTA, FECHAVCTO, SALDOCUOTA," _
                                    & "IMPORTECUOTA, FECGRA)" _
                                    & "VALUES(" & cuotaSinDecimales & ", " & usuCodigo & ", " & empCodigo & ", " _
                                    & dtGenerar.Rows(a).Item("codventa") & ", @FECHAVCTO, " & importe & ", " _
                                    & importe & ", GETDATE())"

                                cmd.CommandText = sql
                                cmd.Parameters.Clear()
                                cmd.Parameters.AddWithValue("@FECHAVCTO", fecha)
                                cmd.ExecuteNonQuery()

                            Next
                        End If

                    End If
                Next

                ' Commits only after every authorised sale and all its instalments have been
                ' written.
                Trans.Commit()
                ModificaEstado = True
                Exit Function

            Catch ex As Exception

                ' The error is shown before the rollback is attempted, so it appears even when the
                ' rollback then fails.
                MsgBox(ex.ToString)


                Try
                    Trans.Rollback("ComprobanteDesmarca")
                Catch ex2 As SqlException
                    If Not Trans.Connection Is Nothing Then
                        ModificaEstado = False
                        Exit Function

                    End If
                End Try
                ModificaEstado = False
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Returns the CODMONEDA of the sale, read from the first row only. It returns 0 when the sale
    ''' does not exist and after an error that is shown.
    ''' </summary>
    Public Function DevuelveMoneda(ByVal codVenta As Long) As Long

        ser = New BD.ABD
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        sql = ""
        sql = "SELECT CODMONEDA FROM VENTAS WHERE CODVENTA = " & codVenta & ""
        cmd.Connection = cnn
        cmd.CommandText = sql
        Try
            dr = cmd.ExecuteReader
            While dr.Read()
                DevuelveMoneda = dr.Item("CODMONEDA")
                Exit While
            End While
            Exit Function
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Function
        Finally
            dr.Close()
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Returns an open reader over a budget's lines in LINEANUMERO order. CANTIDAD is aliased as
    ''' CANTIDADVENTA and DESCUENTO as DESC, the same names drDetalle returns, but there is no
    ''' COSTOPROMEDIO or COHEFICIENTE column. The caller's Close releases the connection. On error
    ''' it shows the exception and returns Nothing.
    ''' </summary>
    Public Function drDetallePresupuesto(ByVal codigo_presupuesto As Long) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT V.CODPRESUPUESTO, V.CODPRODUCTO, V.CANTIDAD AS CANTIDADVENTA, " _
        & "V.PRECIOVENTABRUTO, V.PRECIOVENTANETO, V.PRECIOVENTALISTA, V.COSTOULTIMO, V.IVA, V.[DESCUENTO] as [DESC], V.PORCENCOMI, " _
        & "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " _
        & "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA " _
        & "FROM PRESUPUESTOVENTASDETALLE V INNER JOIN PRODUCTOS P " _
        & "ON V.CODPRODUCTO = P.CODPRODUCTO " _
        & "WHERE V.CODPRESUPUESTO = " & codigo_presupuesto & " ORDER BY V.LINEANUMERO "
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Function
    Public Function Validar_Presupuesto(ByVal nombre_campo As String, _
                          ByVal nombre_tabla As String, _
                          ByVal campo_buscado As String, _
                          ByVal variable_ingresada As String, _
                          ByVal codigo_empresa As String) As Long


        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        ' The CASE checks ESTADO 1, then 2, then 3, and returns the first state that has a row
        ' matching the value with a positive maximum. For example, matching rows in states 2 and 3
        ' give 2. With no match the CASE yields NULL.
        sql = "select case when (SELECT MAX(" & nombre_campo & ") AS maximo FROM " & _
              nombre_tabla & " where " & campo_buscado & " = @VALOR " & _
              "and codempresa = " & codigo_empresa & " AND ESTADO=1) > 0  then 1 " & _
              "when (SELECT MAX(" & nombre_campo & ") AS maximo FROM " & _
              nombre_tabla & " where " & campo_buscado & " = @VALOR " & _
              "and codempresa = " & codigo_empresa & " AND ESTADO=2) > 0  then 2 " & _
              "when (SELECT MAX(" & nombre_campo & ") AS maximo FROM " & _
              nombre_tabla & " where " & campo_buscado & " = @VALOR " & _
              "and codempresa = " & codigo_empresa & " AND ESTADO=3) > 0  then 3 end as Existe"
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@VALOR", If(variable_ingresada, ""))
            ' A plain reader is used here, not CloseConnection, because the connection is closed
            ' explicitly in the inner Finally.
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                ' When the result is NULL, or when no row is read, assigning it to Long throws and
                ' the Catch returns 0. The inner Finally still closes both the reader and the
                ' connection.
                Validar_Presupuesto = dr.Item("existe")
            Catch
                Validar_Presupuesto = 0
                Exit Function
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try

        Finally

        End Try

    End Function
    ''----ESTE ES PARA EL STOCK TOTAL--------
    Public Function Existencia_total_Producto(ByVal codigo_de_producto As Long, _
                                           ByVal codigo_empresa As Long) As DataSet

        Dim sql As String
        Dim cnn As SqlConnection
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()

        da = New SqlDataAdapter

        sql = ""
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, S.DESSUCURSAL, ISNULL(PS.CANTIDAD,0) AS CANTIDAD " _
        & "FROM PRODUCTOSUCURSAL PS, SUCURSAL S " _
        & "WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND PS.CODPRODUCTO = " & codigo_de_producto & " "
        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet()
            da.Fill(ds)
            ser.Cerrar(cnn)
            Return ds
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Inserts one MAGICIVA row per detail row (Codigo, Importe, Impuesto), converting the amounts
    ''' the same way as the sale lines. The statements run on the passed cmd, so they belong to
    ''' whatever transaction that command already carries. This method never commits or rolls back.
    ''' On error it shows the message and returns False, otherwise True.
    ''' </summary>
    Private Function InsertardetalleMIVA(ByVal detalleMIVA As DataTable,
                               ByVal myTrans As SqlTransaction,
                               ByVal cnn As SqlConnection,
                               ByVal cmd As SqlCommand,
                                Optional ByVal Codigo_ConCompras As String = "",
                                Optional ByVal Codigo_ConVentas As String = "",
                                Optional ByVal Codigo_Ventas As String = "") As Boolean

        Dim i As Integer

        Dim importe As String
        Dim impuesto As String

        Try
            For i = 0 To detalleMIVA.Rows.Count - 1 Step +1

                importe = detalleMIVA.Rows(i).Item("Importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")

                impuesto = detalleMIVA.Rows(i).Item("Impuesto")
                impuesto = impuesto.Replace(".", "")
                impuesto = impuesto.Replace(",", ".")

                ' The target key column is picked by which optional code is non-empty. If several
                ' are set, the later block overwrites sql, so Codigo_Ventas wins over
                ' Codigo_ConVentas, which wins over Codigo_ConCompras. If none is set, sql stays
                ' empty and ExecuteNonQuery throws, which returns False.
                sql = ""
                If Codigo_ConCompras <> "" Then
                    sql = "INSERT INTO MAGICIVA (codiva, importe, impuesto, codconcompra) VALUES ( " _
                    & " " & detalleMIVA.Rows(i).Item("Codigo") & ", " _
                    & "" & importe & ", " _
                    & "" & impuesto & ", " _
                    & "" & Codigo_ConCompras & ")"
                End If

                If Codigo_ConVentas <> "" Then
                    sql = "INSERT INTO MAGICIVA ( codiva, importe, impuesto, codconventas) VALUES ( " _
                    & " " & detalleMIVA.Rows(i).Item("Codigo") & ", " _
                    & "" & importe & ", " _
                    & "" & impuesto & ", " _
                    & "" & Codigo_ConVentas & ")"
                End If

                If Codigo_Ventas <> "" Then
                    sql = "INSERT INTO MAGICIVA ( codiva, importe, impuesto, codventa) VALUES ( " _
                    & " " & detalleMIVA.Rows(i).Item("Codigo") & ", " _
                    & "" & importe & ", " _
                    & "" & impuesto & ", " _
                    & "" & Codigo_Ventas & ")"
                End If

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns the company's IVA rates and coefficients. Each row also carries an IMPORTE column
    ''' fixed at 0.00, so the resulting table has a place for an amount per rate.
    ''' </summary>
    Public Function DsIva(ByVal cod_empresa As Long) As DataSet
        cnn2 = New SqlConnection
        cnn2 = ser2.Abrir()
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT PORCENTAJEIVA, COHEFICIENTE, 0.00 as IMPORTE FROM IVA WHERE CODEMPRESA = " & cod_empresa & "", cnn2)
        Dim ds As New DataSet
        da.Fill(ds)
        ser2.Cerrar(cnn2)
        Return ds
    End Function

    ''' <summary>
    ''' Returns the company's discount percentages, each with an IMPORTE column starting at 0.00, in
    ''' the same shape as DsIva.
    ''' </summary>
    Public Function DsDescuento(ByVal cod_empresa As Long) As DataSet
        cnn2 = New SqlConnection
        cnn2 = ser2.Abrir()
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT PORCENTAJEDESCUENTO, 0.00 as IMPORTE FROM DESCUENTOPRODUCTO WHERE CODEMPRESA = " & cod_empresa & "", cnn2)
        Dim ds As New DataSet
        da.Fill(ds)
        ser2.Cerrar(cnn2)
        Return ds
    End Function

End Class
