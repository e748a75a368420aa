Imports System.Data
Imports System.Data.SqlClient


Partial Public Class Ventas
    Private sql As String
    Private cmd As SqlCommand
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Private cnn As SqlConnection
    Private cnn2 As SqlConnection
    Private codA As Long
    Private costo_promedio As Decimal
    Private ds As System.Data.DataSet
    Private myTrans As SqlTransaction
    Private strFecha As String
    Private fecha As DateTime
    Dim b As DateTime


    Public mIVA As DataTable


    Private dtCodigo As DataTable
    Private dtDescripcion As DataTable
    Private dtDetalle As DataTable
    Private dtProducto As DataTable
    Private dtPrioridad As DataTable
    Private dtPrecio As DataTable
    Private dtFormaCobro As DataTable
    Private dtCheque As DataTable
    Private dtTarjeta As DataTable
    Private dtNotaCredito As DataTable
    Private dtPresupuestoVenta As DataTable
    Private dtEnvase As DataTable
    Private dt As DataTable

    Private sqlc As SqlConnection

    Public Function insertar_ANTES(ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numVenta As String, ByVal fechaVenta As DateTime, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String, ByVal total_descuento As String, ByVal porcendescuento As String, ByVal codvendedor As Integer, ByVal estado As Integer, ByVal tipoVenta As String, ByVal detalles As DataTable, ByVal detcobranza As DataTable, ByVal modalidad As String, ByVal codigo_ip As String, ByVal tipoprecio As Integer, ByVal direnvio As String, ByVal codigo_ip2 As String, ByVal codCompro As Integer, ByVal comisionprofesional As String, ByVal codClienteprofesional As String, ByVal codruta As Long, ByVal codcondicion As Long, ByVal codlista As Long, ByVal codchofer As Long, ByVal numSucursal As String, ByVal promedioComision As String, ByVal numSucursalPertenece As String, ByVal NroTimbrado As String, Optional ByVal codPedido As String = "0", Optional ByVal codpresupuesto As Long = 0, Optional ByVal entregado As Long = 0, Optional ByVal cuotas As String = "0") As Long
        Dim codVenta As Long
        Dim importe As String = Nothing
        Dim resultado As Long
        Dim numeroComprobante As String = Nothing
        Dim comando As SqlCommand
        Dim transaccion As SqlTransaction
        Dim cantidad As Decimal
        Dim strCantidad, strCostoPromedio As String
        Dim fila As Integer
        Dim strPorcenComi, strPorDesc, strPorIva, strPrecioBruto, strPrecioLista, strPrecioNeto, strUltimoCosto As String
        Dim existe As Integer
        Dim existencia As Decimal

        If codPedido = "0" Then codPedido = "NULL"
        comando = New SqlCommand()
        ser = New BD.ABD()
        cnn = New SqlConnection()
        If CDbl(codClienteprofesional) = 0 Then codClienteprofesional = "NULL"
        cnn = ser.Abrir()
        costo_promedio = 0
        b = Now
        strFecha = CStr(b)
        transaccion = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Comprobanteventas")
        comando.Connection = cnn
        comando.Transaction = transaccion
        promedioComision = promedioComision.Replace(".", "")
        promedioComision = promedioComision.Replace(",", ".")
        Try
            sql = ""
            sql = "DECLARE @EXISTE NUMERIC(18), " & vbCrLf & "@CODVENTA NUMERIC(9), @CONDICION INTEGER, " & vbCrLf &
                "@NUMEROCOMPROBANTE VARCHAR(20), " & vbCrLf & "@NUMEROCOMPROBANTE1 AS VARCHAR(20), " & vbCrLf &
                "@NUMORDEN NUMERIC(18), " & vbCrLf & "@NUMSUCURSAL AS CHAR(3), " & vbCrLf & "@NROTIMBRADO AS CHAR(3) " & vbCrLf &
                "SET @NUMSUCURSAL = @PNUMSUCURSAL" & vbCrLf &
                "SET @CODVENTA = (SELECT ISNULL(MAX(CODVENTA),0)+1 FROM VENTAS WITH (UPDLOCK, HOLDLOCK)) SET @CONDICION = 10 " & vbCrLf &
                "SET @NROTIMBRADO = @PNROTIMBRADO " & vbCrLf &
                "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO + 1,1) AS ULTIMO FROM DETPC D " & vbCrLf &
                "WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf &
                "AND D.CODSUCURSAL = " & codSucursal & " " & vbCrLf &
                "AND D.IP = @PIP " & vbCrLf &
                "AND D.CODCOMPROBANTE = " & codCompro & "), 1) " & vbCrLf &
                "WHILE @CONDICION = 10 " & vbCrLf &
                vbTab & "BEGIN " & vbCrLf &
                "       SET @NUMEROCOMPROBANTE1 = @NUMSUCURSAL + @NROTIMBRADO + REPLICATE('0', 6 - LEN(@NUMORDEN)) + RTRIM(@NUMORDEN) " & vbCrLf &
                vbTab & vbTab & "SELECT @EXISTE=ISNULL(MAX(CODVENTA),0) FROM VENTAS " & vbCrLf &
                "       WHERE NUMVENTA = @NUMEROCOMPROBANTE1  " & vbCrLf &
                "       AND CODSUCURSAL = " & codSucursal & " " & vbCrLf &
                "       AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf &
                vbTab & vbTab & "IF @EXISTE = 0 " & vbCrLf &
                vbTab & vbTab & vbTab & "BEGIN " & vbCrLf &
                vbTab & vbTab & vbTab & vbTab & "SET @NUMEROCOMPROBANTE = @NUMEROCOMPROBANTE1 " & vbCrLf &
                vbTab & vbTab & vbTab & vbTab & "SET @CONDICION = 20 " & vbCrLf &
                vbTab & vbTab & vbTab & "END " & vbCrLf &
                vbTab & vbTab & "ELSE " & vbCrLf &
                vbTab & vbTab & vbTab & "BEGIN " & vbCrLf &
                vbTab & vbTab & vbTab & vbTab & "SET @NUMORDEN = @NUMORDEN + 1 " & vbCrLf &
                vbTab & vbTab & vbTab & "END " & vbCrLf &
                vbTab & "END " & vbCrLf &
                "INSERT INTO VENTAS(CODVENTA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCLIENTE, CODCOMPROBANTE, NUMVENTA, NUMVENTATIMBRADO, FECHAVENTA, PORCENTAJEDESCUENTO, CODVENDEDOR, TIPOVENTA, COTIZACION1, COTIZACION2, MODALIDADPAGO, TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALDESCUENTO, ESTADO, FECGRA, TIPOPRECIO, DIRENVIO, COMISIONPROFESIONAL, CODCLIENTEPROFESIONAL, CODRUTA, CODCONDICION, CODLISTA, CODCHOFER, PROMEDIOCOMISION, CODPEDIDO, ENTREGADO, CUOTAS)  VALUES (@CODVENTA, " &
                codMoneda & ", " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & codCliente & ", " & codComprobante &
                ", @NUMEROCOMPROBANTE1, @NUMORDEN, @PFECHAVENTA, @PPORCENDESCUENTO, " & codvendedor & ", @PTIPOVENTA" &
                ", @PCOTIZACION1, @PCOTIZACION2, @PMODALIDAD, @PTOTALEXENTA, @PTOTALGRAVADA, @PTOTALIVA" &
                ", @PTOTALDESCUENTO, " & estado & ", GETDATE(), " & tipoprecio & ", @PDIRENVIO, @PCOMISIONPROFESIONAL" &
                ", " & codClienteprofesional & ", " & codruta & ", " & codcondicion & ", " & codlista & ", " & codchofer &
                ", @PPROMEDIOCOMISION, @PCODPEDIDO, " & entregado & ", @PCUOTAS" &
                ") UPDATE DETPC SET ULTIMO =  @NUMORDEN WHERE IP = @PIP AND CODEMPRESA = " & codEmpresa &
                " AND CODSUCURSAL = " & codSucursal & " AND CODCOMPROBANTE = " & codCompro &
                " SELECT @CODVENTA AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            comando.CommandText = sql
            comando.Parameters.AddWithValue("@PNUMSUCURSAL", If(numSucursalPertenece, String.Empty))
            comando.Parameters.AddWithValue("@PNROTIMBRADO", If(NroTimbrado, String.Empty))
            comando.Parameters.AddWithValue("@PIP", If(codigo_ip, String.Empty))
            comando.Parameters.AddWithValue("@PMODALIDAD", If(modalidad, String.Empty))
            comando.Parameters.AddWithValue("@PDIRENVIO", If(direnvio, String.Empty))
            comando.Parameters.AddWithValue("@PFECHAVENTA", fechaVenta)
            comando.Parameters.AddWithValue("@PPORCENDESCUENTO", ValorSql(porcendescuento))
            comando.Parameters.AddWithValue("@PTIPOVENTA", ValorSql(tipoVenta))
            comando.Parameters.AddWithValue("@PCOTIZACION1", ValorSql(cotizacion1))
            comando.Parameters.AddWithValue("@PCOTIZACION2", ValorSql(cotizacion2))
            comando.Parameters.AddWithValue("@PTOTALEXENTA", ValorSql(total_exenta))
            comando.Parameters.AddWithValue("@PTOTALGRAVADA", ValorSql(total_gravada))
            comando.Parameters.AddWithValue("@PTOTALIVA", ValorSql(total_iva))
            comando.Parameters.AddWithValue("@PTOTALDESCUENTO", ValorSql(total_descuento))
            comando.Parameters.AddWithValue("@PCOMISIONPROFESIONAL", ValorSql(comisionprofesional))
            comando.Parameters.AddWithValue("@PPROMEDIOCOMISION", ValorSql(promedioComision))
            comando.Parameters.AddWithValue("@PCODPEDIDO", ValorSql(codPedido))
            comando.Parameters.AddWithValue("@PCUOTAS", ValorSql(cuotas))
            dr = comando.ExecuteReader()
            If dr.HasRows Then
                dr.Read()
                codVenta = CLng(dr("CODIGO"))
                numeroComprobante = CStr(dr("NUMERO"))
                dr.Close()
            End If
            comando.Parameters.Clear()

            For fila = 0 To detalles.Rows.Count - 1
                strCantidad = CStr(detalles.Rows(fila)("cantidad"))
                strCantidad = strCantidad.Replace(".", "")
                strCantidad = strCantidad.Replace(",", ".")
                strPrecioBruto = CStr(detalles.Rows(fila)("precioventabruto"))
                strPrecioBruto = strPrecioBruto.Replace(".", "")
                strPrecioBruto = strPrecioBruto.Replace(",", ".")
                strPrecioNeto = CStr(detalles.Rows(fila)("precioventaneto"))
                strPrecioNeto = strPrecioNeto.Replace(".", "")
                strPrecioNeto = strPrecioNeto.Replace(",", ".")
                strPrecioLista = CStr(detalles.Rows(fila)("precioventalista"))
                strPrecioLista = strPrecioLista.Replace(".", "")
                strPrecioLista = strPrecioLista.Replace(",", ".")
                strCostoPromedio = CStr(detalles.Rows(fila)("costopromedio"))
                strCostoPromedio = strCostoPromedio.Replace(".", "")
                strCostoPromedio = strCostoPromedio.Replace(",", ".")
                strUltimoCosto = CStr(detalles.Rows(fila)("ultimocosto"))
                strUltimoCosto = strUltimoCosto.Replace(".", "")
                strUltimoCosto = strUltimoCosto.Replace(",", ".")
                strPorIva = CStr(detalles.Rows(fila)("poriva"))
                strPorIva = strPorIva.Replace(".", "")
                strPorIva = strPorIva.Replace(",", ".")
                strPorDesc = CStr(detalles.Rows(fila)("pordesc"))
                strPorDesc = strPorDesc.Replace(".", "")
                strPorDesc = strPorDesc.Replace(",", ".")
                strPorcenComi = CStr(detalles.Rows(fila)("porcencomi"))
                strPorcenComi = strPorcenComi.Replace(".", "")
                strPorcenComi = strPorcenComi.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO VENTASDETALLE(CODPRODUCTO, CODVENTA, CODMONEDA, CANTIDADVENTA, PRECIOVENTABRUTO, PRECIOVENTANETO, PRECIOVENTALISTA, COSTOPROMEDIO, COSTOULTIMO, IVA, [DESC], PORCENCOMI, LINEANUMERO, LINEAPEDIDO) VALUES (@PCODPRODUCTO, " & codVenta & ", @PCODMONEDA, @PCANTIDAD, @PPRECIOBRUTO, @PPRECIONETO, @PPRECIOLISTA, " &
                    "@PCOSTOPROMEDIO, @PCOSTOULTIMO, @PIVA, @PDESC, @PPORCENCOMI, " & fila & " + 1, @PLINEAPEDIDO) "
                comando.CommandText = sql
                comando.Parameters.Clear()
                comando.Parameters.AddWithValue("@PCODPRODUCTO", detalles.Rows(fila)("Codproducto"))
                comando.Parameters.AddWithValue("@PCODMONEDA", detalles.Rows(fila)("codmoneda"))
                comando.Parameters.AddWithValue("@PCANTIDAD", ValorSql(strCantidad))
                comando.Parameters.AddWithValue("@PPRECIOBRUTO", ValorSql(strPrecioBruto))
                comando.Parameters.AddWithValue("@PPRECIONETO", ValorSql(strPrecioNeto))
                comando.Parameters.AddWithValue("@PPRECIOLISTA", ValorSql(strPrecioLista))
                comando.Parameters.AddWithValue("@PCOSTOPROMEDIO", ValorSql(strCostoPromedio))
                comando.Parameters.AddWithValue("@PCOSTOULTIMO", ValorSql(strUltimoCosto))
                comando.Parameters.AddWithValue("@PIVA", ValorSql(strPorIva))
                comando.Parameters.AddWithValue("@PDESC", ValorSql(strPorDesc))
                comando.Parameters.AddWithValue("@PPORCENCOMI", ValorSql(strPorcenComi))
                comando.Parameters.AddWithValue("@PLINEAPEDIDO", detalles.Rows(fila)("LINEAPEDIDO"))
                comando.ExecuteNonQuery()
            Next

            For fila = 0 To detalles.Rows.Count - 1
                sql = ""
                sql = "SELECT ISNULL(CODPRODUCTO,0) AS EXISTE, CANTIDAD AS EXISTENCIA FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & codSucursal &
                    " AND CODPRODUCTO = @PCODPRODUCTO"
                comando.CommandText = sql
                comando.Parameters.Clear()
                comando.Parameters.AddWithValue("@PCODPRODUCTO", detalles.Rows(fila)("CODPRODUCTO"))
                dr = comando.ExecuteReader()
                existe = 0
                existencia = 0
                Try
                    dr.Read()
                    If dr("existe") = 0 Then
                        existe = 0
                    Else
                        existe = 1
                        existencia = CDec(dr("EXISTENCIA"))
                    End If
                Catch ex As Exception
                Finally
                    dr.Close()
                End Try
                cantidad = CDec(detalles.Rows(fila)("cantidad"))
                If cantidad > existencia Then
                    codVenta = 0
                    MsgBox("El producto: " + detalles.Rows(fila)("CODIGO") + " " + detalles.Rows(fila)("DESCRIPCION") + " no tiene suficiente stock!!!...", MsgBoxStyle.Critical, "ADVERTENCIA !!!")
                    Exit Try
                End If
                strCantidad = CStr(detalles.Rows(fila)("cantidad"))
                strCantidad = strCantidad.Replace(".", "")
                strCantidad = strCantidad.Replace(",", ".")
                If existe = 0 Then
                    sql = ""
                    sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) VALUES (" &
                        "@PCODPRODUCTO, " & codSucursal & ", @PCANTIDAD *-1, 0, @PFECHAVENTA, GETDATE())"
                Else
                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @PCANTIDAD " & "WHERE CODSUCURSAL = " & codSucursal &
                        " AND CODPRODUCTO = @PCODPRODUCTO"
                End If
                comando.CommandText = sql
                comando.Parameters.Clear()
                comando.Parameters.AddWithValue("@PFECHAVENTA", fechaVenta)
                comando.Parameters.AddWithValue("@PCODPRODUCTO", detalles.Rows(fila)("Codproducto"))
                comando.Parameters.AddWithValue("@PCANTIDAD", Decimal.Parse(strCantidad, Globalization.CultureInfo.InvariantCulture))
                comando.ExecuteNonQuery()
            Next

            If estado = 0 And Val(modalidad) = 1 Then
                For fila = 0 To detcobranza.Rows.Count - 1
                    importe = CStr(detcobranza.Rows(fila)("importe"))
                    importe = importe.Replace(".", "")
                    importe = importe.Replace(",", ".")
                    sql = ""
                    sql = "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) VALUES (" & codVenta &
                        ", @PCUOTA, " & codUsuario & ", " & "" & codEmpresa & ", @PVENCIMIENTO, @PIMPORTE, @PIMPORTE, " & "GETDATE())"
                    comando.CommandText = sql
                    comando.Parameters.Clear()
                    comando.Parameters.AddWithValue("@PCUOTA", detcobranza.Rows(fila)("cuota"))
                    comando.Parameters.AddWithValue("@PVENCIMIENTO", detcobranza.Rows(fila)("vencimiento").ToString())
                    comando.Parameters.AddWithValue("@PIMPORTE", ValorSql(importe))
                    comando.ExecuteNonQuery()
                Next
            End If

            If codpresupuesto > 0 Then
                sql = ""
                sql = "UPDATE PRESUPUESTOVENTAS SET CODVENTAS = " & codVenta & " WHERE CODPRESUPUESTO = " & codpresupuesto & " "
                comando.CommandText = sql
                comando.ExecuteNonQuery()
            End If

            auditoria.InsertarMovimiento("Ventas",
                sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codSucursal), codEmpresa),
                sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codComprobante), codEmpresa) & "  ",
                numeroComprobante,
                sentFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codMoneda), codEmpresa),
                cotizacion1, cotizacion2, CStr(fechaVenta), Now.ToShortDateString(),
                "CLIENTE : " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", CStr(codCliente), codEmpresa),
                importe, CStr(detalles.Rows.Count), 1, 0, 0, codUsuario, codEmpresa, comando)
            transaccion.Commit()
            resultado = codVenta
        Catch errorSql As SqlException
            MsgBox("Error" & vbCrLf & errorSql.Message, MsgBoxStyle.OkOnly, Nothing)
            Try
                transaccion.Rollback("Comprobanteventas")
            Catch errorRollback As SqlException
                If Not transaccion.Connection Is Nothing Then
                    MsgBox("Error" & vbCrLf & errorRollback.Message, MsgBoxStyle.OkOnly, Nothing)
                    Return 0
                End If
            End Try
            MsgBox("Error" & vbCrLf & errorSql.Message, MsgBoxStyle.OkOnly, Nothing)
            resultado = 0
        Finally
            ser.Cerrar(cnn)
        End Try
        Return resultado
    End Function

End Class
