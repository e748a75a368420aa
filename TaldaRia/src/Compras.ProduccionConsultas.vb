' Loads one purchase and its related data into reusable DataTables, and records production batches
' (PRODUCCIONPOLLO) tied to a purchase. Every method builds its SQL as text and runs it through
' the shared connection sqlc and command cmd; Produccion also uses the shared transaction myTrans.
' Produccion starts one transaction and binds the date and exchange-rate parameters once. It can
' then open a new production from the purchase lines of product CODPOLLITO, add the purchase lines
' to the running production and raise its unit cost, or do both in that order. The read methods
' each open the connection, fill their own table or reader, and close it in Finally.
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Partial Public Class Compras

#Region "VARIABLES Y PROPIEDADES"

    ''' <summary>
    ''' Replaced by a new adapter on every read, so it only ever wraps the command of the latest
    ''' query.
    ''' </summary>
    Private da As SqlDataAdapter

    ''' <summary>
    ''' Each table backs exactly one reader method below. Rows.Clear keeps the columns from earlier
    ''' fills, and Fill then adds any new columns.
    ''' </summary>
    Private dtCodigo As DataTable
    Private dtDescripcion As DataTable
    Private dtProducto As DataTable
    Private dtDetalle As DataTable
    Private dtCuotas As DataTable
    Private dtOrdenCompra As DataTable
    Private dtGastoCompra As DataTable
    Private dtPorcentajePrecio As DataTable

#End Region

#Region "PRODUCCION"


    ''' <summary>
    ''' Returns True only after both optional steps have run and the transaction has committed.
    ''' Passing neither flag still opens and commits an empty transaction.
    ''' </summary>
    Public Function Produccion(ByVal codCompra As Long, ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal fecha As String, _
                               ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal detalles As DataTable, ByVal iniciarProduccion As Boolean, _
                               ByVal actualizarProduccion As Boolean, ByVal CODPOLLITO As Long) As Boolean
        ser.Abrir(sqlc)
        ' The transaction is named so that Rollback("Producción") in the Catch undoes every
        ' statement of both branches as one unit. BeginTransaction needs sqlc to be open after
        ' ser.Abrir.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "Producción")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' The three parameters are bound once and then referenced by every batch in both branches.
        ' Finally clears them again so later queries on the shared cmd do not carry them.
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
        cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
        cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))

        Try

            '----------------------------------------------------------------------------------- INICIAR NUEVA PRODUCCION --------------------------------------------------------------------------------'
            If iniciarProduccion = True Then

                Dim lineanumero As Integer = 0
                Dim cantidadTotal As Decimal = 0.0
                Dim costoTotal As Decimal = 0.0

                sql = ""
                ' The new code and number are computed in the same batch and transaction as the
                ' inserts, so the header and detail rows share @CODPRODUCCION. With no rows yet
                ' for the company, ISNULL makes both start at 1.
                sql = " DECLARE @CODPRODUCCION AS NUMERIC(9), " & vbCrLf & _
                      "               @NUMPRODUCCION AS NUMERIC(9) " & vbCrLf & _
                      "       SET @CODPRODUCCION = ISNULL((SELECT MAX(CODPRODUCCION) " & vbCrLf & _
                      "       FROM PRODUCCIONPOLLO WHERE CODEMPRESA = " & codEmpresa & "), 0) + 1 " & vbCrLf & _
                      "       SET @NUMPRODUCCION = ISNULL((SELECT MAX(NUMPRODUCCION) " & vbCrLf & _
                      "       FROM PRODUCCIONPOLLO WHERE CODEMPRESA = " & codEmpresa & "), 0) + 1 " & vbCrLf

                ' Only lines for the product CODPOLLITO count toward the new production; other
                ' lines of the purchase are ignored here.
                For fila As Integer = 0 To detalles.Rows.Count - 1

                    If detalles.Rows(fila).Item("CodProducto") = CODPOLLITO Then

                        lineanumero = lineanumero + 1
                        cantidadTotal = cantidadTotal + detalles.Rows(fila).Item("Cantidad")
                        costoTotal = costoTotal + detalles.Rows(fila).Item("Costo")

                    End If

                Next

                ' Plain average of the per-line unit costs, not weighted by quantity. For example,
                ' lines of 100 at 10 and 300 at 14 give 12.
                costoTotal = costoTotal / lineanumero

                ' Turns the culture-formatted decimal into a SQL literal, assuming a comma decimal
                ' separator. For example, 2500,75 loses any dots and becomes 2500.75.
                Dim cantidad As String = Math.Round(cantidadTotal, 5).ToString()
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                Dim costo As String = Math.Round(costoTotal, 5).ToString()
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = sql & "   INSERT INTO PRODUCCIONPOLLO(CODPRODUCCION, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODPRODUCTO, " & vbCrLf & _
                            "               NUMPRODUCCION, FECHAINICIO, FECHAFIN, CANTIDADCOMPRADA, CANTIDADMUERTA, CANTIDADTRANSFERIDA, " & vbCrLf & _
                            "               CANTIDADACTUAL, COSTOACTUAL, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2, COSTOINICIAL) " & vbCrLf & _
                            "               VALUES(@CODPRODUCCION, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & CODPOLLITO & ", " & vbCrLf & _
                            "               @NUMPRODUCCION, @FECHA, NULL, " & cantidad & ", 0, 0, " & cantidad & ", " & costo & ", GETDATE(), " & _
                            "               " & codMoneda & ", @COTIZACION1, @COTIZACION2, " & costo & ") " & vbCrLf & _
                            "               INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
                            "               CODTRANSFERENCIA, CODAJUSTE, " & vbCrLf & _
                            "               FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & vbCrLf & _
                            "               VALUES(@CODPRODUCCION, 1, " & codCompra & ", NULL, NULL, " & vbCrLf & _
                            "               @FECHA, " & cantidad & ", " & costo & ", " & vbCrLf & _
                            "               " & codMoneda & ", @COTIZACION1, @COTIZACION2, " & CODPOLLITO & ", " & cantidad & ") " & vbCrLf & _
                            "               UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = " & costo & _
                            "               WHERE CODPRODUCTO = " & CODPOLLITO & _
                            "               AND CODSUCURSAL = " & codSucursal
                cmd.CommandText = sql
                ' All statements in the batch run in one round trip under myTrans; a failure in
                ' any of them reaches the Catch.
                cmd.ExecuteNonQuery()

            End If

            '------------------------------------------------------------------------------- ACTUALIZAR PRODUCCION EN CURSO -------------------------------------------------------------------------------'
            If actualizarProduccion = True Then

                Dim codProduccion As Long
                Dim lineanumero As Integer
                Dim importeCompra As Decimal
                Dim cotizacionProduccion As Decimal
                Dim codMonedaProduccion As Long
                Dim sumCostoCantidad As Decimal
                Dim cantidad As Decimal
                Dim costo As Decimal
                Dim cotizacion As String
                Dim CANTotal As String
                Dim costoTotal As String
                Dim cotizacionTotal As String

                ' The three lookups give the production code, the next detail line number and that
                ' production's currency. All inserts and updates below depend on these results.
                codProduccion = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "FECHAFIN IS NULL AND CODSUCURSAL", codSucursal, codEmpresa)
                lineanumero = funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & codProduccion & " ---", codProduccion, codEmpresa)
                codMonedaProduccion = funcion.Validar_Tabla("CODMONEDA", "PRODUCCIONPOLLO", "CODPRODUCCION", codProduccion, codEmpresa)

                ' Used twice: as CANTIDADFECHA on every new detail row and as the divisor that
                ' turns the purchase amount into a per-unit cost increase.
                sumCostoCantidad = funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", codProduccion, codEmpresa)

                ' Unlike the start branch, every purchase line is added here whatever its product.
                ' Each line becomes its own detail row under the running production.
                For fila As Integer = 0 To detalles.Rows.Count - 1

                    cantidad = detalles.Rows(fila).Item("Cantidad")

                    CANTotal = Math.Round(cantidad, 5).ToString()
                    CANTotal = CANTotal.Replace(".", "")
                    CANTotal = CANTotal.Replace(",", ".")

                    costo = detalles.Rows(fila).Item("Costo")

                    costoTotal = Math.Round(costo, 5).ToString()
                    costoTotal = costoTotal.Replace(".", "")
                    costoTotal = costoTotal.Replace(",", ".")

                    ' Recomputed each pass but always from the same sumCostoCantidad, so every row
                    ' gets the same CANTIDADFECHA literal.
                    cotizacionTotal = Math.Round(sumCostoCantidad, 5).ToString()
                    cotizacionTotal = cotizacionTotal.Replace(".", "")
                    cotizacionTotal = cotizacionTotal.Replace(",", ".")

                    sql = ""
                    sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
                       "       CODTRANSFERENCIA, CODAJUSTE, " & vbCrLf & _
                       "       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & vbCrLf & _
                       "       VALUES(" & codProduccion & ", " & lineanumero & ", " & codCompra & ", NULL, NULL, " & vbCrLf & _
                       "       @FECHA, " & CANTotal & ", " & costoTotal & ", " & vbCrLf & _
                       "       " & codMoneda & ", @COTIZACION1, @COTIZACION2, "
                    ' The product code is taken from the row as it stands; the concatenation
                    ' relies on the DataTable value turning into a numeric literal.
                    sql = sql & "       " & detalles.Rows(fila).Item("CodProducto") & ", "
                    sql = sql & cotizacionTotal & ") "

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                    ' Accumulates quantity times unit cost in the purchase currency. The variable
                    ' starts at 0, the Decimal default.
                    importeCompra = importeCompra + (cantidad * costo)

                Next

                ' Converts the total into the production currency through the two rates. For
                ' example, 1000 at cotizacion1 7000 with a production rate of 1 gives 7,000,000.
                ' The String cotizacion1 is converted implicitly for the arithmetic.
                If codMoneda <> codMonedaProduccion Then
                    cotizacionProduccion = funcion.Descripcion_Tabla("''), (COTIZACION1", "PRODUCCIONPOLLO", "CODPRODUCCION", codProduccion, codEmpresa)
                    importeCompra = importeCompra * cotizacion1 / cotizacionProduccion
                End If

                ' Spreads the purchase amount over the production's units. For example, 600 over
                ' 300 units raises the unit cost by 2.
                importeCompra = importeCompra / sumCostoCantidad

                cotizacion = Math.Round(importeCompra, 5).ToString()
                cotizacion = cotizacion.Replace(".", "")
                cotizacion = cotizacion.Replace(",", ".")

                sql = ""
                ' Both costs are raised by the increment rather than replaced. Running this twice
                ' for the same purchase would add the increment twice.
                sql = " UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL + " & cotizacion & " WHERE CODPRODUCCION = " & codProduccion & " AND CODEMPRESA = " & codEmpresa & vbCrLf & _
                " UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE + " & cotizacion & " WHERE CODPRODUCTO = " & CODPOLLITO & " AND CODSUCURSAL = " & codSucursal

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            End If

            ' Reached only when every batch of both branches executed without error.
            myTrans.Commit()
            Return True

        Catch ex As Exception
            ' The error is shown and the whole named transaction is rolled back. Any failure,
            ' including a failed rollback, returns False.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("Producción")
            Catch ex2 As Exception
                MsgBox(ex2.ToString)
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on success and failure alike, so the connection is always handed back to
            ' ser.Cerrar and cmd carries no leftover parameters.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

#Region "RECORRER"

    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable

        ' Each method refills one DataTable held by the instance and returns that same object. A
        ' later call clears rows a caller may still be holding. When the query fails here, the
        ' error is shown and the table comes back empty.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Lists the purchase codes of one company that have no ESTADO and are not imports
        ' (IMPORTACION = 0).
        sql = "SELECT CODCOMPRA FROM COMPRAS WHERE CODEMPRESA = " & codigo_empresa & " AND ESTADO IS NULL AND IMPORTACION = 0 "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo

    End Function

    ''' <summary>
    ''' Fills the header of one purchase with its supplier, currency, branch, voucher type, person
    ''' in charge, cost centre, expense type and payment order. Dates come back as dd/mm/yyyy text
    ''' through CONVERT style 103.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable

        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Every join is INNER, so a purchase lacking any related row, such as an ORDENPAGO, yields
        ' no rows. A purchase with several payment orders repeats the header once per order.
        sql = " SELECT C.CODCOMPRA, C.CODPROVEEDOR, C.CODMONEDA, C.CODCOMPROBANTE, C.CODSUCURSAL, CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHACOMPRA, " & _
              " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, C.TOTALDESCUENTO, C.TOTALCOMPRA, (C.TOTALEXENTA + C.TOTALGRAVADA) AS SUBTOTAL, C.COTIZACION1, C.BASEIMPONIBLE, " & _
              " C.COTIZACION2, C.NUMCOMPRA, C.FECGRA,C.CODCENTRO ,C.CODTIPOGASTODET,RTRIM (CC.NUMCENTRO)AS NUMCENTRO, " & _
              " RTRIM(CC.DESCENTRO) AS DESCENTRO,RTRIM (TG.NUMTIPOGASTODET) AS TIPOGASTODET," & _
              "RTRIM (TG.DESTIPOGASTODET) AS DESTIPOGASTO, " & _
              " RTRIM(R.NUMRESPONSABLE) AS NUMRESPONSABLE, RTRIM(R.DESRESPONSABLE) AS DESRESPONSABLE, " & _
              " RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR, " & _
              "  RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
              " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
              " ISNULL(C.IMPORTERETENCION, 0) AS IMPORTERETENCION, ISNULL(RTRIM(C.NROTIMBRADO),'') AS NROTIMBRADO,  " & _
              " RTRIM(TC.DESCOMPROBANTE)AS DESCOMPROBANTE, ISNULL(C.MODALIDADPAGO, 0) AS MODALIDADPAGO, " & _
              " OP.NROORDEN, OP.IMPORTE " & _
              " FROM COMPRAS C INNER JOIN PROVEEDOR P ON C.CODPROVEEDOR = P.CODPROVEEDOR " & _
              " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN RESPONSABLE R ON C.NUMRESPONSABLE = R.NUMRESPONSABLE AND C.RES_CODEMPRESA = R.CODEMPRESA " & _
              " INNER JOIN CENTROCOSTO CC ON C.CODCENTRO = CC.CODCENTRO " & _
              " INNER JOIN TIPOGASTODET TG ON C.CODTIPOGASTODET = TG.CODTIPOGASTODET " & _
              " INNER JOIN ORDENPAGO OP ON C.CODCOMPRA = OP.CODCOMPRA " & _
              " WHERE C.CODCOMPRA = " & codigo_de_busqueda & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion

    End Function

    ''' <summary>
    ''' With tipo 0, codigo is a purchase code and the lines come from COMPRASDETALLE; with any
    ''' other tipo, codigo is a purchase order code. Rows come back in line order either way.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo As Long, Optional ByVal tipo As Integer = 0) As DataTable

        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()

        sql = ""
        If tipo = 0 Then
            sql = "SELECT C.CODCOMPRA, C.CODPRODUCTO, C.CANTIDADCOMPRA, ISNULL(C.COSTOPROMEDIO,0) AS COSTOPROMEDIO, C.IVA, C.FECGRA, C.COSTOUNITARIO, C.COSTOBRUTO, I.COHEFICIENTE, ISNULL(C.COSTOPROMEDIOMAESTRO,0) AS COSTOPROMEDIOMAESTRO, " & _
                  "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA, P.CODLINEA, ISNULL(C.PRECIOMAY, 0) AS PRECIOMAY, ISNULL(C.PRECIOMIN, 0) AS PRECIOMIN, C.ACTUALIZARSTOCK, ISNULL(C.FECHAVCTO,'') AS FECHAVCTO  " & _
                  "FROM COMPRASDETALLE C INNER JOIN PRODUCTOS P ON C.CODPRODUCTO = P.CODPRODUCTO " & _
                  "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
                  "WHERE C.CODCOMPRA = " & codigo & " " & _
                  "ORDER BY C.LINEANUMERO "
        Else
            ' Aliases the order columns to the purchase column names so callers can read both
            ' result shapes the same way. The product's COSTOPP stands in for both average costs.
            ' Columns only the purchase query returns stay in the table from earlier fills and
            ' hold DBNull here.
            sql = "SELECT D.CODPRODUCTO, D.CANTIDAD AS CANTIDADCOMPRA, ISNULL(P.COSTOPP,0) AS COSTOPROMEDIO, D.PORCENTAJEIVA AS IVA, D.COSTO AS COSTOUNITARIO, O.COTIZACION1 AS COTIZACION, O.CODMONEDA AS MONEDAORDEN, D.COSTO AS COSTOBRUTO, I.COHEFICIENTE, " & _
                  " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA, P.CODLINEA, ISNULL(P.COSTOPP,0) AS COSTOPROMEDIOMAESTRO FROM ORDENCOMPRA O INNER JOIN ORDENCOMPRADETALLE D " & _
                  "ON O.CODORDENCOMPRA = D.CODORDENCOMPRA INNER JOIN PRODUCTOS P ON D.CODPRODUCTO = P.CODPRODUCTO " & _
                  "INNER JOIN IVA I ON P.CODIVA = I.CODIVA WHERE O.CODORDENCOMPRA = " & codigo & " ORDER BY D.LINEANUMERO "
        End If

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDetalle

    End Function

    ''' <summary>
    ''' Lists the purchase orders linked to a purchase through COMPRASORDENCOMPRA, each with its
    ''' voucher type and order number.
    ''' </summary>
    Public Function DsRecorrerOrdenCompra(ByVal codigoCompra As Long) As DataTable

        ser.Abrir(sqlc)
        dtOrdenCompra.Rows.Clear()

        sql = ""
        sql = "SELECT C.CODORDENCOMPRA, T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS COMPROBANTE, O.NUMORDENCOMPRA " & _
              "FROM COMPRASORDENCOMPRA C INNER JOIN ORDENCOMPRA O ON C.CODORDENCOMPRA = O.CODORDENCOMPRA " & _
              "INNER JOIN TIPOCOMPROBANTE T ON O.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "WHERE C.CODCOMPRA = " & codigoCompra & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtOrdenCompra)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtOrdenCompra

    End Function

    ''' <summary>
    ''' Lists the extra expenses recorded for a purchase, each with its currency, both rates and the
    ''' amount.
    ''' </summary>
    Public Function DsRecorrerGastoCompra(ByVal codigoCompra As Long) As DataTable

        ser.Abrir(sqlc)
        dtGastoCompra.Rows.Clear()

        sql = ""
        sql = "SELECT G.CODGASTO, RTRIM(G.NUMGASTO) AS NUMGASTO, RTRIM(G.DESGASTO) AS DESGASTO, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, COTIZACION1, COTIZACION2, IMPORTE " & _
              "FROM COMPRASGASTOS C INNER JOIN GASTOCOMPRA G ON C.CODGASTO = G.CODGASTO " & _
              "INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
              "WHERE C.CODCOMPRA = " & codigoCompra & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtGastoCompra)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtGastoCompra

    End Function

    ''' <summary>
    ''' Lists the markup percentage stored per client type for a purchase, returned as PORCENTAJE.
    ''' </summary>
    Public Function DsRecorrerPorcentajePrecio(ByVal codigoCompra As Long) As DataTable

        ser.Abrir(sqlc)
        dtPorcentajePrecio.Rows.Clear()

        sql = ""
        sql = "SELECT T.CODTIPOCLIENTE, RTRIM(T.NUMTIPOCLIENTE) AS NUMTIPOCLIENTE, RTRIM(T.DESTIPOCLIENTE) AS DESTIPOCLIENTE, C.PORCENTAJERECARGO AS PORCENTAJE " & _
              "FROM COMPRASPORCENPRECIO C INNER JOIN TIPOCLIENTE T ON C.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
              "WHERE C.CODCOMPRA = " & codigoCompra & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtPorcentajePrecio)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtPorcentajePrecio

    End Function

    ''' <summary>
    ''' Lists the installments of the purchase's payable invoice, with the due date as dd/mm/yyyy
    ''' text.
    ''' </summary>
    Public Function DsRecorrerCuotas(ByVal compra As Long) As DataTable

        ser.Abrir(sqlc)
        dtCuotas.Rows.Clear()

        sql = ""
        sql = "SELECT F.CODCOMPRA, F.NUMEROCUOTA AS CUOTA, F.IMPORTECUOTA AS IMPORTE, CONVERT(VARCHAR(10), F.FECHAVCTO, 103) AS VENCIMIENTO " & _
              "FROM FACTURAPAGAR F WHERE F.CODCOMPRA = " & compra & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCuotas)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCuotas

    End Function

    ''' <summary>
    ''' Reads one product's description, currency, recent costs, average cost (0 when NULL) and its
    ''' VAT rate and coefficient.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable

        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()

        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA, I.COHEFICIENTE, ACTUALIZARSTOCK " & _
              "FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
              "WHERE CODPRODUCTO = " & codigoProducto & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto

    End Function

    ''' <summary>
    ''' Returns the stock quantity of a product in one branch, or 0 when there is no row.
    ''' </summary>
    Public Function ProductoSucursal(ByVal codigoProducto As Long, ByVal codigoSucursal As Long) As Decimal

        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODPRODUCTO = " & codigoProducto & " " & _
        "AND PS.CODSUCURSAL = " & codigoSucursal & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                ' The value is converted to Decimal inside the Try. A NULL quantity therefore
                ' fails the conversion and falls into the Catch, which returns 0.
                Return dr.Item("CANTIDAD")
            Else
                Return 0.0
            End If
        Catch
            ' Any query or conversion error yields 0 without a message, unlike the other readers.
            Return 0.0
        Finally
            ' The reader is closed before the connection so the shared dr does not stay open
            ' across calls.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

End Class
