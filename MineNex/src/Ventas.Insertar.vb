' Records a complete sale inside one SQL Server transaction. It numbers and inserts the sale
' header, writes the item lines and subtracts branch stock. It then creates instalments for credit
' sales and links a source budget; when payment rows are supplied, it registers a cash income with
' its payment forms, cheques, cards and credit notes. Every statement runs through one SqlCommand
' bound to the same connection and transaction, so a stock rejection or a SqlException part way
' through undoes all earlier writes. Comma-decimal text from the caller is converted to dot form,
' and ValorSql turns Nothing or the marker "NULL" into a database null.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class Ventas


    ''' <summary>
    ''' Returns the new CODVENTA when everything commits, and 0 when stock is insufficient or a
    ''' SqlException occurs. The DataTables must carry the column names read below. dtFormaCobro
    ''' needs a primary key matching its Linea values, because cheque, card and credit-note rows are
    ''' matched to it with Rows.Find. Exceptions other than SqlException are not caught here; they
    ''' leave the method after Finally has closed the connection.
    ''' </summary>
    Function insertar(ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numVenta As String, ByVal fechaVenta As Date, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_descuento As String, ByVal porcendescuento As String, ByVal codvendedor As Integer, ByVal estado As Integer, ByVal tipoVenta As String, ByVal detalles As DataTable, ByVal detcobranza As DataTable, ByVal modalidad As String, ByVal codigo_ip As String, ByVal tipoprecio As Integer, ByVal direnvio As String, ByVal codigo_ip2 As String, ByVal codCompro As Integer, ByVal comisionprofesional As String, ByVal codClienteprofesional As String, ByVal codruta As String, ByVal codcondicion As Long, ByVal codlista As Long, ByVal codchofer As String, ByVal numSucursal As String, ByVal promedioComision As String, ByVal numSucursalPertenece As String, ByVal PuntoExpedicion2 As String, ByVal numCaja As Long, ByVal vuelto As String, ByRef dtFormaCobro As DataTable, ByRef dtCheque As DataTable, ByVal dtTarjeta As DataTable, ByVal dtNotaCredito As DataTable, ByVal codCobrador As String, ByVal stocknegativo As String, ByVal _NroTimbrado As String, Optional ByVal codPedido As String = "0", Optional ByVal codpresupuesto As Long = 0, Optional ByVal entregado As Long = 0, Optional ByVal cuotas As String = "0") As Long

        Dim idIngreso As Long
        Dim idventa As Long
        Dim importe As String
        Dim numero As String
        Dim linea As Integer
        Dim fila As DataRow
        Dim cotizacionCobro1, cotizacionCobro2, importeCobro As String
        Dim cantidad, codproducto, costopromedio, descripcion As String
        Dim reg As Integer
        Dim porcencomi, descuento, iva, precio, preciolista, precioneto, ultimocosto As String
        Dim codComprobanteNC As Long

        ' The literal "NULL" is the marker ValorSql recognises, so an order, driver or route code
        ' of "0" becomes a database NULL rather than a zero code. For example, codruta "0" becomes
        ' "NULL" and then DBNull.Value.
        If codPedido = "0" Then codPedido = "NULL"
        If codchofer = "0" Then codchofer = "NULL"
        If codruta = "0" Then codruta = "NULL"
        Dim cmd As New SqlCommand
        ' ser, cnn, dr, sql, fecha and strFecha are not declared in this method, so their state
        ' lives outside it. The connection returned by ser.Abrir is the one the transaction starts
        ' on, and the Finally block hands it back to ser.Cerrar.
        ser = New BD.ABD
        cnn = New SqlConnection

        cnn = ser.Abrir

        costo_promedio = 0


        ' The text is compared with the number 0, so VB converts it to a number first; "0" is
        ' replaced by the "NULL" marker and is later sent as DBNull.
        If codClienteprofesional = 0 Then codClienteprofesional = "NULL"

        fecha = Now

        strFecha = fecha
        Dim tran As SqlClient.SqlTransaction

        ' The transaction is named so that both rollback calls below can address it as
        ' "Comprobanteventas". ReadCommitted combined with the UPDLOCK/HOLDLOCK hints in the SQL
        ' decides how concurrent sales wait for each other.
        tran = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")

        cmd.Connection = cnn
        cmd.Transaction = tran
        ' Converts comma-decimal text to the dot form SQL Server parses. "1.234,56" first loses
        ' its thousands dot, giving "1234,56", and then the comma becomes a dot, giving "1234.56".
        ' The same two Replace calls are applied to every amount below.
        promedioComision = promedioComision.Replace(".", "")
        promedioComision = promedioComision.Replace(",", ".")

        Try

            sql = ""

            ' Builds one batch that reserves the next CODVENTA, composes a printed number, inserts
            ' the header, advances the DETPC counter and returns CODIGO and NUMERO.
            ' MAX(CODVENTA)+1 is read under UPDLOCK and HOLDLOCK, so the lock lasts until the
            ' transaction ends; a concurrent sale waits instead of reading the same maximum. The
            ' number is the branch text plus the expedition text, each held as CHAR(3), plus the
            ' order number zero-padded to seven digits: "001", "002" and 45 give "0010020000045".
            sql = "DECLARE @EXISTE NUMERIC(18), " & vbCrLf & _
                  "@CODVENTA NUMERIC(9), @CONDICION INTEGER, " & vbCrLf & _
                  "@NUMEROCOMPROBANTE VARCHAR(20), " & vbCrLf & _
                  "@NUMEROCOMPROBANTE1 AS VARCHAR(20), " & vbCrLf & _
                  "@NUMORDEN NUMERIC(18), " & vbCrLf & _
                  "@NUMSUCURSAL AS CHAR(3), " & vbCrLf & _
                  "@NROTIMBRADO AS CHAR(3) " & vbCrLf & _
                  "SET @NUMSUCURSAL = @PSUCURSAL" & vbCrLf & _
                  "SET @CODVENTA = (SELECT ISNULL(MAX(CODVENTA),0)+1 FROM VENTAS WITH (UPDLOCK, HOLDLOCK)) " & _
                  "SET @CONDICION = 10 " & vbCrLf & _
                  "SET @NROTIMBRADO = @PEXPEDICION " & vbCrLf & _
                  "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO + 1,1) AS ULTIMO FROM DETPC D " & vbCrLf & _
                  "WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "AND D.CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
                  "AND D.IP = @IP " & vbCrLf & _
                  "AND D.CODCOMPROBANTE = " & codCompro & "), 1) " & vbCrLf & _
                  "WHILE @CONDICION = 10 " & vbCrLf & _
                  vbTab & "BEGIN " & vbCrLf & _
                  "       SET @NUMEROCOMPROBANTE1 = @NUMSUCURSAL + @NROTIMBRADO + REPLICATE('0', 7 - LEN(@NUMORDEN)) + RTRIM(@NUMORDEN) " & vbCrLf & _
                  vbTab & vbTab & "SELECT @EXISTE=ISNULL(MAX(CODVENTA),0) FROM VENTAS " & vbCrLf & _
                  "       WHERE NUMVENTA = @NUMEROCOMPROBANTE1  " & vbCrLf & _
                  "       AND CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
                  "       AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
                  "       AND NROTIMBRADO = @TIMBRADO " & vbCrLf & _
                  vbTab & vbTab & "IF @EXISTE = 0 " & vbCrLf & _
                  vbTab & vbTab & vbTab & "BEGIN " & vbCrLf & _
                  vbTab & vbTab & vbTab & vbTab & "SET @NUMEROCOMPROBANTE = @NUMEROCOMPROBANTE1 " & vbCrLf & _
                  vbTab & vbTab & vbTab & vbTab & "SET @CONDICION = 20 " & vbCrLf & _
                  vbTab & vbTab & vbTab & "END " & vbCrLf & _
                  vbTab & vbTab & "ELSE " & vbCrLf & _
                  vbTab & vbTab & vbTab & "BEGIN " & vbCrLf & _
                  vbTab & vbTab & vbTab & vbTab & "SET @NUMORDEN = @NUMORDEN + 1 " & vbCrLf & _
                  vbTab & vbTab & vbTab & "END " & vbCrLf & _
                  vbTab & "END " & vbCrLf
            ' The WHILE loop above starts from DETPC.ULTIMO+1, or from 1 when no counter row
            ' exists. It adds 1 until no VENTAS row of this branch, comprobante and timbrado
            ' already uses the composed text. The header stores that text in NUMVENTA and the bare
            ' order number in NUMVENTATIMBRADO. The DETPC update then records the order number as
            ' ULTIMO, so the next sale for the same key starts one higher.
            sql = sql & "INSERT INTO VENTAS(CODVENTA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCLIENTE, " & _
                "CODCOMPROBANTE, NUMVENTA, NUMVENTATIMBRADO, FECHAVENTA, PORCENTAJEDESCUENTO, CODVENDEDOR, " & _
                "TIPOVENTA, COTIZACION1, COTIZACION2, MODALIDADPAGO, TOTALEXENTA, TOTALGRAVADA, TOTALIVA, " & _
                "TOTALDESCUENTO, ESTADO, FECGRA, TIPOPRECIO, DIRENVIO, COMISIONPROFESIONAL, CODCLIENTEPROFESIONAL, " & _
                "CODRUTA, CODCONDICION, CODLISTA, CODCHOFER, PROMEDIOCOMISION, CODPEDIDO, ENTREGADO, CUOTAS,NROTIMBRADO) " & _
                " VALUES (@CODVENTA, " & codMoneda & ", " & _
                codUsuario & ", " & _
                codEmpresa & ", " & _
                codSucursal & ", " & _
                codCliente & ", " & _
                codComprobante & ", @NUMEROCOMPROBANTE1, @NUMORDEN, @FECHAVENTA, " & _
                "@PORCENDESCUENTO, " & codvendedor & ", " & _
                "@TIPOVENTA, " & _
                "@COTIZACION1, " & _
                "@COTIZACION2, " & _
                "@MODALIDAD, " & _
                "@TOTALEXENTA, " & _
                "@TOTALGRAVADA, " & _
                "@TOTALIVA, " & _
                "@TOTALDESCUENTO, " & _
                estado & ", GETDATE(), " & _
                tipoprecio & ", @DIRENVIO, " & _
                "@COMISIONPROFESIONAL, " & _
                "@CODCLIENTEPROFESIONAL, " & _
                "@CODRUTA, " & _
                codcondicion & ", " & _
                codlista & ", " & _
                "@CODCHOFER, " & _
                "@PROMEDIOCOMISION, " & _
                "@CODPEDIDO, " & _
                entregado & ", " & _
                "@CUOTAS, " & _
                "@TIMBRADO) " & _
                "UPDATE DETPC SET ULTIMO =  @NUMORDEN " & _
                "WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & _
                " AND CODSUCURSAL = " & codSucursal & " AND CODCOMPROBANTE = " & codCompro & _
                " SELECT @CODVENTA AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If(x, "") makes these parameters always carry a non-null string, while the nullable
            ' fields go through ValorSql so they can become a database NULL.
            cmd.Parameters.AddWithValue("@PSUCURSAL", If(numSucursalPertenece, ""))
            cmd.Parameters.AddWithValue("@FECHAVENTA", fechaVenta)
            cmd.Parameters.AddWithValue("@PEXPEDICION", If(PuntoExpedicion2, ""))
            ' The @IP text both selects the DETPC counter row and filters its update, so different
            ' codigo_ip values keep separate counters.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            ' @TIMBRADO limits the duplicate-number check to this timbrado and is stored in
            ' NROTIMBRADO. @PEXPEDICION only supplies the middle part of the printed number.
            cmd.Parameters.AddWithValue("@TIMBRADO", ValorSql(_NroTimbrado))
            cmd.Parameters.AddWithValue("@PORCENDESCUENTO", ValorSql(porcendescuento))
            cmd.Parameters.AddWithValue("@TIPOVENTA", ValorSql(tipoVenta))
            cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacion2))
            cmd.Parameters.AddWithValue("@MODALIDAD", If(modalidad, ""))
            cmd.Parameters.AddWithValue("@TOTALEXENTA", ValorSql(total_exenta))
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", ValorSql(total_gravada))
            cmd.Parameters.AddWithValue("@TOTALIVA", ValorSql(total_iva))
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", ValorSql(total_descuento))
            cmd.Parameters.AddWithValue("@COMISIONPROFESIONAL", ValorSql(comisionprofesional))
            cmd.Parameters.AddWithValue("@CODCLIENTEPROFESIONAL", ValorSql(codClienteprofesional))
            cmd.Parameters.AddWithValue("@CODRUTA", ValorSql(codruta))
            cmd.Parameters.AddWithValue("@CODCHOFER", ValorSql(codchofer))
            cmd.Parameters.AddWithValue("@PROMEDIOCOMISION", ValorSql(promedioComision))
            cmd.Parameters.AddWithValue("@CODPEDIDO", ValorSql(codPedido))
            cmd.Parameters.AddWithValue("@CUOTAS", ValorSql(cuotas))
            cmd.Parameters.AddWithValue("@DIRENVIO", If(direnvio, ""))

            ' The batch yields a single row. Its code becomes the foreign key for every later
            ' insert, and the number feeds the audit record. The parameters are cleared afterwards
            ' because each following statement defines its own.
            dr = cmd.ExecuteReader

            If dr.HasRows Then

                dr.Read()
                idventa = dr("CODIGO")
                numero = dr("NUMERO")
                dr.Close()

            End If

            cmd.Parameters.Clear()

            ' First pass: inserts one VENTASDETALLE row per item. LINEANUMERO is sent as the SQL
            ' expression reg + 1, so the first row is numbered 1. All nine amounts go through the
            ' same thousands/decimal normalisation before ValorSql.
            For reg = 0 To detalles.Rows.Count - 1

                cantidad = detalles.Rows(reg).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                precio = detalles.Rows(reg).Item("precioventabruto")
                precio = precio.Replace(".", "")
                precio = precio.Replace(",", ".")
                precioneto = detalles.Rows(reg).Item("precioventaneto")
                precioneto = precioneto.Replace(".", "")
                precioneto = precioneto.Replace(",", ".")
                preciolista = detalles.Rows(reg).Item("precioventalista")
                preciolista = preciolista.Replace(".", "")
                preciolista = preciolista.Replace(",", ".")
                costopromedio = detalles.Rows(reg).Item("costopromedio")
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")
                ultimocosto = detalles.Rows(reg).Item("ultimocosto")
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")
                iva = detalles.Rows(reg).Item("poriva")
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")
                descuento = detalles.Rows(reg).Item("pordesc")
                descuento = descuento.Replace(".", "")
                descuento = descuento.Replace(",", ".")
                porcencomi = detalles.Rows(reg).Item("porcencomi")
                porcencomi = porcencomi.Replace(".", "")
                porcencomi = porcencomi.Replace(",", ".")
                codproducto = detalles.Rows(reg).Item("Codigo")
                descripcion = detalles.Rows(reg).Item("Descripcion")
                sql = ""
                sql = "INSERT INTO VENTASDETALLE(CODPRODUCTO, CODVENTA, CODMONEDA, CANTIDADVENTA, PRECIOVENTABRUTO, " & _
                      "PRECIOVENTANETO, PRECIOVENTALISTA, COSTOPROMEDIO, COSTOULTIMO, IVA, [DESC], PORCENCOMI, LINEANUMERO, LINEAPEDIDO,DESCRIPCIONPRODUCTO) " & _
                      "VALUES (@CODPRODUCTO, " & idventa & ", @CODMONEDA, @CANTIDAD, @PRECIOBRUTO, @PRECIONETO, @PRECIOLISTA, @COSTOPROMEDIO, @COSTOULTIMO, @IVA, " & _
                      "@DESCUENTO, @PORCENCOMI, " & reg & " + 1, @LINEAPEDIDO, @DESCRIPCIONPRODUCTO) "

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The product key comes from the Codproducto column, and the line currency comes
                ' from the row itself rather than from codMoneda. LINEAPEDIDO is passed through
                ' unchanged.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(reg).Item("Codproducto"))
                cmd.Parameters.AddWithValue("@CODMONEDA", detalles.Rows(reg).Item("codmoneda"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ValorSql(cantidad))
                cmd.Parameters.AddWithValue("@PRECIOBRUTO", ValorSql(precio))
                cmd.Parameters.AddWithValue("@PRECIONETO", ValorSql(precioneto))
                cmd.Parameters.AddWithValue("@PRECIOLISTA", ValorSql(preciolista))
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", ValorSql(costopromedio))
                cmd.Parameters.AddWithValue("@COSTOULTIMO", ValorSql(ultimocosto))
                cmd.Parameters.AddWithValue("@IVA", ValorSql(iva))
                cmd.Parameters.AddWithValue("@DESCUENTO", ValorSql(descuento))
                cmd.Parameters.AddWithValue("@PORCENCOMI", ValorSql(porcencomi))
                cmd.Parameters.AddWithValue("@LINEAPEDIDO", detalles.Rows(reg).Item("LINEAPEDIDO"))
                cmd.Parameters.AddWithValue("@DESCRIPCIONPRODUCTO", If(descripcion, ""))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Second pass, after all lines are written: for each item it reads the branch stock,
            ' rejects the sale when the quantity exceeds it and negative stock is not allowed, and
            ' otherwise subtracts the quantity. Because this runs in the same transaction, a
            ' rejection on a later item also undoes the stock already subtracted for earlier ones.
            For reg = 0 To detalles.Rows.Count - 1

                'verificacion de stock negativo 
                sql = ""
                sql = "SELECT ISNULL(CODPRODUCTO,0) AS EXISTE, CANTIDAD AS EXISTENCIA FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & codSucursal & _
                      " AND CODPRODUCTO = @CODPRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(reg).Item("CODPRODUCTO"))
                dr = cmd.ExecuteReader()
                ' When the product has no PRODUCTOSUCURSAL row, Read returns False and reading
                ' dr("existe") throws. The empty Catch swallows that and leaves existe = 0 and
                ' existencia = 0. The check below and the insert branch then treat the product as
                ' having no stock row and nothing on hand.
                Dim existe As Integer = 0
                Dim existencia As Decimal = 0

                Try
                    dr.Read()
                    If dr("existe") = 0 Then

                        existe = 0

                    Else

                        existe = 1
                        existencia = dr("EXISTENCIA")

                    End If
                Catch
                Finally

                    dr.Close()

                End Try

                ' Example: toma 5 with existencia 3 and stocknegativo "0" rolls back. With any
                ' other stocknegativo value the sale continues and stock goes to -2. A product
                ' without a stock row has existencia 0, so any positive quantity is rejected
                ' unless negative stock is allowed.
                Dim toma As Decimal = detalles.Rows(reg).Item("cantidad")

                If toma > existencia And stocknegativo = "0" Then

                    idventa = 0

                    ' After the rollback, Exit Try skips the remaining steps and the commit.
                    ' insertar is never assigned on this path, so the function returns 0 once
                    ' Finally has closed the connection.
                    tran.Rollback("Comprobanteventas")

                    MsgBox("El producto: " + detalles.Rows(reg).Item("CODIGO") + " " + detalles.Rows(reg).Item("DESCRIPCION") + " no tiene suficiente stock!!!...", 16, "ADVERTENCIA !!!")

                    Exit Try

                End If

                ' The @CODPRODUCTO parameter from the stock query is still in the collection and
                ' is reused by the INSERT or UPDATE below. No Parameters.Clear may go between the
                ' query and these statements. The text is parsed with the invariant culture
                ' because it is already in dot-decimal form.
                cantidad = detalles.Rows(reg).Item("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                cmd.Parameters.AddWithValue("@CANTIDAD", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))

                ' With no stock row yet, one is created holding the negated quantity, so selling 3
                ' units gives CANTIDAD -3 with STOCKINICIAL 0. The sale date goes into
                ' ULTIMOINVENTARIO.
                If existe = 0 Then

                    sql = ""

                    sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                          "VALUES (@CODPRODUCTO, " & codSucursal & ", @CANTIDAD *-1, 0, '" & _
                          fechaVenta & "', GETDATE())"

                Else

                    sql = ""

                    ' The subtraction uses the column's current value in SQL, not the existencia
                    ' value read above.
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                          "WHERE CODSUCURSAL = " & codSucursal & " AND CODPRODUCTO = @CODPRODUCTO"


                End If

                cmd.CommandText = sql

                cmd.ExecuteNonQuery()

            Next

            ' Instalments are only created when estado is 0 and Val(modalidad) is 1. Val returns 0
            ' for empty or non-numeric text, so such values skip this block. Each detcobranza row
            ' becomes one FACTURACOBRAR row whose SALDOCUOTA starts equal to its IMPORTECUOTA.
            If estado = 0 And Val(modalidad) = 1 Then

                For reg = 0 To detcobranza.Rows.Count - 1

                    importe = detcobranza.Rows(reg).Item("importe")
                    importe = importe.Replace(".", "")
                    importe = importe.Replace(",", ".")

                    sql = ""

                    sql = "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, " & _
                          "IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                          "VALUES (" & idventa & ", @CUOTA" & _
                          ", " & codUsuario & ", " & "" & codEmpresa & ", @VENCIMIENTO, " & _
                          "@IMPORTE, @IMPORTE, " & "GETDATE())"

                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CUOTA", detcobranza.Rows(reg).Item("cuota"))
                    ' The due date is sent as its string form, so SQL Server converts it to the
                    ' column's type.
                    cmd.Parameters.AddWithValue("@VENCIMIENTO", detcobranza.Rows(reg).Item("vencimiento").ToString())
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importe))
                    cmd.ExecuteNonQuery()

                Next

            End If

            ' A sale created from a budget writes its new code back into PRESUPUESTOVENTAS. The
            ' default value of 0 skips this step.
            If codpresupuesto > 0 Then

                sql = ""

                sql = "UPDATE PRESUPUESTOVENTAS SET CODVENTAS = " & idventa & " " & _
                      "WHERE CODPRESUPUESTO = " & codpresupuesto & " "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            End If

            ' The cash block only runs when payment forms were supplied. Cheques, cards and credit
            ' notes are processed inside it, so they are ignored when dtFormaCobro is empty.
            If dtFormaCobro.Rows.Count > 0 Then

                vuelto = vuelto.Replace(".", "")
                vuelto = vuelto.Replace(",", ".")
                sql = ""
                ' The income code is reserved with the same MAX+1 under UPDLOCK/HOLDLOCK pattern
                ' as the sale code. CAJAFACTURASCOBRADAS links that income to the sale just
                ' created. The returned CODIGO becomes the foreign key for every payment-detail
                ' row below; TIPOINGRESO is fixed at 0 and OBSERVACION at an empty string.
                sql = "DECLARE @CODIGO NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESO),0) + 1 FROM CAJAINGRESOS WITH (UPDLOCK, HOLDLOCK) )" & vbCrLf & _
                      "INSERT INTO CAJAINGRESOS(CODINGRESO, TIPOINGRESO, CODUSUARIO, CODEMPRESA, NUMCAJA, CODMONEDA, " & _
                      "COTIZACION1, COTIZACION2, VUELTO, FECINGRESO, FECGRA, OBSERVACION, CODCOBRADOR) " & _
                      "VALUES(@CODIGO, 0, " & codUsuario & ", " & _
                      codEmpresa & ", " & _
                      numCaja & ", " & _
                      codMoneda & ", " & _
                      "@COTIZACION1, " & _
                      "@COTIZACION2, " & _
                      "@VUELTO, " & _
                      "@FECHAVENTA, GETDATE(), '', @CODCOBRADOR) " & vbCrLf & _
                      "INSERT INTO CAJAFACTURASCOBRADAS(CODINGRESO, CODVENTA) VALUES(@CODIGO, " & idventa & ") " & _
                      "SELECT @CODIGO AS CODIGO "

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacion1))
                cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacion2))
                cmd.Parameters.AddWithValue("@VUELTO", ValorSql(vuelto))
                cmd.Parameters.AddWithValue("@CODCOBRADOR", ValorSql(codCobrador))
                cmd.Parameters.AddWithValue("@FECHAVENTA", fechaVenta)
                dr = cmd.ExecuteReader

                If dr.HasRows Then

                    dr.Read()
                    idIngreso = dr("CODIGO")
                    dr.Close()

                End If

                'detalle de formas de cobro
                sql = ""
                ' Each payment form row is stored with its own Linea as CODFORMACOBRO. Cheque,
                ' card and credit-note rows refer back to it by that same Linea.
                For reg = 0 To dtFormaCobro.Rows.Count - 1

                    cotizacionCobro1 = dtFormaCobro.Rows(reg).Item("Cotizacion1")
                    cotizacionCobro2 = dtFormaCobro.Rows(reg).Item("Cotizacion2")
                    importeCobro = dtFormaCobro.Rows(reg).Item("Importe")
                    cotizacionCobro1 = cotizacionCobro1.Replace(".", "")
                    cotizacionCobro1 = cotizacionCobro1.Replace(",", ".")
                    cotizacionCobro2 = cotizacionCobro2.Replace(".", "")
                    cotizacionCobro2 = cotizacionCobro2.Replace(",", ".")
                    importeCobro = importeCobro.Replace(".", "")
                    importeCobro = importeCobro.Replace(",", ".")
                    sql = ""
                    sql = "INSERT INTO CAJAFORMACOBRO(CODFORMACOBRO, CODINGRESO, CODFORCOBRO, CODMONEDA, " & _
                          "COTIZACION1, COTIZACION2, IMPORTE) " & _
                          "VALUES(@LINEA, " & _
                          idIngreso & ", " & _
                          "@CODFORCOBRO, " & _
                          "@CODMONEDA, " & _
                          "@COTIZACION1, " & _
                          "@COTIZACION2, " & _
                          "@IMPORTE)"
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@LINEA", dtFormaCobro.Rows(reg).Item("Linea"))
                    cmd.Parameters.AddWithValue("@CODFORCOBRO", dtFormaCobro.Rows(reg).Item("CodForCobro"))
                    cmd.Parameters.AddWithValue("@CODMONEDA", dtFormaCobro.Rows(reg).Item("CodMoneda"))
                    cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacionCobro1))
                    cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacionCobro2))
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importeCobro))
                    cmd.ExecuteNonQuery()

                Next

                'Carga de Cheques
                sql = ""

                For reg = 0 To dtCheque.Rows.Count - 1

                    linea = dtCheque.Rows(reg).Item("Linea")

                    ' Find looks up the payment form by primary key. The cheque's amount, rates
                    ' and currency are taken from that parent row, not from dtCheque. If no row
                    ' matches, Find returns Nothing, and reading fila raises an exception that the
                    ' SqlException handler does not catch.
                    fila = dtFormaCobro.Rows.Find(linea)

                    cotizacionCobro1 = fila("Cotizacion1")
                    cotizacionCobro2 = fila("Cotizacion2")
                    importeCobro = fila("Importe")
                    cotizacionCobro1 = cotizacionCobro1.Replace(".", "")
                    cotizacionCobro1 = cotizacionCobro1.Replace(",", ".")
                    cotizacionCobro2 = cotizacionCobro2.Replace(".", "")
                    cotizacionCobro2 = cotizacionCobro2.Replace(",", ".")
                    importeCobro = importeCobro.Replace(".", "")
                    importeCobro = importeCobro.Replace(",", ".")

                    sql = ""
                    sql = "INSERT INTO CAJACHEQUESRECIBIDOS(CODFORMACOBRO, CODINGRESO, CODBANCO, NUMCHEQUE, " & _
                          "CODMONEDA, CODSUCURSAL, CODESTADO, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTE, " & _
                          "COTIZACION1, COTIZACION2, FECGRA, LIBRADOR) " & _
                          "VALUES(" & linea & ", " & idIngreso & ", " & _
                          "@CODBANCO, " & _
                          "@NUMCHEQUE, " & _
                          "@CODMONEDA, " & _
                          "" & codSucursal & ", " & _
                          "@CODESTADO, " & _
                          "" & codUsuario & ", " & _
                          "" & codEmpresa & ", " & _
                          "@VENCIMIENTO, " & _
                          "@IMPORTE, " & _
                          "@COTIZACION1, " & _
                          "@COTIZACION2, GETDATE(), " & _
                          "@LIBRADOR)"
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CODBANCO", dtCheque.Rows(reg).Item("CodBanco"))
                    cmd.Parameters.AddWithValue("@CODMONEDA", fila("CodMoneda"))
                    cmd.Parameters.AddWithValue("@CODESTADO", dtCheque.Rows(reg).Item("CodEstado"))
                    cmd.Parameters.AddWithValue("@VENCIMIENTO", dtCheque.Rows(reg).Item("Vencimiento").ToString())
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importeCobro))
                    cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacionCobro1))
                    cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacionCobro2))
                    cmd.Parameters.AddWithValue("@NUMCHEQUE", dtCheque.Rows(reg).Item("Numero").ToString())
                    cmd.Parameters.AddWithValue("@LIBRADOR", dtCheque.Rows(reg).Item("Librador").ToString())
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next

                'Carga de Tarjetas

                sql = ""

                ' Card rows follow the cheque pattern: amount, currency and rates come from the
                ' matching payment form, and ESTADO starts at 0.
                For reg = 0 To dtTarjeta.Rows.Count - 1

                    linea = dtTarjeta.Rows(reg).Item("Linea")

                    fila = dtFormaCobro.Rows.Find(linea)

                    cotizacionCobro1 = fila("Cotizacion1")
                    cotizacionCobro2 = fila("Cotizacion2")
                    importeCobro = fila("Importe")
                    cotizacionCobro1 = cotizacionCobro1.Replace(".", "")
                    cotizacionCobro1 = cotizacionCobro1.Replace(",", ".")
                    cotizacionCobro2 = cotizacionCobro2.Replace(".", "")
                    cotizacionCobro2 = cotizacionCobro2.Replace(",", ".")
                    importeCobro = importeCobro.Replace(".", "")
                    importeCobro = importeCobro.Replace(",", ".")

                    sql = ""
                    sql = "INSERT CAJATARJETAS(CODFORMACOBRO, CODINGRESO, " & _
                          "CODTARJETA, NUMTARJETA, IMPORTE, ESTADO, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                          "VALUES(" & linea & ", " & idIngreso & ", " & _
                          "@CODTARJETA, " & _
                          "@NUMTARJETA, " & _
                          "@IMPORTE, " & _
                          "0, " & _
                          "@CODMONEDA, " & _
                          "@COTIZACION1, " & _
                          "@COTIZACION2)"
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CODTARJETA", dtTarjeta.Rows(reg).Item("CodTarjeta"))
                    cmd.Parameters.AddWithValue("@NUMTARJETA", dtTarjeta.Rows(reg).Item("Numero").ToString())
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importeCobro))
                    cmd.Parameters.AddWithValue("@CODMONEDA", fila("CodMoneda"))
                    cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacionCobro1))
                    cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacionCobro2))
                    cmd.ExecuteNonQuery()
                Next

                'Carga de NotaCredito
                codComprobanteNC = sentFuncion.Validar_Tabla("CODCOMPROBANTE", "TIPOCOMPROBANTE", "NCREDITO", 1, codEmpresa)
                For reg = 0 To dtNotaCredito.Rows.Count - 1
                    linea = dtNotaCredito.Rows(reg).Item("Linea")
                    fila = dtFormaCobro.Rows.Find(linea)
                    ' When the comprobante lookup above yields 0, the first note's CODFORCOBRO is
                    ' used instead. Because the variable is then non-zero, that value is kept for
                    ' every following note.
                    If codComprobanteNC = 0 Then
                        codComprobanteNC = fila("CODFORCOBRO")
                    End If
                    cotizacionCobro1 = fila("Cotizacion1")
                    cotizacionCobro2 = fila("Cotizacion2")
                    importeCobro = fila("Importe")
                    cotizacionCobro1 = cotizacionCobro1.Replace(".", "")
                    cotizacionCobro1 = cotizacionCobro1.Replace(",", ".")
                    cotizacionCobro2 = cotizacionCobro2.Replace(".", "")
                    cotizacionCobro2 = cotizacionCobro2.Replace(",", ".")
                    importeCobro = importeCobro.Replace(".", "")
                    importeCobro = importeCobro.Replace(",", ".")
                    sql = ""
                    sql = "INSERT CAJANOTACREDITO(CODFORMACOBRO, CODINGRESO, " & _
                          "CODCOMPROBANTE, NUMNOTACREDITO, IMPORTE, ESTADO, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                          "VALUES(" & linea & ", " & idIngreso & ", " & _
                          "" & codComprobanteNC & ", " & _
                          "@NUMNOTACREDITO, " & _
                          "@IMPORTE, " & _
                          "0, " & _
                          "@CODMONEDA, " & _
                          "@COTIZACION1, " & _
                          "@COTIZACION2)"
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@NUMNOTACREDITO", dtNotaCredito.Rows(reg).Item("Numero").ToString())
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importeCobro))
                    cmd.Parameters.AddWithValue("@CODMONEDA", fila("CodMoneda"))
                    cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacionCobro1))
                    cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacionCobro2))
                    cmd.ExecuteNonQuery()
                Next
            End If

            ' Clears the parameters left by the last insert, so the audit call gets a command with
            ' an empty collection that is still bound to the open connection and transaction.
            cmd.Parameters.Clear()

            ' Writes the audit entry with descriptive texts looked up for branch, comprobante,
            ' currency and client, plus the printed number and the item count. importe holds the
            ' last instalment amount when the instalment block ran; otherwise it is still Nothing.
            auditoria.InsertarMovimiento("Ventas", _
                                   sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                   sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ", _
                                   numero, _
                                   sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), _
                                   cotizacion1, _
                                   cotizacion2, _
                                   fechaVenta, _
                                   Now.ToShortDateString(), _
                                   "CLIENTE : " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", codCliente, codEmpresa), _
                                   importe, _
                                   detalles.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, _
                                   cmd)

            ' The commit is reached only when every step above succeeded, and the new sale code is
            ' then returned.
            tran.Commit()

            insertar = idventa

        Catch err As SqlException

            ' A SqlException from any statement lands here; the whole transaction is rolled back
            ' by name and the function returns 0.
            MsgBox("Error" & vbCrLf & err.Message)

            Try

                tran.Rollback("Comprobanteventas")

            Catch er As SqlException

                ' When the rollback itself fails while the transaction still has a connection,
                ' that error is shown and the function returns 0 at once. Otherwise the original
                ' error is shown again below. The Finally block runs in both cases.
                If Not tran.Connection Is Nothing Then

                    MsgBox("Error" & vbCrLf & er.Message)

                    insertar = 0

                    Exit Function

                End If

            End Try

            MsgBox("Error" & vbCrLf & err.Message)

            insertar = 0

        Finally

            ' Runs on success, on a caught error and on the Exit paths, so the connection opened
            ' at the start is handed back in each of these cases.
            ser.Cerrar(cnn)

        End Try

    End Function

    ''' <summary>
    ''' Maps Nothing and the marker text "NULL" to DBNull.Value, so AddWithValue sends a database
    ''' NULL. Any other text, including an empty string, is passed on unchanged as a string for SQL
    ''' Server to convert.
    ''' </summary>
    Private Function ValorSql(ByVal valor As String) As Object
        If valor Is Nothing OrElse valor = "NULL" Then Return DBNull.Value
        Return valor
    End Function


End Class
