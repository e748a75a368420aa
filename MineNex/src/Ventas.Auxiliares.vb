Imports System.Data.SqlClient
Imports BD.ABD
Imports TalsaTra
Imports SentAuditoria
Imports Funcion.NumerosaLetras
Imports System.Globalization


Partial Public Class Ventas

    ''' <summary>
    ''' metodo para poder modificar el estado del comprobante a activo cuando se desmarca el tildado de autorizado
    ''' </summary>
    ''' <param name="dtGenerar">tabla donde se encuentran los datos de las ventas</param>
    ''' <returns>Retorna un valor booleano que indica si se modificaron los datos (true) o no (false)</returns>
    Public Function ModificaEstado(ByVal dtGenerar As DataTable, ByVal usuCodigo As Long, ByVal empCodigo As Long) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim tran As SqlTransaction
        tran = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ComprobanteDesmarca")
        cmd.Connection = cnn
        cmd.Transaction = tran

        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture)
        Try
            Dim fila, numeroCuota, diasVencimiento, cantDecimales, codNumeroCuota, g, i As Integer
            Dim importeTotal, importeCuota, diferencia, importeAcumulado, importeActual, excedente As Decimal
            Dim importe As String

            Try
                For i = 0 To dtGenerar.Rows.Count - 1
                    If IsDBNull(dtGenerar.Rows(i).Item("autorizado")) = False Then
                        If CType(dtGenerar.Rows(i).Item("autorizado"), Boolean) = True Then
                            'если галочка выкл в заказе на продажу, тогда стае Черновик.
                            sql = ""
                            sql = "UPDATE VENTAS SET ESTADO = 0, " & _
                                "CODUSUARIO = " & usuCodigo & ", " & _
                                "FECGRA = '" & strFecha & "' " & _
                                "WHERE CODVENTA = " & dtGenerar.Rows(i).Item("codventa") & " "
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()

                            fila = 0
                            numeroCuota = 0
                            diasVencimiento = 0
                            cantDecimales = 0
                            importeTotal = 0
                            importeAcumulado = 0
                            importeCuota = 0
                            fila = 0

                            numeroCuota = CInt(dtGenerar.Rows(i).Item("NumeroCuotas"))
                            diasVencimiento = CInt(dtGenerar.Rows(i).Item("DiasVencimiento"))
                            cantDecimales = CInt(dtGenerar.Rows(i).Item("CantDecimales"))
                            fecha = CDate(dtGenerar.Rows(i).Item("PrimerVencimiento"))
                            importeTotal = CDec(dtGenerar.Rows(i).Item("TotalFactura"))
                            importeCuota = Math.Round(importeTotal / numeroCuota, cantDecimales)

                            For fila = 1 To numeroCuota
                                fecha = fecha.AddDays(diasVencimiento)
                                importeAcumulado = importeAcumulado + importeCuota

                                If fila = numeroCuota Then
                                    importeActual = importeAcumulado
                                    If importeActual < importeTotal Then
                                        diferencia = importeTotal - importeAcumulado
                                        importeCuota = importeCuota + diferencia
                                    ElseIf importeActual > importeTotal Then
                                        excedente = importeAcumulado - importeTotal
                                        importeCuota = importeCuota - excedente
                                    End If
                                End If

                                importe = ""
                                importe = importeCuota.ToString(CultureInfo.InvariantCulture).Replace(".", ",")
                                importe = importe.Replace(".", "")
                                importe = importe.Replace(",", ".")

                                If numeroCuota = 1 Then
                                    codNumeroCuota = 0
                                Else
                                    codNumeroCuota = fila
                                End If

                                sql = ""
                                sql = "INSERT INTO FACTURACOBRAR(CODNUMEROCUOTA, CODUSUARIO, CODEMPRESA, CODVENTA, FECHAVCTO, SALDOCUOTA,IMPORTECUOTA, FECGRA)" & _
                                    "VALUES(" & codNumeroCuota & ", " & usuCodigo & ", " & empCodigo & ", " & _
                                    dtGenerar.Rows(i).Item("codventa") & ", @FECHAVCTO, " & _
                                    importe & ", " & importe & ", GETDATE())"
                                cmd.CommandText = sql
                                cmd.Parameters.Clear()
                                cmd.Parameters.AddWithValue("@FECHAVCTO", fecha)
                                cmd.ExecuteNonQuery()
                            Next
                        End If
                    End If
                Next

                tran.Commit()
                Return True

            Catch ex As Exception
                MsgBox(ex.ToString)
                Try
                    tran.Rollback("ComprobanteDesmarca")
                Catch ex2 As SqlException
                    If tran.Connection IsNot Nothing Then
                        Return False
                    End If
                End Try
                Return False
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    Public Function DevuelveMoneda(ByVal codVenta As Long) As Long
        Dim codMoneda As Long
        Dim drDev As SqlDataReader = Nothing
        Dim cmdDev As New SqlCommand

        ser = New BD.ABD
        cnn = New SqlConnection
        cnn = ser.Abrir

        sql = ""
        sql = "SELECT CODMONEDA FROM VENTAS WHERE CODVENTA = " & codVenta & ""

        cmdDev.Connection = cnn
        cmdDev.CommandText = sql

        Try
            drDev = cmdDev.ExecuteReader

            While drDev.Read
                codMoneda = drDev.Item("CODMONEDA")
                Exit While
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If drDev IsNot Nothing Then drDev.Close()
            ser.Cerrar(cnn)
        End Try

        Return codMoneda
    End Function

    'rutina para llenar campo detalle de ventas con los datos cargados en el presupuesto
    Public Function drDetallePresupuesto(ByVal codigo_presupuesto As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""
        sql = "SELECT V.CODPRESUPUESTO, V.CODPRODUCTO, V.CANTIDAD AS CANTIDADVENTA, " & _
                "V.PRECIOVENTABRUTO, V.PRECIOVENTANETO, V.PRECIOVENTALISTA, " & _
                "V.COSTOULTIMO, V.IVA, V.[DESCUENTO] as [DESC], V.PORCENCOMI, " & _
            "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
            "P.CODMONEDA, P.CODIVA " & _
            "FROM PRESUPUESTOVENTASDETALLE V INNER JOIN PRODUCTOS P ON V.CODPRODUCTO = P.CODPRODUCTO " & _
            "WHERE V.CODPRESUPUESTO = " & codigo_presupuesto & " " & _
            "ORDER BY V.LINEANUMERO "

        Try
            cmd = New SqlCommand(sql, cnn)

            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)

            Return dr
        Catch ex As Exception
            MsgBox(ex.ToString)
            ser.Cerrar(cnn)
        End Try
    End Function

    'rutina para validar el estado del presupuesto a pasar a pedido
    Public Function Validar_Presupuesto(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As String) As Long
        'rutina para validar que mensaje mostrar al usuario al pasar a pedido el presupuesto de ventas
        nombre_campo = Identificador(nombre_campo)
        nombre_tabla = Identificador(nombre_tabla)
        campo_buscado = Identificador(campo_buscado)

        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""
        sql = "select case " & _
            "when (SELECT MAX(" & nombre_campo & ") AS maximo " & _
            "FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = @empresa AND ESTADO=1) > 0 " & _
            " then 1 " & _
            "when (SELECT MAX(" & nombre_campo & ") AS maximo " & _
            "FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = @empresa AND ESTADO=2) > 0 " & _
            " then 2 " & _
            "when (SELECT MAX(" & nombre_campo & ") AS maximo " & _
            "FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = @empresa AND ESTADO=3) > 0 " & _
            " then 3 " & _
            "end as Existe"

        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            cmd.Parameters.AddWithValue("@empresa", If(codigo_empresa, ""))

            dr = cmd.ExecuteReader
        Catch
            ser.Cerrar(cnn)
            Throw
        End Try

        Try
            dr.Read()
            Return dr.Item("existe")
        Catch fecha_ex As Exception
            Return 0
        Finally
            dr.Close()
            ser.Cerrar(cnn)
        End Try

    End Function

    Private Function Identificador(ByVal nombre As String) As String
        Dim partes As String() = If(nombre, "").Split("."c)
        For p As Integer = 0 To partes.Length - 1
            partes(p) = "[" & partes(p).Trim().Trim("["c, "]"c).Replace("]", "]]") & "]"
        Next
        Return String.Join(".", partes)
    End Function

    Public Function Existencia_total_Producto(ByVal codigo_de_producto As Long, ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir

        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, S.DESSUCURSAL, " & _
            "ISNULL(PS.CANTIDAD,0) AS CANTIDAD, ISNULL(PS.UBICACION,'') AS UBICACION " & _
            "FROM PRODUCTOSUCURSAL PS, SUCURSAL S " & _
            "WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND PS.CODPRODUCTO = " & codigo_de_producto & " AND PS.CANTIDAD<>0 "

        Try
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)

            Return ds
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    Private Function InsertardetalleMIVA(ByVal detalleMIVA As DataTable, ByVal myTrans As SqlTransaction, _
                      ByVal cnn As SqlConnection, ByVal cmd As SqlCommand, _
                      Optional ByVal Codigo_ConCompras As String = "", Optional ByVal Codigo_ConVentas As String = "", Optional ByVal Codigo_Ventas As String = "") As Boolean

        Dim i As Integer
        Dim importe As String
        Dim impuesto As String

        Try


            For i = 0 To detalleMIVA.Rows.Count - 1
                importe = detalleMIVA.Rows(i).Item("Importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")
                impuesto = detalleMIVA.Rows(i).Item("Impuesto")
                impuesto = impuesto.Replace(".", "")
                impuesto = impuesto.Replace(",", ".")

                sql = ""
                If Codigo_ConCompras <> "" Then
                    sql = "INSERT INTO MAGICIVA (codiva, importe, impuesto, codconcompra) VALUES (  " & detalleMIVA.Rows(i).Item("Codigo") & ", " & importe & ", " & impuesto & ", " & Codigo_ConCompras & ")"
                End If

                If Codigo_ConVentas <> "" Then
                    sql = "INSERT INTO MAGICIVA ( codiva, importe, impuesto, codconventas) VALUES (  " & detalleMIVA.Rows(i).Item("Codigo") & ", " & importe & ", " & impuesto & ", " & Codigo_ConVentas & ")"
                End If

                If Codigo_Ventas <> "" Then
                    sql = "INSERT INTO MAGICIVA ( codiva, importe, impuesto, codventa) VALUES (  " & detalleMIVA.Rows(i).Item("Codigo") & ", " & importe & ", " & impuesto & ", " & Codigo_Ventas & ")"
                End If

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function


    Public Function DsIva(ByVal cod_empresa As Long) As DataSet
        'rutina para obtener los datos para la tabla de detalle de porcentajes de ivas 
        cnn2 = New SqlConnection
        cnn2 = ser2.Abrir
        da = New SqlDataAdapter

        da = New SqlDataAdapter("SELECT PORCENTAJEIVA, COHEFICIENTE, 0.00 as IMPORTE FROM IVA WHERE CODEMPRESA = " & cod_empresa & "", cnn2)

        Try
            ds = New DataSet
            da.Fill(ds)
        Finally
            ser2.Cerrar(cnn2)
        End Try

        Return ds
    End Function

    Public Function DsDescuento(ByVal cod_empresa As Long) As DataSet
        'rutina para obtener los datos para la tabla de detalle de porcentajes de descuentos
        cnn2 = New SqlConnection
        cnn2 = ser2.Abrir
        da = New SqlDataAdapter

        da = New SqlDataAdapter("SELECT PORCENTAJEDESCUENTO, 0.00 as IMPORTE FROM DESCUENTOPRODUCTO WHERE CODEMPRESA = " & cod_empresa & "", cnn2)

        Try
            ds = New DataSet
            da.Fill(ds)
        Finally
            ser2.Cerrar(cnn2)
        End Try

        Return ds
    End Function

    Public Function InsertarAuditoria(ByVal codventa As Long, ByVal codusuario As Long, ByVal accion As Long) As Boolean
        ser = New BD.ABD
        cnn = New SqlConnection
        cmd = New SqlCommand
        cnn = ser.Abrir

        Dim tran As SqlTransaction
        tran = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarAuditoria")
        cmd.Connection = cnn
        cmd.Transaction = tran


        Try
            Dim prm1, valueCodigo, valueUsuarioEliminacion, valueAccion As SqlParameter

            cmd.CommandText = "paVentasEli"
            cmd.CommandType = CommandType.StoredProcedure

            valueCodigo = cmd.Parameters.Add("RetValor", SqlDbType.Int)
            valueCodigo.Direction = ParameterDirection.ReturnValue

            prm1 = cmd.Parameters.Add("@CODIGO", SqlDbType.Int)
            prm1.Direction = ParameterDirection.Input

            valueUsuarioEliminacion = cmd.Parameters.Add("@USUARIOELIMINACION", SqlDbType.Int)
            valueUsuarioEliminacion.Direction = ParameterDirection.Input

            valueAccion = cmd.Parameters.Add("@ACCION", SqlDbType.Int)
            valueAccion.Direction = ParameterDirection.Input

            prm1.Value = codventa
            valueUsuarioEliminacion.Value = codusuario
            valueAccion.Value = accion

            Try
                cmd.ExecuteNonQuery()

                If (valueCodigo.Value = 0) Then
                    tran.Commit()
                    Return True
                End If

                If (valueCodigo.Value = 10) Then
                    Return False
                End If

            Catch ex As Exception
                MsgBox(ex.ToString)
                Return False
            End Try

        Catch ex As Exception
            Try
                tran.Rollback("InsertarAuditoria")
            Catch ex2 As SqlException
                If tran.Connection IsNot Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            cnn.Close()
        End Try

    End Function

#Region "RecorrerDetalle"
    Public Function DsRecorrerDetalle(ByVal codigo As Long, Optional ByVal tipo As Integer = 0) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()

        sql = ""
        If tipo = 0 Then
            sql = "SELECT V.CODVENTA, V.CODPRODUCTO, V.CANTIDADVENTA AS CANTIDAD, ISNULL(V.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " & _
                "V.PRECIOVENTABRUTO, V.PRECIOVENTANETO, V.PRECIOVENTALISTA, " & _
                "V.COSTOULTIMO, V.IVA, V.[DESC], V.PORCENCOMI, " & _
                "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
                "VE.CODMONEDA, P.CODIVA, I.COHEFICIENTE, V.CODSUCURSAL AS CODSUCURSAL, ISNULL(CL.CLIENTEEXENTO,0) AS CLIENTEEXENTO " & _
                "FROM VENTASDETALLE V INNER JOIN PRODUCTOS P ON V.CODPRODUCTO = P.CODPRODUCTO INNER JOIN IVA I ON P.CODIVA = I.CODIVA INNER JOIN VENTAS VE ON V.CODVENTA = VE.CODVENTA " & _
                "INNER JOIN CLIENTES CL ON VE.CODCLIENTE = CL.CODCLIENTE " & _
                "WHERE V.CODVENTA = " & codigo & " " & _
                "ORDER BY V.LINEANUMERO"
        Else
            sql = "SELECT PRE.CODPRESUPUESTO, PRE.CODPRODUCTO, PRE.CANTIDAD AS CANTIDAD, " & _
                "0 AS COSTOPROMEDIO, PRE.PRECIOVENTABRUTO, PRE.PRECIOVENTANETO, PRE.PRECIOVENTALISTA, PRE.COSTOULTIMO, " & _
                "PRE.IVA, PRE.DESCUENTO AS 'DESC', PRE.PORCENCOMI, PREV.CODMONEDA AS MONEDAPRESUPUESTO, PREV.COTIZACION1 AS COTIZACION, " & _
                "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA, I.COHEFICIENTE, " & _
                "ISNULL(CL.CLIENTEEXENTO,0) AS CLIENTEEXENTO " & _
                "FROM PRESUPUESTOVENTASDETALLE PRE INNER JOIN PRODUCTOS P ON PRE.CODPRODUCTO = P.CODPRODUCTO " & _
                "INNER JOIN IVA I ON P.CODIVA = I.CODIVA INNER JOIN PRESUPUESTOVENTAS PREV ON PRE.CODPRESUPUESTO = PREV.CODPRESUPUESTO " & _
                "INNER JOIN CLIENTES CL ON PREV.CODCLIENTE = CL.CODCLIENTE " & _
                "WHERE PRE.CODPRESUPUESTO = " & codigo & " ORDER BY PRE.LINEANUMERO"


        End If
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    Public Function DsRecorrerCuotas(ByVal codigo_venta As Long) As DataTable
        Dim dtCobranza As New DataTable("COBRANZA")
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT F.CODVENTA, F.CODNUMEROCUOTA AS CUOTA, F.IMPORTECUOTA AS IMPORTE, " & _
            "F.FECHAVCTO AS VENCIMIENTO, F.FECGRA " & _
            "FROM FACTURACOBRAR F " & _
            "WHERE F.CODVENTA = " & codigo_venta & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCobranza)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCobranza
    End Function

    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()

        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, PORCENTAJEDESCUENTO, COSTOANTERIOR, " & _
            "ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA, I.COHEFICIENTE " & _
            "FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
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
#End Region

End Class
