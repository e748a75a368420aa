Imports System.Data.SqlClient

Public Class Cierre
    Dim ser As New BD.ABD
    Dim funcion As New Funcion.Funcion
    Dim sql As String
    ''' <summary>
    ''' Transaction shared by every statement in Cerrar; nothing written by the batches below
    ''' becomes permanent until the Commit at the end of the success path.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Single command reused for all queries; Cerrar binds it to the connection and transaction
    ''' once, so each later statement only swaps CommandText and parameters.
    ''' </summary>
    Dim cmd As New SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As New SqlConnection
    ''' <summary>
    ''' Value returned by Cerrar: -1 when no sales match, -2 when an exception occurs, otherwise the
    ''' CODIGO of the new CIERRETICKET row.
    ''' </summary>
    Dim mensaje As Long
    Dim Nro_Zeta As Long

    Dim nro_ticket As String

    ''' <summary>
    ''' Closes the ticket sales selected by codempresa, codcomprobante and the raw SQL text in
    ''' condicion. It totals those sales, inserts a CIERRETICKET row, sets DETPC.ULTIMO, links each
    ''' sale to the closure in VENTASCIERRE and writes an audit entry. All of this runs in one
    ''' transaction.
    ''' </summary>
    Public Function Cerrar(ByVal CodSucursal As Long, ByVal Codusuario As Long, ByVal condicion As String, ByVal codcomprobante As Long, ByVal ipmaquina As Long, ByVal codempresa As Long, _
    ByVal FechaProceso As String, ByVal Ultimo As String, ByVal numcaja As String) As Long

        ser.Abrir(cnn)

        Nro_Zeta = 0
        ' The transaction is named "Cierre" so the Rollback("Cierre") in the Catch refers to it.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadUncommitted, "Cierre")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try

            ' The Z number is taken before any write in this transaction and stored in the new row
            ' and the audit text.
            Nro_Zeta = funcion.Maximo("NROZETA", "CIERRETICKET") + 1

            ' Amounts are multiplied by COTIZACION1 to express them in the main currency. The
            ' joins count only sales that have a collected-invoice record. Aggregates without
            ' GROUP BY return one row even when nothing matches, so the empty case shows up as
            ' MAXIMO = 0 rather than as no rows.
            sql = "SELECT ISNULL(MIN(V.NUMVENTA),0) AS MINIMO, ISNULL(MAX(V.NUMVENTA),0) AS MAXIMO, " & _
            "ISNULL(COUNT(V.NUMVENTA),0) AS CANTIDAD, " & _
            "ISNULL(SUM(V.TOTALIVA*V.COTIZACION1),0) AS TOTALIVA, " & _
            "ISNULL(SUM(V.TOTALGRAVADA*V.COTIZACION1),0) AS TOTALGRAVADA, " & _
            "ISNULL(SUM(V.TOTALDESCUENTO*V.COTIZACION1),0) AS TOTALDESCUENTO, " & _
            "ISNULL(SUM(V.TOTALEXENTA*V.COTIZACION1),0) AS TOTALEXENTA, " & _
            "ISNULL((ISNULL(SUM(V.TOTALGRAVADA*V.COTIZACION1),0) + " & _
            "ISNULL(SUM(V.TOTALIVA*V.COTIZACION1),0) + ISNULL(SUM(V.TOTALEXENTA*V.COTIZACION1),0) - " & _
            "ISNULL(SUM(V.TOTALDESCUENTO*V.COTIZACION1),0)),0) AS TOTALGENERAL " & _
            "FROM VENTAS V, CAJAINGRESOS CI, CAJAFACTURASCOBRADAS CF " & _
            "WHERE V.CODEMPRESA = " & codempresa & " " & _
            "AND V.CODVENTA = CF.CODVENTA AND CF.CODINGRESO = CI.CODINGRESO " & _
            "AND V.ESTADO = 0 " & _
            "AND V.CODCOMPROBANTE = " & codcomprobante & " " & condicion & " "

            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            If Not dr.HasRows Then
                mensaje = -1
            Else
                dr.Read()

                ' Holds MAXIMO only to test for the no-sales case; it is replaced by Ultimo below.
                nro_ticket = dr("MAXIMO").Trim

                Dim primernumero, ultimonumero, str_cantidad, str_gravada, str_exenta, str_iva, str_general As String
                Dim codigo, cantidad As Long

                cantidad = dr("CANTIDAD")
                str_cantidad = dr("CANTIDAD")
                str_gravada = dr("TOTALGRAVADA")

                ' The decimal is converted to text with the current culture; removing "." and then
                ' turning "," into "." makes, for example, "1.234,50" into "1234.50", which can be
                ' placed directly in the SQL as a numeric literal.
                str_gravada = str_gravada.Replace(".", "")
                str_gravada = str_gravada.Replace(",", ".")

                str_exenta = dr("TOTALEXENTA")

                str_exenta = str_exenta.Replace(".", "")
                str_exenta = str_exenta.Replace(",", ".")

                str_iva = dr("TOTALIVA")

                str_iva = str_iva.Replace(".", "")
                str_iva = str_iva.Replace(",", ".")

                str_general = dr("TOTALGENERAL")

                str_general = str_general.Replace(".", "")
                str_general = str_general.Replace(",", ".")

                primernumero = dr("MINIMO")
                ultimonumero = dr("MAXIMO")

                dr.Close()


                ' "0" comes from ISNULL(MAX(...),0), meaning no sale matched the filter.
                If nro_ticket = "0" Then
                    mensaje = -1
                Else
                    ' The ticket number recorded and written to DETPC is the caller's Ultimo, not
                    ' the highest NUMVENTA.
                    nro_ticket = Ultimo

                    sql = ""
                    ' One batch computes the next CODIGO as MAX+1, inserts the closure, updates
                    ' DETPC and selects the new code back, so the reader below receives that code.
                    sql = "DECLARE @CODIGO NUMERIC(18) " & _
                    "SET @CODIGO = (SELECT ISNULL(MAX(CODIGO),0) + 1 FROM CIERRETICKET) " & _
                    "INSERT INTO CIERRETICKET(CODIGO,FECHAPROCESO,HORA, " & _
                    "PRIMERNUMERO,ULTIMONUMERO,CANTIDAD,TOTALGRAVADA,TOTALEXENTA,TOTALIVA,TOTALGENERAL, " & _
                    "NROZETA,CODSUCURSAL,NUMCAJA,CODUSUARIO,CODEMPRESA,IMPRESO,NROTICKET) " & _
                    "VALUES(@CODIGO,@FECHAPROCESO,'" & Now.ToShortTimeString & "','" & primernumero.Trim & "','" & ultimonumero.Trim & "'," & str_cantidad & "," & str_gravada & "," & str_exenta & "," & str_iva & "," & str_general & "," & Nro_Zeta & "," & CodSucursal & ",@NUMCAJA," & Codusuario & "," & codempresa & ",0,@NROTICKET) " & _
                    "" & vbCrLf

                    sql = sql & "UPDATE DETPC SET ULTIMO = @NROTICKET WHERE IP = '" & ipmaquina & "' AND CODEMPRESA = " & codempresa & " " & _
                    "AND CODSUCURSAL = " & CodSucursal & " AND CODCOMPROBANTE = " & codcomprobante & " " & vbCrLf

                    sql = sql & "SELECT @CODIGO AS CODIGO "

                    cmd.CommandText = sql
                    ' Parameters are cleared before and after execution because cmd is reused, and
                    ' the next batch declares none.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@FECHAPROCESO", FechaProceso)
                    cmd.Parameters.AddWithValue("@NUMCAJA", numcaja)
                    cmd.Parameters.AddWithValue("@NROTICKET", nro_ticket.Trim)
                    dr = cmd.ExecuteReader
                    cmd.Parameters.Clear()

                    If dr.HasRows Then
                        dr.Read()

                        codigo = dr("CODIGO")

                        dr.Close()

                        sql = ""
                        ' The count and the insert repeat the totals query's filter, so the same
                        ' sales are linked to @CODCIERRE. The insert runs only when the count is
                        ' above 0. The count is returned for the audit.
                        sql = " DECLARE @CODCIERRE NUMERIC(18) " & _
                        " DECLARE @CONTADOR NUMERIC(18) " & _
                        " SET @CODCIERRE = " & codigo & " " & _
                        " SET @CONTADOR = 0 " & _
                        " SET @CONTADOR = (SELECT COUNT(*) FROM VENTAS V, CAJAINGRESOS CI, CAJAFACTURASCOBRADAS CF " & _
                        " WHERE V.ESTADO = 0 " & _
                        " AND V.CODVENTA = CF.CODVENTA AND CF.CODINGRESO = CI.CODINGRESO " & _
                        " AND V.CODEMPRESA = " & codempresa & " " & _
                        " AND V.CODCOMPROBANTE = " & codcomprobante & " " & condicion & ") " & _
                        " IF @CONTADOR IS NULL " & _
                        " BEGIN " & _
                        " SET @CONTADOR = 0 " & _
                        " END " & _
                        " IF @CONTADOR > 0 " & _
                        " BEGIN " & _
                        " INSERT INTO VENTASCIERRE " & _
                        " SELECT V.CODVENTA AS CODVENTA, @CODCIERRE " & _
                        " FROM VENTAS V, CAJAINGRESOS CI, CAJAFACTURASCOBRADAS CF " & _
                        " WHERE V.ESTADO = 0 " & _
                        " AND V.CODVENTA = CF.CODVENTA AND CF.CODINGRESO = CI.CODINGRESO " & _
                        " AND V.CODEMPRESA = " & codempresa & " " & _
                        " AND V.CODCOMPROBANTE = " & codcomprobante & " " & condicion & " " & _
                        " END " & _
                        " SELECT @CONTADOR AS CONTADOR "

                        cmd.CommandText = sql
                        dr = cmd.ExecuteReader
                        dr.Read()

                        Dim contador As Long
                        contador = dr("CONTADOR")
                        dr.Close()

                        ' Passing cmd makes the audit write go through the same connection and
                        ' transaction, so it is rolled back together with the closure on failure.
                        auditoria.InsertarMovimiento("Cierre de Ticket", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CodSucursal, codempresa), _
                        funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & " Cierre de Ticket  ", "Nro Ticket : " & nro_ticket & ", Nro Zeta : " & Nro_Zeta, _
                        "Se cierra en la Moneda Principal del Sistema", 0, 0, FechaProceso, Now.ToShortDateString, "Cierre de Ticket ", str_general, contador, 1, 0, 0, Codusuario, codempresa, cmd)


                        ' Commit happens only after the closure row, the DETPC update, the sale
                        ' links and the audit entry have all succeeded.
                        myTrans.Commit()

                        mensaje = codigo
                    End If
                End If
            End If

        Catch ex As Exception
            ' -2 tells the caller that the close failed; the rollback undoes every statement
            ' issued since BeginTransaction.
            mensaje = -2
            myTrans.Rollback("Cierre")
            MsgBox(ex.ToString)
        Finally
            ' Runs on every path, including -1 and error results, so the connection opened at the
            ' start is always closed.
            cnn.Close()
            ser.Cerrar(cnn)
        End Try

        Return mensaje

    End Function

End Class
