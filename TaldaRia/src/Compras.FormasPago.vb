' Loads the payment details of one purchase, identified by its code, into DataTables for the
' caller to display or process. It covers the payment lines, the cheques issued, the cards, the
' credit notes and the withholdings. A separate query adds up the cash purchases of one supplier
' for the month so far. Every method follows the same steps: open the shared connection sqlc
' through ser, clear the rows of its own table field, build the SQL text into the shared sql
' field, and fill the table through the shared cmd and da. The connection is closed in Finally,
' whether or not the query worked.
Imports System.Data.SqlClient

Partial Public Class Compras
    'Instanciar la clase genérica

    Private dtFormaPago As Data.DataTable
    ''' <summary>
    ''' Each table must be assigned before its method runs, because the method calls Rows.Clear on
    ''' it first. The method returns this same instance, so a table a caller kept from an earlier
    ''' call is emptied and refilled by the next call.
    ''' </summary>
    Private dtCheque As Data.DataTable
    Private dtTarjeta As Data.DataTable
    Private dtNotaCredito As Data.DataTable
    Private dtAcumulado As Data.DataTable
    Private dtRetencion As Data.DataTable

    ''' <summary>
    ''' Returns the payment lines keyed as CODPAGO with a MONEDA column. It fills the same
    ''' dtFormaPago as DsRecorrerFormasPago, which uses the names LIN and NUMMONEDA instead.
    ''' </summary>
    Public Function DsRecorrerFormasPagoORIGINAL(ByVal CodigoCompra As Long) As DataTable
        ser.Abrir(sqlc)
        dtFormaPago.Rows.Clear()
        sql = ""
        sql = " SELECT CFP.CODPAGO AS CODPAGO, CFP.CODTIPOPAGO AS CODTIPOPAGO, " & _
              " RTRIM(TP.NUMTIPOPAGO) AS NUMTIPOPAGO, " & _
              " CFP.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, " & _
              " CFP.IMPORTE AS IMPORTE, COTIZACION1 AS COTIZACION1, COTIZACION2 AS COTIZACION2 " & _
              " FROM COMPRASFORMAPAGO CFP INNER JOIN TIPOPAGO TP ON CFP.CODTIPOPAGO = TP.CODTIPOPAGO " & _
              " INNER JOIN MONEDA M ON CFP.CODMONEDA = M.CODMONEDA " & _
              " WHERE CFP.CODCOMPRA = " & CodigoCompra & _
              " ORDER BY CODPAGO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Rows.Clear leaves the columns in place, and Fill adds any result column the table
            ' lacks. If both payment-line methods run against dtFormaPago, the table keeps the
            ' columns of both, and the columns from the other query hold DBNull.
            da.Fill(dtFormaPago)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtFormaPago
    End Function

    Public Function DsRecorrerFormasPago(ByVal CodigoCompra As Long) As DataTable
        ser.Abrir(sqlc)
        dtFormaPago.Rows.Clear()
        sql = ""
        ' The left joins keep payment lines that have no cash outflow (egreso) linked to them. For
        ' those lines the ISNULL defaults give CODCONCEPTO 0 and NUMCAJA '0', and empty strings in
        ' the text columns. Rows come out in payment-line order under the alias LIN.
        sql = " SELECT CFP.CODPAGO AS LIN, CFP.CODTIPOPAGO AS CODTIPOPAGO, " & _
              " RTRIM(TP.NUMTIPOPAGO) AS NUMTIPOPAGO, " & _
              " CFP.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
              " CFP.IMPORTE AS IMPORTE, CFP.COTIZACION1 AS COTIZACION1, CFP.COTIZACION2 AS COTIZACION2, " & _
              " ISNULL(CE.CODTIPOEGRESO, 0) AS CODCONCEPTO, RTRIM(ISNULL(TE.NUMTIPOEGRESO, '')) AS NUMCONCEPTO, " & _
              " RTRIM(ISNULL(TE.DESTIPOEGRESO, '')) AS DESCONCEPTO, ISNULL(RTRIM(CE.CODEGRESO),'') AS NUMEROEGRESO, " & _
              " ISNULL(CE.NUMCAJA,'0') AS NUMCAJA , RTRIM(ISNULL(CA.NUMEROCAJA, '')) AS NUMEROCAJA " & _
              " FROM COMPRASFORMAPAGO CFP INNER JOIN TIPOPAGO TP ON CFP.CODTIPOPAGO = TP.CODTIPOPAGO " & _
              " INNER JOIN MONEDA M ON CFP.CODMONEDA = M.CODMONEDA " & _
              " LEFT OUTER JOIN CAJAEGRESOS CE ON CFP.CODEGRESO = CE.CODEGRESO " & _
              " LEFT OUTER JOIN TIPOEGRESO TE ON CE.CODTIPOEGRESO = TE.CODTIPOEGRESO " & _
              " LEFT OUTER JOIN CAJA CA ON CE.NUMCAJA = CA.NUMCAJA " & _
              " WHERE CFP.CODCOMPRA = " & CodigoCompra & _
              " ORDER BY LIN "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtFormaPago)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtFormaPago
    End Function

    Public Function DsRecorrerCheque(ByVal CodigoCompra As Long) As DataTable
        ser.Abrir(sqlc)
        dtCheque.Rows.Clear()
        sql = ""
        ' Inner joins drop any cheque whose debit has no matching bank, debit type or cheque type
        ' row. CONVERT style 103 turns the due date into dd/mm/yyyy text, so VENCIMIENTO is a
        ' string, not a date.
        sql = "SELECT C.CODPAGO AS CODPAGO, D.CODBANCO AS CODBANCO, " & _
             "RTRIM(B.NUMBANCO) AS NUMBANCO, RTRIM(B.DESBANCO) AS DESBANCO, " & _
             "RTRIM(D.NUMBOLETA) AS NUMCHEQUE, RTRIM(D.NUMCUENTA) AS NUMCUENTA, " & _
             "TD.CODTIPODEBITO AS CODTIPODEBITO, " & _
             "RTRIM(TD.NUMTIPODEBITO) AS NUMTIPODEBITO, " & _
             "RTRIM(TD.DESTIPODEBITO) AS DESTIPODEBITO, " & _
             "TC.CODTIPOCHEQUE AS CODTIPOCHEQUE, " & _
             "RTRIM(TC.NUMTIPOCHEQUE) AS NUMTIPOCHEQUE, " & _
             "RTRIM(TC.DESTIPOCHEQUE) AS DESTIPOCHEQUE, " & _
             "RTRIM(D.NOMBREBENE) AS BENEFICIARIO," & _
             " CONVERT(VARCHAR(10), D.FECHAVENCIMIENTO, 103) AS VENCIMIENTO," & _
             " D.CODDEBITO" & _
             " FROM COMPRASCHEQUESEMITIDOS C INNER JOIN DEBITOS D ON C.CODDEBITO = D.CODDEBITO " & _
             "INNER JOIN BANCO B ON D.CODBANCO = B.CODBANCO " & _
             "INNER JOIN TIPODEBITO TD ON D.CODTIPODEBITO = TD.CODTIPODEBITO " & _
             "INNER JOIN TIPOCHEQUE TC ON D.CODTIPOCHEQUE = TC.CODTIPOCHEQUE " & _
             "WHERE C.CODCOMPRA = " & CodigoCompra & " ORDER BY CODPAGO "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCheque)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCheque
    End Function

    Public Function DsRecorrerTarjeta(ByVal CodigoCompra As Long) As DataTable
        ser.Abrir(sqlc)
        dtTarjeta.Rows.Clear()
        sql = ""
        ' Card rows need a matching TIPOTARJETA entry to appear. The card number is returned
        ' trimmed.
        sql = "SELECT CT.CODPAGO AS CODPAGO, " & _
              "CT.CODTARJETA AS CODTARJETA, RTRIM(T.DESTARJETA) AS DESTARJETA, " & _
              "RTRIM(CT.NUMTARJETA) AS NUMTARJETA " & _
              "FROM COMPRASTARJETAS CT " & _
              "INNER JOIN TIPOTARJETA T ON CT.CODTARJETA = T.CODTARJETA " & _
              "WHERE CT.CODCOMPRA = " & CodigoCompra & _
              " ORDER BY CODPAGO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtTarjeta)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtTarjeta
    End Function

    Public Function DsRecorrerNotaCredito(ByVal CodigoCompra As Long) As DataTable
        ser.Abrir(sqlc)
        dtNotaCredito.Rows.Clear()
        sql = ""
        ' Only the payment line and the credit-note number come back; no join is made.
        sql = "SELECT NC.CODPAGO, NC.NUMNOTACREDITO " & _
              "FROM COMPRASNOTACREDITO NC " & _
              "WHERE NC.CODCOMPRA = " & CodigoCompra & _
              " ORDER BY CODPAGO"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtNotaCredito)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtNotaCredito
    End Function

    ''' <summary>
    ''' Returns a single row, because the query aggregates without GROUP BY and ISNULL turns an
    ''' empty sum into 0. The rows counted are cash purchases (MODALIDADPAGO = 0) from a supplier
    ''' that is not exempt, dated from the first of FechaCompra's month up to FechaCompra. The
    ''' current purchase codCompra is left out. An error is shown in a message box, and the table is
    ''' still returned.
    ''' </summary>
    Public Function DsAcumuladoFacturasContado(ByVal CodProveedor As Long, ByVal FechaCompra As String, ByVal codMoneda As Long, ByVal codCompra As Long) As DataTable
        Dim dtmes, dtaño, Primerdia As String
        ser.Abrir(sqlc)
        dtAcumulado.Rows.Clear()
        dtmes = CDate(FechaCompra).Month
        dtaño = CDate(FechaCompra).Year
        ' CDate reads FechaCompra with the current culture. The month is not zero-padded: a date
        ' in month 3 of year Y gives "01/3/Y". SQL Server casts this string to DATETIME with its
        ' own date format, so the day/month order must match that format.
        Primerdia = "01" & "/" & dtmes & "/" & dtaño
        sql = ""
        ' The outer sum converts the taxed totals of purchases in other currencies with
        ' COTIZACION1. The subquery sums the taxed totals in codMoneda itself without conversion.
        ' Both apply the same supplier, date and exclusion filters.
        sql = " SELECT ISNULL(SUM(C.TOTALGRAVADA * C.COTIZACION1),0) AS TOTALGRAVADAOTRAMONEDA, " & _
              " ISNULL((SELECT SUM(C.TOTALGRAVADA) " & _
                " FROM COMPRAS C " & _
                " INNER JOIN PROVEEDOR PR ON PR.CODPROVEEDOR = C.CODPROVEEDOR " & _
                " WHERE C.CODPROVEEDOR =  " & CodProveedor & _
                "  AND C.MODALIDADPAGO = 0 AND ISNULL(PR.EXENTO,0) = 0  " & _
                " AND C.CODMONEDA = " & codMoneda & _
                "  AND C.FECHACOMPRA BETWEEN CAST(@Primerdia  AS DATETIME) " & _
                " AND CAST(@FechaCompra AS DATETIME) " & _
                " AND C.CODCOMPRA <> " & codCompra & "),0) AS TOTALGRAVADAMONEDACOMPRA " & _
                " FROM COMPRAS C INNER JOIN PROVEEDOR PR ON PR.CODPROVEEDOR = C.CODPROVEEDOR " & _
              " WHERE C.CODPROVEEDOR =  " & CodProveedor & _
              "  AND C.MODALIDADPAGO = 0 AND ISNULL(PR.EXENTO,0) = 0  " & _
              " AND C.CODMONEDA <> " & codMoneda & _
               "   AND C.FECHACOMPRA BETWEEN CAST(@Primerdia  AS DATETIME) " & _
                     " AND CAST(@FechaCompra AS DATETIME) " & _
                      " AND C.CODCOMPRA <> " & codCompra & " "


        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' cmd is shared with the other methods, so parameters left over from an earlier call
            ' are removed before the two date strings are added.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@Primerdia", Primerdia)
            cmd.Parameters.AddWithValue("@FechaCompra", FechaCompra)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtAcumulado)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Clearing again here keeps @Primerdia and @FechaCompra from going along with the next
            ' method's command, since those methods never clear the parameters themselves.
            If cmd IsNot Nothing Then cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtAcumulado
    End Function

    Public Function DsRecorrerRetencion(ByVal CodigoCompra As Long) As DataTable
        ser.Abrir(sqlc)
        dtRetencion.Rows.Clear()
        sql = ""
        ' ORDER BY uses the source column CODPAGO, which SQL Server accepts even though the output
        ' names it LINEA. The withholding date comes back as dd/mm/yyyy text.
        sql = " SELECT CR.CODPAGO AS LINEA, " & _
              " TC.CODCOMPROBANTE AS CODCOMPROBANTERET, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTERET, " & _
              " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTERET, " & _
              " CR.CODRETEN AS CODIGORET, " & _
              " RTRIM(PR.NUMRETEN) AS NUMERORET, " & _
              " CONVERT(VARCHAR(10),PR.FECHA,103) AS FECHARET " & _
              " FROM COMPRASRETENCION CR " & _
              " INNER JOIN PAGORETENCION PR ON PR.CODRETEN = CR.CODRETEN " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = PR.CODCOMPROBANTE " & _
              " WHERE CR.CODCOMPRA = " & CodigoCompra & "  " & _
              " ORDER BY CODPAGO "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtRetencion)
        Catch ex As Exception
            ' Unlike most of the loaders above, a failure here is shown to the user, and the table
            ' is still returned.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtRetencion
    End Function


End Class
