' Records a complete sale in one SQL Server transaction and returns the new sale code, or 0 when
' nothing is committed. insertar_15022013 first runs one batch that picks the next sale code and
' voucher number, inserts the VENTAS header, advances the DETPC counter and reads both values
' back. It then inserts one VENTASDETALLE row per item and reduces stock in PRODUCTOSUCURSAL.
' Depending on the arguments, it may also write credit installments, link a quotation and record a
' cash receipt with its payment forms, cheques, cards and credit notes. Every command reuses the
' same SqlCommand, connection and transaction. ValorParametroVenta turns null-like inputs into
' DBNull before each value is bound.
Option Strict Off
Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion.Funciones

Partial Public Class Ventas


    ''' <summary>
    ''' Normalises a value before it is bound as a parameter. Nothing, DBNull and the text "NULL"
    ''' (any case, surrounding spaces ignored) all become DBNull.Value. Anything else is converted
    ''' with CStr, so numbers reach SQL Server as strings. For example, " null " gives DBNull and
    ''' 12.5 gives "12.5".
    ''' </summary>
    Private Shared Function ValorParametroVenta(ByVal valor As Object) As Object
        If valor Is Nothing OrElse IsDBNull(valor) Then Return DBNull.Value
        Dim texto As String = CStr(valor)
        If String.Equals(texto.Trim(), "NULL", StringComparison.OrdinalIgnoreCase) Then Return DBNull.Value
        Return texto
    End Function

    ''' <summary>
    ''' Writes the sale header, its lines, the stock changes and any collection records. It returns
    ''' the VENTAS code read back from the first batch. It returns 0 when a stock check fails or a
    ''' SqlException is caught. Numeric text arguments are expected in the "1.234,56" style and are
    ''' converted to "1234.56" before binding. dtFormaCobro must have a primary key matching the
    ''' "Linea" values used by dtCheque, dtTarjeta and dtNotaCredito, because Rows.Find looks rows
    ''' up by that key.
    ''' </summary>
    Public Function insertar_15022013(ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numVenta As String, ByVal fechaVenta As Date, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_descuento As String, ByVal porcendescuento As String, ByVal codvendedor As Integer, ByVal estado As Integer, ByVal tipoVenta As String, ByVal detalles As DataTable, ByVal detcobranza As DataTable, ByVal modalidad As String, ByVal codigo_ip As String, ByVal tipoprecio As Integer, ByVal direnvio As String, ByVal codigo_ip2 As String, ByVal codCompro As Integer, ByVal comisionprofesional As String, ByVal codClienteprofesional As String, ByVal codruta As Long, ByVal codcondicion As Long, ByVal codlista As Long, ByVal codchofer As Long, ByVal numSucursal As String, ByVal promedioComision As String, ByVal numSucursalPertenece As String, ByVal NroTimbrado As String, ByVal numCaja As Long, ByVal vuelto As String, ByRef dtFormaCobro As DataTable, ByRef dtCheque As DataTable, ByVal dtTarjeta As DataTable, ByVal dtNotaCredito As DataTable, Optional ByVal codPedido As String = "0", Optional ByVal codpresupuesto As Long = 0, Optional ByVal entregado As Long = 0, Optional ByVal cuotas As String = "0") As Long

        ' The default "0" becomes the text "NULL", which ValorParametroVenta later turns into
        ' DBNull, so the sale is stored with no CODPEDIDO.
        If codPedido = "0" Then
            codPedido = "NULL"
        End If


        ' One command object carries every statement in this method; its Connection and
        ' Transaction are set once, right after the transaction starts.
        Dim cms As New SqlCommand
        ser = New BD.ABD
        cnn = New SqlConnection
        ' The open connection comes from ser.Abrir(); the Finally block at the end hands it back
        ' to ser.Cerrar on every exit path, including the early Exit Function.
        cnn = ser.Abrir()

        costo_promedio = 0
        ' With Option Strict Off, the string is compared numerically with 0. A value of "0"
        ' becomes "NULL" and is then stored as DBNull through ValorParametroVenta.
        If codClienteprofesional = 0 Then
            codClienteprofesional = "NULL"
        End If

        Fecha = Now
        strFecha = CStr(Fecha)

        Dim trans As SqlTransaction
        Dim codventaFac As Long
        Dim codCobranza As Long
        Dim cotFormaCobro1 As String
        Dim cotFormaCobro2 As String
        Dim impCheque As String
        Dim impTarjeta As String
        Dim impCobranza As String
        Dim numeroVenta As String

        Dim codFormaCobro As Integer
        Dim fila As DataRow

        Dim codcomprobanteNC As Long

        ' The transaction is given a name so that the rollback in the Catch can refer to it.
        ' ReadCommitted, combined with the UPDLOCK/HOLDLOCK hints in the batches, keeps the range
        ' locks on VENTAS and CAJAINGRESOS until Commit or Rollback.
        trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")
        cms.Connection = cnn
        cms.Transaction = trans

        ' Converts from the local format to the invariant decimal format by removing the thousands
        ' dots and then turning the comma into a point, for example "1.234,5" becomes "1234.5".
        ' The order of the two Replace calls matters: if they were swapped, the new point would be
        ' removed too.
        promedioComision = promedioComision.Replace(".", "")
        promedioComision = promedioComision.Replace(",", ".")

        Try
            ' The batch computes CODVENTA as MAX+1 under UPDLOCK, HOLDLOCK, so concurrent sales
            ' wait instead of taking the same code. The order number starts at DETPC.ULTIMO+1 for
            ' this company, branch, IP and codCompro, or at 1 when no DETPC row exists. The loop
            ' builds the voucher from branch, stamp and the order zero-padded to 7 digits, for
            ' example "001"+"002"+"0000045". It keeps increasing the order while a VENTAS row with
            ' that number already exists for codSucursal and codComprobante. Finally the batch
            ' stores the order in DETPC and selects the code and number.
            sql = "" & _
            "DECLARE @EXISTE NUMERIC(18), " & vbCrLf & _
            "@CODVENTA NUMERIC(9), @CONDICION INTEGER, " & vbCrLf & _
            "@NUMEROCOMPROBANTE VARCHAR(20), " & vbCrLf & _
            "@NUMEROCOMPROBANTE1 AS VARCHAR(20), " & vbCrLf & _
            "@NUMORDEN NUMERIC(18), " & vbCrLf & _
            "@NUMSUCURSAL AS CHAR(3), " & vbCrLf & _
            "@NROTIMBRADO AS CHAR(3) " & vbCrLf & _
            "SET @NUMSUCURSAL = @PNUMSUCURSAL" & vbCrLf & _
            "SET @CODVENTA = (SELECT ISNULL(MAX(CODVENTA),0)+1 FROM VENTAS WITH (UPDLOCK, HOLDLOCK)) " & _
            "SET @CONDICION = 10 " & vbCrLf & _
            "SET @NROTIMBRADO = @PNROTIMBRADO " & vbCrLf & _
            "SET @NUMORDEN = (SELECT ISNULL(D.ULTIMO + 1,1) AS ULTIMO FROM DETPC D " & vbCrLf & _
            "WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
            "AND D.CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
            "AND D.IP = @PIP " & vbCrLf & _
            "AND D.CODCOMPROBANTE = " & codCompro & ") " & vbCrLf & _
            "SET @NUMORDEN = ISNULL(@NUMORDEN, 1) " & vbCrLf & _
            "WHILE @CONDICION = 10 " & vbCrLf & _
            "	BEGIN " & vbCrLf & _
            "       SET @NUMEROCOMPROBANTE1 = @NUMSUCURSAL + @NROTIMBRADO + REPLICATE('0', 7 - LEN(@NUMORDEN)) + RTRIM(@NUMORDEN) " & vbCrLf & _
            "		SELECT @EXISTE=ISNULL(MAX(CODVENTA),0) FROM VENTAS " & vbCrLf & _
            "       WHERE NUMVENTA = @NUMEROCOMPROBANTE1  " & vbCrLf & _
            "       AND CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
            "       AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
            "		IF @EXISTE = 0 " & vbCrLf & _
            "			BEGIN " & vbCrLf & _
            "				SET @NUMEROCOMPROBANTE = @NUMEROCOMPROBANTE1 " & vbCrLf & _
            "				SET @CONDICION = 20 " & vbCrLf & _
            "			END " & vbCrLf & _
            "		ELSE " & vbCrLf & _
            "			BEGIN " & vbCrLf & _
            "				SET @NUMORDEN = @NUMORDEN + 1 " & vbCrLf & _
            "			END " & vbCrLf & _
            "	END " & vbCrLf & _
            "INSERT INTO VENTAS(CODVENTA, " & _
            "CODMONEDA, " & _
            "CODUSUARIO, " & _
            "CODEMPRESA, " & _
            "CODSUCURSAL, " & _
            "CODCLIENTE, " & _
            "CODCOMPROBANTE, " & _
            "NUMVENTA, " & _
            "NUMVENTATIMBRADO, " & _
            "FECHAVENTA, " & _
            "PORCENTAJEDESCUENTO, " & _
            "CODVENDEDOR, " & _
            "TIPOVENTA, " & _
            "COTIZACION1, " & _
            "COTIZACION2, " & _
            "MODALIDADPAGO, " & _
            "TOTALEXENTA, " & _
            "TOTALGRAVADA, " & _
            "TOTALIVA, " & _
            "TOTALDESCUENTO, " & _
            "ESTADO, " & _
            "FECGRA, " & _
            "TIPOPRECIO, " & _
            "DIRENVIO, " & _
            "COMISIONPROFESIONAL, " & _
            "CODCLIENTEPROFESIONAL, " & _
            "CODRUTA, " & _
            "CODCONDICION, " & _
            "CODLISTA, " & _
            "CODCHOFER, " & _
            "PROMEDIOCOMISION, " & _
            "CODPEDIDO, " & _
            "ENTREGADO, " & _
            "CUOTAS)  " & _
            "VALUES " & _
            "(@CODVENTA, " & _
            codMoneda & ", " & _
            codUsuario & ", " & _
            codEmpresa & ", " & _
            codSucursal & ", " & _
            codCliente & ", " & _
            codComprobante & ", " & _
            "@NUMEROCOMPROBANTE1, " & _
            "@NUMORDEN, " & _
            "@PFECHAVENTA, " & _
            "@PPORCENDESCUENTO, " & _
            "" & codvendedor & ", " & _
            "@PTIPOVENTA, " & _
            "@PCOTIZACION1, " & _
            "@PCOTIZACION2, " & _
            "@PMODALIDAD, " & _
            "@PTOTALEXENTA, " & _
            "@PTOTALGRAVADA, " & _
            "@PTOTALIVA, " & _
            "@PTOTALDESCUENTO, " & _
            "" & estado & ", " & _
            "GETDATE(), " & _
            "" & tipoprecio & ", " & _
            "@PDIRENVIO, " & _
            "@PCOMISIONPROFESIONAL, " & _
            "@PCODCLIENTEPROFESIONAL, " & _
            "" & codruta & ", " & _
            "" & codcondicion & ", " & _
            "" & codlista & ", " & _
            "" & codchofer & ", " & _
            "@PPROMEDIOCOMISION, " & _
            "@PCODPEDIDO, " & _
            "" & entregado & ", " & _
            "@PCUOTAS)" & _
            " UPDATE DETPC SET ULTIMO =  @NUMORDEN " & _
            "WHERE IP = @PIP " & _
            "AND CODEMPRESA = " & codEmpresa & " " & _
            "AND CODSUCURSAL = " & codSucursal & " " & _
            "AND CODCOMPROBANTE = " & codCompro & " " & _
            "SELECT @CODVENTA AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cms.CommandText = sql
            cms.Parameters.Clear()
            ' These five values are coalesced to "" instead of going through ValorParametroVenta,
            ' so they are never sent as NULL. An empty branch or stamp still becomes three blanks
            ' once it is assigned to the CHAR(3) variables.
            cms.Parameters.AddWithValue("@PNUMSUCURSAL", If(numSucursalPertenece, ""))
            cms.Parameters.AddWithValue("@PNROTIMBRADO", If(NroTimbrado, ""))
            cms.Parameters.AddWithValue("@PIP", If(codigo_ip, ""))
            cms.Parameters.AddWithValue("@PMODALIDAD", If(modalidad, ""))
            cms.Parameters.AddWithValue("@PDIRENVIO", If(direnvio, ""))
            ' The totals, exchange rates and percentages are bound as strings, or as DBNull. SQL
            ' Server converts them to the column types, which is why the invariant "1234.56"
            ' format matters here.
            cms.Parameters.AddWithValue("@PPORCENDESCUENTO", ValorParametroVenta(porcendescuento))
            cms.Parameters.AddWithValue("@PTIPOVENTA", ValorParametroVenta(tipoVenta))
            cms.Parameters.AddWithValue("@PCOTIZACION1", ValorParametroVenta(cotizacion1))
            cms.Parameters.AddWithValue("@PCOTIZACION2", ValorParametroVenta(cotizacion2))
            cms.Parameters.AddWithValue("@PTOTALEXENTA", ValorParametroVenta(total_exenta))
            cms.Parameters.AddWithValue("@PTOTALGRAVADA", ValorParametroVenta(total_gravada))
            cms.Parameters.AddWithValue("@PTOTALIVA", ValorParametroVenta(total_iva))
            cms.Parameters.AddWithValue("@PTOTALDESCUENTO", ValorParametroVenta(total_descuento))
            cms.Parameters.AddWithValue("@PCOMISIONPROFESIONAL", ValorParametroVenta(comisionprofesional))
            cms.Parameters.AddWithValue("@PCODCLIENTEPROFESIONAL", ValorParametroVenta(codClienteprofesional))
            cms.Parameters.AddWithValue("@PPROMEDIOCOMISION", ValorParametroVenta(promedioComision))
            cms.Parameters.AddWithValue("@PCODPEDIDO", ValorParametroVenta(codPedido))
            cms.Parameters.AddWithValue("@PCUOTAS", ValorParametroVenta(cuotas))
            ' The sale date is bound as a Date, not as text, so its value does not depend on the
            ' client's culture settings.
            cms.Parameters.AddWithValue("@PFECHAVENTA", fechaVenta)
            ' The batch returns a single row with CODIGO and NUMERO. The reader is closed inside
            ' the If, before the next command runs on the same connection.
            dr = cms.ExecuteReader()

            ' If the batch returns no row, codventaFac stays 0 and every later insert that
            ' concatenates it uses sale code 0.
            If dr.HasRows Then
                dr.Read()
                codventaFac = dr("CODIGO")
                numeroVenta = dr("NUMERO")
                dr.Close()
            End If


            Dim cantidadVenta As String
            Dim precioVentaBruto As String
            Dim precioVentaNeto As String
            Dim precioVentaLista As String
            Dim precioCostoPromedio As String
            Dim ultimoCosto As String
            Dim porcentajeIVA As String
            Dim porcentajeDescuento As String
            Dim codProducto As String
            Dim descProducto As String
            Dim porcentajeComision As String


            Dim colLinea As Integer
            Dim refColLinea As Integer

            ' One VENTASDETALLE row is written per row of detalles, in table order. All numeric
            ' columns go through the same dot/comma conversion first.
            For colLinea = 0 To detalles.Rows.Count - 1
                'insertando los productos

                cantidadVenta = detalles.Rows(colLinea).Item("cantidad")
                ' A quantity of "1.000,5" becomes "1000.5". Each price, cost and percentage below
                ' follows the same pattern.
                cantidadVenta = cantidadVenta.Replace(".", "")
                cantidadVenta = cantidadVenta.Replace(",", ".")

                precioVentaBruto = detalles.Rows(colLinea).Item("precioventabruto")
                precioVentaBruto = precioVentaBruto.Replace(".", "")
                precioVentaBruto = precioVentaBruto.Replace(",", ".")

                precioVentaNeto = detalles.Rows(colLinea).Item("precioventaneto")
                precioVentaNeto = precioVentaNeto.Replace(".", "")
                precioVentaNeto = precioVentaNeto.Replace(",", ".")

                precioVentaLista = detalles.Rows(colLinea).Item("precioventalista")
                precioVentaLista = precioVentaLista.Replace(".", "")
                precioVentaLista = precioVentaLista.Replace(",", ".")


                precioCostoPromedio = detalles.Rows(colLinea).Item("costopromedio")
                precioCostoPromedio = precioCostoPromedio.Replace(".", "")
                precioCostoPromedio = precioCostoPromedio.Replace(",", ".")

                ultimoCosto = detalles.Rows(colLinea).Item("ultimocosto")
                ultimoCosto = ultimoCosto.Replace(".", "")
                ultimoCosto = ultimoCosto.Replace(",", ".")

                porcentajeIVA = detalles.Rows(colLinea).Item("poriva")
                porcentajeIVA = porcentajeIVA.Replace(".", "")
                porcentajeIVA = porcentajeIVA.Replace(",", ".")

                porcentajeDescuento = detalles.Rows(colLinea).Item("pordesc")
                porcentajeDescuento = porcentajeDescuento.Replace(".", "")
                porcentajeDescuento = porcentajeDescuento.Replace(",", ".")

                porcentajeComision = detalles.Rows(colLinea).Item("porcencomi")
                porcentajeComision = porcentajeComision.Replace(".", "")
                porcentajeComision = porcentajeComision.Replace(",", ".")

                ' This column is read as text for descProducto's companion. The insert itself
                ' binds the separate "Codproducto" column, while codProducto is used only in this
                ' assignment.
                codProducto = detalles.Rows(colLinea).Item("Codigo")
                descProducto = detalles.Rows(colLinea).Item("Descripcion")

                sql = ""

                ' LINEANUMERO is written as the expression colLinea + 1, which SQL Server
                ' evaluates. The first row gets "0 + 1", so lines are numbered from 1.
                sql = "INSERT INTO VENTASDETALLE(CODPRODUCTO, " & _
                  "CODVENTA, " & _
                  "CODMONEDA, " & _
                  "CANTIDADVENTA, " & _
                  "PRECIOVENTABRUTO, " & _
                  "PRECIOVENTANETO, " & _
                  "PRECIOVENTALISTA, " & _
                  "COSTOPROMEDIO, " & _
                  "COSTOULTIMO, " & _
                  "IVA, " & _
                  "[DESC], " & _
                  "PORCENCOMI, " & _
                  "LINEANUMERO, " & _
                  "LINEAPEDIDO," & _
                  "DESCRIPCIONPRODUCTO) " & _
                  "VALUES (" & _
                  "@PCODPRODUCTO, " & _
                  codventaFac & ", " & _
                  "@PCODMONEDA, " & _
                  "@PCANTIDAD, " & _
                  "@PPRECIOBRUTO, " & _
                  "@PPRECIONETO, " & _
                  "@PPRECIOLISTA, " & _
                  "@PCOSTOPROMEDIO, " & _
                  "@PCOSTOULTIMO, " & _
                  "@PIVA, " & _
                  "@PDESC, " & _
                  "@PPORCENCOMI, " & _
                  colLinea & " + 1, " & _
                  "@PLINEAPEDIDO, " & _
                  "@PDESCRIPCION) "

                cms.CommandText = sql
                cms.Parameters.Clear()
                cms.Parameters.AddWithValue("@PCODPRODUCTO", ValorParametroVenta(detalles.Rows(colLinea).Item("Codproducto")))
                cms.Parameters.AddWithValue("@PCODMONEDA", ValorParametroVenta(detalles.Rows(colLinea).Item("codmoneda")))
                cms.Parameters.AddWithValue("@PCANTIDAD", ValorParametroVenta(cantidadVenta))
                cms.Parameters.AddWithValue("@PPRECIOBRUTO", ValorParametroVenta(precioVentaBruto))
                cms.Parameters.AddWithValue("@PPRECIONETO", ValorParametroVenta(precioVentaNeto))
                cms.Parameters.AddWithValue("@PPRECIOLISTA", ValorParametroVenta(precioVentaLista))
                cms.Parameters.AddWithValue("@PCOSTOPROMEDIO", ValorParametroVenta(precioCostoPromedio))
                cms.Parameters.AddWithValue("@PCOSTOULTIMO", ValorParametroVenta(ultimoCosto))
                cms.Parameters.AddWithValue("@PIVA", ValorParametroVenta(porcentajeIVA))
                cms.Parameters.AddWithValue("@PDESC", ValorParametroVenta(porcentajeDescuento))
                cms.Parameters.AddWithValue("@PPORCENCOMI", ValorParametroVenta(porcentajeComision))
                ' LINEAPEDIDO passes through ValorParametroVenta, so a DBNull or "NULL" value in
                ' detalles leaves the line with no linked order line.
                cms.Parameters.AddWithValue("@PLINEAPEDIDO", ValorParametroVenta(detalles.Rows(colLinea).Item("LINEAPEDIDO")))
                cms.Parameters.AddWithValue("@PDESCRIPCION", If(descProducto, ""))
                cms.ExecuteNonQuery()

            Next

            Dim cantidadExistenteEnStock As Decimal
            Dim hayStock As Integer

            ' The stock pass runs after all detail lines have been written, inside the same
            ' transaction. It reads the branch stock for each item in turn, checks it and then
            ' changes it.
            For refColLinea = 0 To detalles.Rows.Count - 1
                'actualizando existencia

                sql = ""
                ' If no PRODUCTOSUCURSAL row exists, the reader has no row and reading "existe"
                ' throws. The empty Catch keeps hayStock = 0 and stock 0, so the product is
                ' treated as having no stock.
                sql = "SELECT ISNULL(CODPRODUCTO,0) AS EXISTE, CANTIDAD AS EXISTENCIA FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & codSucursal & "" & _
                    " AND CODPRODUCTO = @PCODPRODUCTO"

                cms.CommandText = sql
                cms.Parameters.Clear()
                cms.Parameters.AddWithValue("@PCODPRODUCTO", ValorParametroVenta(detalles.Rows(refColLinea).Item("CODPRODUCTO")))
                dr = cms.ExecuteReader()

                ' These are reset for every item so that a previous product's stock never carries
                ' over to the next one.
                hayStock = 0
                cantidadExistenteEnStock = 0
                Try
                    dr.Read()
                    If dr("existe") = 0 Then
                        hayStock = 0
                    Else
                        hayStock = 1
                        cantidadExistenteEnStock = CDec(dr("EXISTENCIA"))
                    End If
                Catch ex As Exception

                Finally
                    dr.Close()
                End Try

                ' The sold quantity is converted with CDec directly, under the current culture,
                ' while the value bound later uses the dot/comma conversion and invariant parsing.
                Dim cantidadvendida As Decimal = CDec(detalles.Rows(refColLinea).Item("cantidad"))

                ' When the sold quantity is greater than the stock read above, the method shows a
                ' message and leaves. Exit Function returns the default 0 because the return value
                ' was never assigned; the transaction is not committed at this point, and the
                ' Finally still closes the connection.
                If cantidadvendida > cantidadExistenteEnStock Then
                    codventaFac = 0
                    MsgBox("El producto: " + detalles.Rows(refColLinea).Item("CODIGO") + " " + detalles.Rows(refColLinea).Item("DESCRIPCION") + " no tiene suficiente stock!!!...", MsgBoxStyle.Critical, "ADVERTENCIA !!!")
                    Exit Function
                End If

                Dim canti As String
                canti = detalles.Rows(refColLinea).Item("cantidad")
                canti = canti.Replace(".", "")
                canti = canti.Replace(",", ".")

                ' An insert is reached only when no usable stock row was found, and since stock
                ' was then taken as 0, only for quantities of 0 or less. It creates the row with
                ' CANTIDAD = -quantity, so 0 stays 0 and -2 becomes 2.
                If hayStock = 0 Then

                    sql = ""
                    sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) VALUES (@PCODPRODUCTO, " & codSucursal & ", @PCANTIDAD *-1, 0, @PFECHAVENTA, GETDATE())"

                Else
                    sql = ""
                    ' The normal path subtracts the sold quantity from the existing row, for
                    ' example stock 10 minus 3 leaves 7.
                    sql = "" & _
                    "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @PCANTIDAD " & _
                    "WHERE CODSUCURSAL = " & codSucursal & "" & _
                    " AND CODPRODUCTO = @PCODPRODUCTO"
                End If
                cms.CommandText = sql
                ' Parameters are not cleared here, so @PCODPRODUCTO from the SELECT above is
                ' reused by this INSERT or UPDATE. Only @PCANTIDAD and @PFECHAVENTA are added.
                cms.Parameters.AddWithValue("@PCANTIDAD", Decimal.Parse(canti, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture))
                cms.Parameters.AddWithValue("@PFECHAVENTA", fechaVenta)
                cms.ExecuteNonQuery()
            Next

            Dim contador As Integer

            ' Installments are written only for a sale with estado 0 and a modalidad whose numeric
            ' value is 1. Val returns 0 for non-numeric text, so such text skips this block.
            If (0 = estado And 1 = Val(modalidad)) Then
                For contador = 0 To detcobranza.Rows.Count - 1

                    ' impCobranza keeps the amount of the last installment processed. That value
                    ' is later passed to the audit call, and it stays Nothing when no installment
                    ' rows are written.
                    impCobranza = detcobranza.Rows(contador).Item("importe")

                    impCobranza = impCobranza.Replace(".", "")
                    impCobranza = impCobranza.Replace(",", ".")

                    sql = ""

                    ' IMPORTECUOTA and SALDOCUOTA both receive the same amount, so each
                    ' installment starts with its full amount still due.
                    sql = "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) VALUES (" & _
                          "" & codventaFac & ", " & _
                          "@PCUOTA, " & _
                          "" & codUsuario & ", " & _
                          "" & codEmpresa & ", " & _
                      "@PVENCIMIENTO, " & _
                          "@PIMPORTE, " & _
                          "@PIMPORTE, " & _
                      "" & "GETDATE())"

                    cms.CommandText = sql
                    cms.Parameters.Clear()
                    cms.Parameters.AddWithValue("@PCUOTA", ValorParametroVenta(detcobranza.Rows(contador).Item("cuota")))
                    cms.Parameters.AddWithValue("@PVENCIMIENTO", ValorParametroVenta(detcobranza.Rows(contador).Item("vencimiento")))
                    cms.Parameters.AddWithValue("@PIMPORTE", ValorParametroVenta(impCobranza))
                    cms.ExecuteNonQuery()

                Next
            End If

            ' The quotation is linked to the new sale only when a positive quotation code is
            ' passed. The statement uses no parameters, so the values still in the collection from
            ' the previous command are ignored by it.
            If codpresupuesto > 0 Then
                sql = ""
                sql = "UPDATE PRESUPUESTOVENTAS SET CODVENTAS = " & codventaFac & " WHERE CODPRESUPUESTO = " & codpresupuesto & " "
                cms.CommandText = sql
                cms.ExecuteNonQuery()
            End If

            ' Everything up to the end of this If, including the cheque, card and credit note
            ' loops, runs only when at least one payment form row exists. Empty cheque, card or
            ' credit note tables therefore write nothing.
            If dtFormaCobro.Rows.Count > 0 Then

                ' The change amount uses the same dot/comma conversion before being bound as
                ' @PVUELTO.
                vuelto = vuelto.Replace(".", "")
                vuelto = vuelto.Replace(",", ".")

                sql = ""

                ' The cash receipt code is MAX(CODINGRESO)+1 under UPDLOCK, HOLDLOCK, in the same
                ' way as the sale code. The batch inserts the receipt with TIPOINGRESO 0 and links
                ' it to the sale in CAJAFACTURASCOBRADAS. It then selects the code so the payment
                ' rows below can refer to it.
                sql = "" & _
                "DECLARE @CODIGO NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESO),0) + 1 FROM CAJAINGRESOS WITH (UPDLOCK, HOLDLOCK) )" & vbCrLf & _
                "INSERT INTO CAJAINGRESOS(CODINGRESO, " & _
                "TIPOINGRESO, " & _
                "CODUSUARIO, " & _
                "CODEMPRESA, " & _
                "NUMCAJA, " & _
                "CODMONEDA, " & _
                "COTIZACION1, " & _
                "COTIZACION2, " & _
                "VUELTO, " & _
                "FECINGRESO, " & _
                "FECGRA, " & _
                "OBSERVACION) " & _
                "VALUES(@CODIGO, " & _
                "0, " & _
                "" & codUsuario & ", " & _
                "" & codEmpresa & ", " & _
                "" & numCaja & ", " & _
                "" & codMoneda & ", " & _
                "@PCOTIZACION1, " & _
                "@PCOTIZACION2, " & _
                "@PVUELTO, " & _
                "@PFECHAVENTA, " & _
                "GETDATE(), '') " & vbCrLf & _
                "INSERT INTO CAJAFACTURASCOBRADAS(CODINGRESO, CODVENTA) " & _
                "VALUES(@CODIGO, " & codventaFac & ") " & _
                "SELECT @CODIGO AS CODIGO "

                cms.CommandText = sql
                cms.Parameters.Clear()
                cms.Parameters.AddWithValue("@PCOTIZACION1", ValorParametroVenta(cotizacion1))
                cms.Parameters.AddWithValue("@PCOTIZACION2", ValorParametroVenta(cotizacion2))
                cms.Parameters.AddWithValue("@PVUELTO", ValorParametroVenta(vuelto))
                cms.Parameters.AddWithValue("@PFECHAVENTA", fechaVenta)
                dr = cms.ExecuteReader()

                ' codCobranza is the receipt code that every CAJAFORMACOBRO, cheque, card and
                ' credit note row below is concatenated with.
                If dr.HasRows Then
                    dr.Read()
                    codCobranza = dr("CODIGO")
                    dr.Close()
                End If

                sql = ""

                ' The loop variable codFormaCobro is only a row index here. In the following loops
                ' the same variable holds the "Linea" value instead.
                For codFormaCobro = 0 To dtFormaCobro.Rows.Count - 1
                    'insercion forma de cobro
                    cotFormaCobro1 = dtFormaCobro.Rows(codFormaCobro).Item("Cotizacion1")
                    cotFormaCobro2 = dtFormaCobro.Rows(codFormaCobro).Item("Cotizacion2")
                    ' impCheque holds the amount of each payment form here, whatever its kind, and
                    ' is reused for cheque amounts in the next loop.
                    impCheque = dtFormaCobro.Rows(codFormaCobro).Item("ImporteFormaCobro")

                    cotFormaCobro1 = cotFormaCobro1.Replace(".", "")
                    cotFormaCobro1 = cotFormaCobro1.Replace(",", ".")

                    cotFormaCobro2 = cotFormaCobro2.Replace(".", "")
                    cotFormaCobro2 = cotFormaCobro2.Replace(",", ".")

                    impCheque = impCheque.Replace(".", "")
                    impCheque = impCheque.Replace(",", ".")

                    sql = ""

                    sql = "" & _
                    "INSERT INTO CAJAFORMACOBRO(CODFORMACOBRO, CODINGRESO, CODFORCOBRO, CODMONEDA, COTIZACION1, COTIZACION2, IMPORTE) VALUES(" & _
                    "@PLINEA, " & _
                    "" & codCobranza & ", " & _
                    "@PCODFORCOBRO, " & _
                    "@PCODMONEDA, " & _
                    "@PCOTIZACION1, " & _
                    "@PCOTIZACION2, " & _
                    "@PIMPORTE)"

                    cms.CommandText = sql
                    cms.Parameters.Clear()
                    ' CODFORMACOBRO takes the row's "Linea" value. The cheque, card and credit
                    ' note rows use that same value to find their payment form.
                    cms.Parameters.AddWithValue("@PLINEA", ValorParametroVenta(dtFormaCobro.Rows(codFormaCobro).Item("Linea")))
                    cms.Parameters.AddWithValue("@PCODFORCOBRO", ValorParametroVenta(dtFormaCobro.Rows(codFormaCobro).Item("CodForCobro")))
                    cms.Parameters.AddWithValue("@PCODMONEDA", ValorParametroVenta(dtFormaCobro.Rows(codFormaCobro).Item("CodMoneda")))
                    cms.Parameters.AddWithValue("@PCOTIZACION1", ValorParametroVenta(cotFormaCobro1))
                    cms.Parameters.AddWithValue("@PCOTIZACION2", ValorParametroVenta(cotFormaCobro2))
                    cms.Parameters.AddWithValue("@PIMPORTE", ValorParametroVenta(impCheque))
                    cms.ExecuteNonQuery()

                Next

                sql = ""

                For contador = 0 To dtCheque.Rows.Count - 1
                    'insercion forma de cobro

                    codFormaCobro = dtCheque.Rows(contador).Item("Linea")

                    ' Rows.Find looks the payment form up by its primary key, using the cheque's
                    ' "Linea" value. The exchange rates, amount and currency of the cheque come
                    ' from that payment form, not from dtCheque.
                    fila = dtFormaCobro.Rows.Find(codFormaCobro)
                    cotFormaCobro1 = fila.Item("Cotizacion1")
                    cotFormaCobro2 = fila.Item("Cotizacion2")
                    impCheque = fila.Item("ImporteFormaCobro")

                    cotFormaCobro1 = cotFormaCobro1.Replace(".", "")
                    cotFormaCobro1 = cotFormaCobro1.Replace(",", ".")

                    cotFormaCobro2 = cotFormaCobro2.Replace(".", "")
                    cotFormaCobro2 = cotFormaCobro2.Replace(",", ".")

                    impCheque = impCheque.Replace(".", "")
                    impCheque = impCheque.Replace(",", ".")

                    sql = ""

                    sql = "" & _
                    "INSERT INTO CAJACHEQUESRECIBIDOS(CODFORMACOBRO, CODINGRESO, CODBANCO, " & _
                    "NUMCHEQUE, CODMONEDA, CODSUCURSAL, CODESTADO, CODUSUARIO, CODEMPRESA, " & _
                    "FECHAVCTO, IMPORTE, COTIZACION1, COTIZACION2, FECGRA, LIBRADOR) VALUES(" & _
                    "" & codFormaCobro & ", " & _
                    "" & codCobranza & ", " & _
                    "@PCODBANCO, " & _
                    "@PNUMCHEQUE, " & _
                    "@PCODMONEDA, " & _
                    "" & codSucursal & ", " & _
                    "@PCODESTADO, " & _
                    "" & codUsuario & ", " & _
                    "" & codEmpresa & ", " & _
                    "@PVENCIMIENTO, " & _
                    "@PIMPORTE, " & _
                    "@PCOTIZACION1, " & _
                    "@PCOTIZACION2, " & _
                    "GETDATE(), @PLIBRADOR)"

                    cms.CommandText = sql
                    cms.Parameters.Clear()
                    cms.Parameters.AddWithValue("@PCODBANCO", ValorParametroVenta(dtCheque.Rows(contador).Item("CodBanco")))
                    cms.Parameters.AddWithValue("@PCODMONEDA", ValorParametroVenta(fila.Item("CodMoneda")))
                    cms.Parameters.AddWithValue("@PCODESTADO", ValorParametroVenta(dtCheque.Rows(contador).Item("CodEstado")))
                    cms.Parameters.AddWithValue("@PVENCIMIENTO", ValorParametroVenta(dtCheque.Rows(contador).Item("Vencimiento")))
                    cms.Parameters.AddWithValue("@PIMPORTE", ValorParametroVenta(impCheque))
                    cms.Parameters.AddWithValue("@PCOTIZACION1", ValorParametroVenta(cotFormaCobro1))
                    cms.Parameters.AddWithValue("@PCOTIZACION2", ValorParametroVenta(cotFormaCobro2))
                    ' Number and drawer are concatenated with "" instead of going through
                    ' ValorParametroVenta, so they are bound as text and a literal "NULL" is
                    ' stored as written.
                    cms.Parameters.AddWithValue("@PNUMCHEQUE", "" & dtCheque.Rows(contador).Item("Numero"))
                    cms.Parameters.AddWithValue("@PLIBRADOR", "" & dtCheque.Rows(contador).Item("Librador"))
                    cms.ExecuteNonQuery()

                Next

                sql = ""

                ' Each card row is matched to its payment form through "Linea", exactly as the
                ' cheques are. ESTADO is written as the constant 0.
                For contador = 0 To dtTarjeta.Rows.Count - 1
                    'insercion forma de cobro

                    codFormaCobro = dtTarjeta.Rows(contador).Item("Linea")

                    fila = dtFormaCobro.Rows.Find(codFormaCobro)
                    cotFormaCobro1 = fila.Item("Cotizacion1")
                    cotFormaCobro2 = fila.Item("Cotizacion2")
                    impTarjeta = fila.Item("ImporteFormaCobro")

                    cotFormaCobro1 = cotFormaCobro1.Replace(".", "")
                    cotFormaCobro1 = cotFormaCobro1.Replace(",", ".")

                    cotFormaCobro2 = cotFormaCobro2.Replace(".", "")
                    cotFormaCobro2 = cotFormaCobro2.Replace(",", ".")

                    impTarjeta = impTarjeta.Replace(".", "")
                    impTarjeta = impTarjeta.Replace(",", ".")

                    sql = ""

                    sql = "" & _
                    "INSERT CAJATARJETAS(CODFORMACOBRO, CODINGRESO, CODTARJETA, " & _
                    "NUMTARJETA, IMPORTE, ESTADO, CODMONEDA, " & _
                    "COTIZACION1, COTIZACION2) VALUES(" & _
                    "" & codFormaCobro & ", " & _
                    "" & codCobranza & ", " & _
                    "@PCODTARJETA, " & _
                    "@PNUMTARJETA, " & _
                    "@PIMPORTE, " & _
                    "" & 0 & ", " & _
                    "@PCODMONEDA, " & _
                    "@PCOTIZACION1, " & _
                    "@PCOTIZACION2)"

                    cms.CommandText = sql
                    cms.Parameters.Clear()
                    cms.Parameters.AddWithValue("@PCODTARJETA", ValorParametroVenta(dtTarjeta.Rows(contador).Item("CodTarjeta")))
                    cms.Parameters.AddWithValue("@PNUMTARJETA", ValorParametroVenta(dtTarjeta.Rows(contador).Item("Numero")))
                    cms.Parameters.AddWithValue("@PIMPORTE", ValorParametroVenta(impTarjeta))
                    cms.Parameters.AddWithValue("@PCODMONEDA", ValorParametroVenta(fila.Item("CodMoneda")))
                    cms.Parameters.AddWithValue("@PCOTIZACION1", ValorParametroVenta(cotFormaCobro1))
                    cms.Parameters.AddWithValue("@PCOTIZACION2", ValorParametroVenta(cotFormaCobro2))
                    cms.ExecuteNonQuery()

                Next

                ' The credit note voucher type code is looked up once for the company, before the
                ' credit note rows are written.
                codcomprobanteNC = sentFuncion.Validar_Tabla("CODCOMPROBANTE", "TIPOCOMPROBANTE", "NCREDITO", 1, codEmpresa)

                sql = ""

                ' Credit note rows follow the card pattern. CODFORCOBRO comes from the matched
                ' payment form, and impTarjeta is reused to hold the credit note amount.
                For contador = 0 To dtNotaCredito.Rows.Count - 1
                    'insercion forma de cobro

                    codFormaCobro = dtNotaCredito.Rows(contador).Item("Linea")

                    fila = dtFormaCobro.Rows.Find(codFormaCobro)
                    cotFormaCobro1 = fila.Item("Cotizacion1")
                    cotFormaCobro2 = fila.Item("Cotizacion2")
                    impTarjeta = fila.Item("ImporteFormaCobro")

                    cotFormaCobro1 = cotFormaCobro1.Replace(".", "")
                    cotFormaCobro1 = cotFormaCobro1.Replace(",", ".")

                    cotFormaCobro2 = cotFormaCobro2.Replace(".", "")
                    cotFormaCobro2 = cotFormaCobro2.Replace(",", ".")

                    impTarjeta = impTarjeta.Replace(".", "")
                    impTarjeta = impTarjeta.Replace(",", ".")

                    sql = ""

                    sql = "" & _
                    "INSERT CAJANOTACREDITO(CODFORMACOBRO, CODINGRESO, CODFORCOBRO, " & _
                    "NUMNOTACREDITO, IMPORTE, ESTADO, CODMONEDA, " & _
                    "COTIZACION1, COTIZACION2) VALUES(" & _
                    "" & codFormaCobro & ", " & _
                    "" & codCobranza & ", " & _
                    "@PCODFORCOBRO, " & _
                    "@PNUMNOTACREDITO, " & _
                    "@PIMPORTE, " & _
                    "" & 0 & ", " & _
                    "@PCODMONEDA, " & _
                    "@PCOTIZACION1, " & _
                    "@PCOTIZACION2)"

                    cms.CommandText = sql
                    cms.Parameters.Clear()
                    cms.Parameters.AddWithValue("@PCODFORCOBRO", ValorParametroVenta(fila.Item("CodForCobro")))
                    cms.Parameters.AddWithValue("@PNUMNOTACREDITO", ValorParametroVenta(dtNotaCredito.Rows(contador).Item("Numero")))
                    cms.Parameters.AddWithValue("@PIMPORTE", ValorParametroVenta(impTarjeta))
                    cms.Parameters.AddWithValue("@PCODMONEDA", ValorParametroVenta(fila.Item("CodMoneda")))
                    cms.Parameters.AddWithValue("@PCOTIZACION1", ValorParametroVenta(cotFormaCobro1))
                    cms.Parameters.AddWithValue("@PCOTIZACION2", ValorParametroVenta(cotFormaCobro2))
                    cms.ExecuteNonQuery()

                Next

            End If

            ' The collection is cleared and cms is handed to the audit call, still attached to the
            ' open connection and transaction, so no parameters from the previous insert are left
            ' on it.
            cms.Parameters.Clear()

            ' The audit entry uses the branch, voucher type, currency and client descriptions read
            ' through sentFuncion. It also receives the voucher number returned by the first batch
            ' and the number of detail rows.
            auditoria.InsertarMovimiento("Ventas", _
            sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
            sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ", _
            numeroVenta, sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, _
            fechaVenta, Now.ToShortDateString, "CLIENTE : " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", _
            "CODCLIENTE", codCliente, codEmpresa), impCobranza, detalles.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cms)

            ' The commit happens only after the header, lines, stock, installments, receipt and
            ' audit have all completed. Before that point nothing is permanent.
            trans.Commit()

            ' The caller gets the VENTAS code read back after the header insert.
            insertar_15022013 = codventaFac

        Catch ex As SqlException

            ' Only SqlException is handled here. Other exceptions, such as a failed Rows.Find
            ' lookup or a conversion error, go straight to the caller after the Finally runs.
            MsgBox("Error" & vbCrLf & ex.Message)
            Try
                ' The rollback uses the same name the transaction was started with. If it throws
                ' and the transaction still has a connection, the second error is shown and the
                ' method returns 0 immediately.
                trans.Rollback("Comprobanteventas")
            Catch ex2 As SqlException
                If Not trans.Connection Is Nothing Then
                    MsgBox("Error" & vbCrLf & ex2.Message)

                    insertar_15022013 = 0
                    Exit Function

                End If
            End Try

            ' Reached after a successful rollback, or after a failed rollback whose transaction no
            ' longer has a connection. In either case the method returns 0.
            MsgBox("Error" & vbCrLf & ex.Message)
            insertar_15022013 = 0

        Finally
            ' Runs on every exit path (commit, stock failure Exit Function, or caught
            ' SqlException) and passes the connection back to ser.Cerrar.
            ser.Cerrar(cnn)

        End Try


    End Function

End Class
