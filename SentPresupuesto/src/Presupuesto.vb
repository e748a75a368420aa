' Stores, reads, deletes and cancels sales quotes. Each quote is kept as a header row in
' PRESUPUESTOVENTAS plus numbered detail rows in PRESUPUESTOVENTASDETALLE, and the class also
' offers the product, price, stock and priority lookups used while building one. Every method
' opens the one shared connection through ser.Abrir and closes it through ser.Cerrar in its
' Finally block. All methods reuse one SqlCommand, one adapter and the sql string field, so calls
' on one instance must run one after another. The three writing methods work inside a named
' ReadCommitted transaction and hand that same command to auditoria.InsertarMovimiento before
' committing.
Imports System.Data.SqlClient
Public Class Presupuesto
#Region "Declaracion_de_Varibles"

    ''' <summary>
    ''' Used only to turn codes into description text, through Descripcion_Tabla, for the audit
    ''' records.
    ''' </summary>
    Dim funcion As New Global.Funcion.Funcion

    Dim auditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' Each method calls its Abrir on sqlc before any work and its Cerrar in the Finally block.
    ''' </summary>
    Dim ser As New BD.ABD

    ''' <summary>
    ''' One connection and one command serve every method; each method sets cmd.Connection and
    ''' cmd.CommandText again before it runs anything.
    ''' </summary>
    Dim sqlc As New SqlConnection

    Dim cmd As New SqlCommand

    ''' <summary>
    ''' Holds the transaction for Insertar only; Eliminar and anular declare their own local
    ''' transaction with the same name.
    ''' </summary>
    Dim myTrans As SqlTransaction


    Dim sql As String

    '    =====================================
    '    Declaramos variables dataReader
    '    =====================================

    Dim dr As SqlDataReader

    '   =========================================
    '   Declaramos variables DataAdapter
    '   =========================================
    Dim da As SqlDataAdapter

    '   =========================================
    '   Declaramos variables DataTable
    '   =========================================
    Dim dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' Each read method clears its own table here, refills it and returns this same instance, so a
    ''' table returned earlier is emptied by the next call to that method.
    ''' </summary>
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtPrioridad As New DataTable("PRIORIDAD")
    Dim dtPrecio As New DataTable("PRECIO")


    Dim dtFormaCobro As New DataTable("FORMACOBRO")

    Dim dtCheque As New DataTable("CHEQUE")
    Dim dtTarjeta As New DataTable("TARJETA")


    Dim dtNotaCredito As New DataTable("NOTACREDITO")
    Dim dt As New DataTable

    Dim costo_promedio As String

#End Region

#Region "Metodos de Insercion - Eliminar"

    ''' <summary>
    ''' Returns the new CODPRESUPUESTO, or 0 after any failure. Every row of detalles must have the
    ''' columns Cantidad, precioVentaBruto, precioVentaNeto, precioVentaLista, CostoPromedio,
    ''' UltimoCosto, PorIva, PorDesc, PorcenComi, CODPRODUCTO and CODMONEDAPRODUCTO, with numbers
    ''' written as text in comma-decimal form.
    ''' </summary>
    Public Function Insertar(ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
                            ByVal codSucursal As Integer, ByVal numsucursal As String, ByVal codCliente As Long, ByVal codComprobante As Integer, ByVal numPresupuesto As String, _
                            ByVal fechaPresupuesto As Date, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal total_exenta As String, _
                            ByVal total_gravada As String, ByVal total_iva As String, ByVal total_descuento As String, ByVal porcendescuento As String, ByVal codvendedor As Integer, _
                            ByVal estado As Integer, ByVal tipoPresupuesto As String, ByVal detalles As DataTable, ByVal modalidad As String, ByVal DirEnvio As String, _
                            ByVal codigo_ip As String, ByVal codLista As Long) As Long


        Dim cod_Presupuesto As Long
        Dim importes As String
        Dim numerocomp As String
        ser.Abrir(sqlc)
        ' The transaction is named so that the Rollback in the Catch block can refer to it by the
        ' same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarPresupuestos")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans


        Try

            ' The batch picks two values on the server. @CODIGO is the highest CODPRESUPUESTO plus
            ' one, which gives 1 on an empty table. The visible number starts at DETPC.ULTIMO+1
            ' for this company, branch, IP and comprobante type, or at 1 if no such row exists,
            ' and the WHILE loop steps it up past numbers already used by that type and branch.
            ' For example, ULTIMO = 41 with 42 and 43 taken gives 44. The UPDATE then stores the
            ' chosen number back as ULTIMO, and it changes nothing when no matching DETPC row
            ' exists.
            sql = ""


            'insertamos primero la cabecera de presupuestos, si se inserta correctamente insertamos el detalle, sino cancelamos la transaccion
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, " & _
                  "@CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODPRESUPUESTO), 0) + 1 FROM PRESUPUESTOVENTAS) " & _
                  "SET @CONDICION = 10 " & _
                  "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & codEmpresa & " AND D.CODSUCURSAL = " & codSucursal & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & _
                  "WHILE @CONDICION = 10 " & _
                     vbTab & "BEGIN " & _
                     vbTab & vbTab & "SELECT @EXISTE=ISNULL(MAX(CODPRESUPUESTO), 0) FROM PRESUPUESTOVENTAS " & _
                       "       WHERE NUMPRESUPUESTO = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & " AND CODSUCURSAL = " & codSucursal & " " & _
                     vbTab & vbTab & "IF @EXISTE = 0 " & _
                        vbTab & vbTab & vbTab & "BEGIN " & _
                        vbTab & vbTab & vbTab & vbTab & "SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                        vbTab & vbTab & vbTab & vbTab & "SET @CONDICION=20 " & _
                        vbTab & vbTab & vbTab & "END " & _
                     vbTab & vbTab & "ELSE " & _
                        vbTab & vbTab & vbTab & "BEGIN " & _
                        vbTab & vbTab & vbTab & vbTab & "SET @NUMORDEN=@NUMORDEN + 1 " & _
                        vbTab & vbTab & vbTab & "END " & _
                     vbTab & vbTab & "END " & _
                  "INSERT INTO PRESUPUESTOVENTAS(CODPRESUPUESTO, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & vbCrLf & _
                  "CODCLIENTE, CODCOMPROBANTE, NUMPRESUPUESTO, FECHAPRESUPUESTO, PORCENTAJEDESCUENTO, CODVENDEDOR, TIPOVENTA, " & vbCrLf & _
                  "COTIZACION1, COTIZACION2, MODALIDADPAGO, " & vbCrLf & _
                  "TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALDESCUENTO, ESTADO, FECGRA, DIRENVIO, CODLISTA) " & vbCrLf & _
                  "VALUES (@CODIGO," & codMoneda & ", " & codUsuario & ", " & vbCrLf & _
                  "" & codEmpresa & ", " & codSucursal & ", " & codCliente & ", " & vbCrLf & _
                  "" & codComprobante & ", @NUMEROCOMPROBANTE, @FECHAPRESUPUESTO, " & vbCrLf & _
                  "@PORCENDESCUENTO, " & codvendedor & ", @TIPOPRESUPUESTO, " & vbCrLf & _
                  "@COTIZACION1, @COTIZACION2, @MODALIDAD, " & vbCrLf & _
                  "@TOTALEXENTA, @TOTALGRAVADA, @TOTALIVA, " & vbCrLf & _
                  "@TOTALDESCUENTO, " & estado & ", GETDATE(), @DIRENVIO, " & codLista & ") " & vbCrLf & _
                  "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
                  "WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "AND CODSUCURSAL = " & codSucursal & " AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
                  "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Any string argument that is Nothing is bound as an empty string, so every parameter
            ' named in the batch gets a value.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@FECHAPRESUPUESTO", fechaPresupuesto)
            cmd.Parameters.AddWithValue("@MODALIDAD", If(modalidad, ""))
            cmd.Parameters.AddWithValue("@DIRENVIO", If(DirEnvio, ""))
            cmd.Parameters.AddWithValue("@PORCENDESCUENTO", If(porcendescuento, ""))
            cmd.Parameters.AddWithValue("@TIPOPRESUPUESTO", If(tipoPresupuesto, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            cmd.Parameters.AddWithValue("@TOTALEXENTA", If(total_exenta, ""))
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", If(total_gravada, ""))
            cmd.Parameters.AddWithValue("@TOTALIVA", If(total_iva, ""))
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", If(total_descuento, ""))
            ' The reader carries the one row produced by the batch's final SELECT, with the new
            ' code and its number.
            dr = cmd.ExecuteReader

            If dr.HasRows Then

                dr.Read()

                ' When no row comes back, cod_Presupuesto stays 0 and numerocomp stays Nothing for
                ' the steps below.
                cod_Presupuesto = dr.Item("CODIGO")

                numerocomp = dr.Item("NUMERO")

                dr.Close()

            End If
            cmd.Parameters.Clear()


            '   guardamos el detalle del presupuesto

            Dim costo_pp As String
            Dim precioventaneto As String
            Dim precioventabruto As String
            Dim precioventalista As String
            Dim iva As String
            Dim cantidad As String
            Dim cantt As Integer

            Dim porcen_comision As String
            Dim porcenta_Desc As String

            ' Each detail row becomes one insert, numbered by its zero-based position in detalles.
            For cantt = 0 To detalles.Rows.Count - 1

                ' Quantities and amounts come in with dots as thousands separators and a comma as
                ' the decimal mark. Removing the dots and then turning the comma into a dot gives
                ' text SQL Server can convert: "1.234,50" becomes "1234,50" and then "1234.50".
                cantidad = detalles.Rows(cantt).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                precioventabruto = detalles.Rows(cantt).Item("precioVentaBruto")
                precioventabruto = precioventabruto.Replace(".", "")
                precioventabruto = precioventabruto.Replace(",", ".")

                precioventaneto = detalles.Rows(cantt).Item("precioVentaNeto")
                precioventaneto = precioventaneto.Replace(".", "")
                precioventaneto = precioventaneto.Replace(",", ".")

                precioventalista = detalles.Rows(cantt).Item("precioVentaLista")
                precioventalista = precioventalista.Replace(".", "")
                precioventalista = precioventalista.Replace(",", ".")


                costo_pp = detalles.Rows(cantt).Item("CostoPromedio")
                costo_pp = costo_pp.Replace(".", "")
                costo_pp = costo_pp.Replace(",", ".")

                Dim costo_pu As String
                costo_pu = detalles.Rows(cantt).Item("UltimoCosto")
                costo_pu = costo_pu.Replace(".", "")
                costo_pu = costo_pu.Replace(",", ".")

                iva = detalles.Rows(cantt).Item("PorIva")
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")

                porcenta_Desc = detalles.Rows(cantt).Item("PorDesc")
                porcenta_Desc = porcenta_Desc.Replace(".", "")
                porcenta_Desc = porcenta_Desc.Replace(",", ".")

                porcen_comision = detalles.Rows(cantt).Item("PorcenComi")
                porcen_comision = porcen_comision.Replace(".", "")
                porcen_comision = porcen_comision.Replace(",", ".")

                ' LINEANUMERO gets the loop index, so the first row is 0. DsRecorrerDetalle sorts
                ' by this column, which returns the lines in the order they had in detalles.
                sql = "INSERT INTO PRESUPUESTOVENTASDETALLE(CODPRODUCTO, CODPRESUPUESTO, CODMONEDA, CANTIDAD, " & _
                      "PRECIOVENTABRUTO, PRECIOVENTANETO, PRECIOVENTALISTA, COSTOULTIMO, " & _
                      "IVA, DESCUENTO, PORCENCOMI, LINEANUMERO) " & _
                      "VALUES (@CODPRODUCTO, " & cod_Presupuesto & ", @CODMONEDAPRODUCTO, " & _
                      "@CANTIDAD, @PRECIOVENTABRUTO, @PRECIOVENTANETO, " & _
                      "@PRECIOVENTALISTA, @COSTOULTIMO, @IVA, @DESCUENTO, @PORCENCOMI, " & cantt & ")" & vbCrLf

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' Product and currency codes are bound exactly as stored in the row, without the
                ' separator handling used for the amounts.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(cantt).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CODMONEDAPRODUCTO", detalles.Rows(cantt).Item("CODMONEDAPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@PRECIOVENTABRUTO", precioventabruto)
                cmd.Parameters.AddWithValue("@PRECIOVENTANETO", precioventaneto)
                cmd.Parameters.AddWithValue("@PRECIOVENTALISTA", precioventalista)
                cmd.Parameters.AddWithValue("@COSTOULTIMO", costo_pu)
                cmd.Parameters.AddWithValue("@IVA", iva)
                cmd.Parameters.AddWithValue("@DESCUENTO", porcenta_Desc)
                cmd.Parameters.AddWithValue("@PORCENCOMI", porcen_comision)
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' The audit record receives the number the batch chose and the count of detail rows.
            ' The shared command it receives is still bound to myTrans, so this call happens
            ' before the commit.
            auditoria.InsertarMovimiento("Presupuestos", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ", numerocomp, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fechaPresupuesto, Now.ToShortDateString, "CLIENTE : " & funcion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", codCliente, codEmpresa), importes, detalles.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)


            'Si todo va bien hacemos commit, sino cancelamos la transaccion
            myTrans.Commit()
        Catch ex As Exception
            ' A failure in the header, the details or the audit step shows the exception text and
            ' rolls back the whole transaction, so none of that quote's rows remain.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarPresupuestos")

            Catch rollBackEx As SqlException
                ' This catch block will handle any errors that may have occurred
                ' on the server that would cause the rollback to fail, such as
                ' a closed connection.

                If Not myTrans.Connection Is Nothing Then
                    ' Both the path where the rollback fails and the normal rollback path end with
                    ' the result 0.
                    Return 0
                End If
            End Try
            Return 0

        Finally
            'cerramos la coneccion
            ser.Cerrar(sqlc)
        End Try

        ' Reached only after the commit succeeds; the connection was already closed in Finally.
        Return cod_Presupuesto

    End Function

    ''' <summary>
    ''' Removes a quote and all its lines inside one transaction and logs the removal. Returns True
    ''' after the commit and False after any error. The descriptive arguments are used only for the
    ''' audit text.
    ''' </summary>
    Public Function Eliminar(ByVal cod_Presupuesto As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal codempresa As Long, ByVal codmoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal numero As String, ByVal codcomprobante As Long, ByVal codusuario As Long, ByVal fecha As String, ByVal importes As String, ByVal codcliente As Long) As Boolean

        ser.Abrir(sqlc)
        ' A local transaction hides the myTrans field here, so Insertar's transaction field is
        ' left alone.
        Dim myTrans As SqlTransaction = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPresupuestos")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try


            sql = ""


            sql = ""
            ' Detail lines are deleted before the header, so a detail row never points to a header
            ' that has already gone.
            sql = "DELETE FROM PRESUPUESTOVENTASDETALLE WHERE CODPRESUPUESTO = " & cod_Presupuesto & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRESUPUESTOVENTAS WHERE CODPRESUPUESTO = " & cod_Presupuesto & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            ' The line count sent to the audit comes from the caller's detalles table, not from
            ' the rows the DELETE removed.
            auditoria.InsertarMovimiento("Presupuestos", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codempresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & "  ", numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "CLIENTE : " & funcion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", codcliente, codempresa), importes, detalles.Rows.Count, 0, 0, 1, codusuario, codempresa, cmd)


            myTrans.Commit()

            ' The value is returned from inside Try, and Finally still closes the connection
            ' afterwards.
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarPresupuestos")
            Catch rollBackEx As SqlException

                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If

            End Try

            ' The result is False whether the rollback worked or failed.
            Return False

        Finally
            'cerramos la coneccion
            ser.Cerrar(sqlc)

        End Try

        Return True
    End Function

#End Region

#Region "Metodos de Llenado de DataReader"

    ''' <summary>
    ''' Returns every quotation code of the company. An error is shown, and the table may come
    ''' back empty or partly filled.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The only filter is the company, and with no ORDER BY the codes come back in whatever
        ' order the server returns them.
        sql = "SELECT CODPRESUPUESTO AS CODPRESUPUESTO FROM PRESUPUESTOVENTAS " & _
            "WHERE CODEMPRESA = " & codigo_empresa & " "

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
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
    ''' Fills one row per matching quote header, with the code and description of each related
    ''' record, for showing a stored quote.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable

        ser.Abrir(sqlc)

        dtDescripcion.Rows.Clear()
        sql = ""

        ' Date style 103 returns the date as dd/mm/yyyy text. Because the client, currency,
        ' seller, branch, comprobante type and user are inner joins, a quote missing any of those
        ' rows returns nothing. The price list is an outer join, so a quote without one gets
        ' CODLISTA 0 and empty list strings.
        sql = "SELECT PR.CODPRESUPUESTO, PR.CODCLIENTE, PR.CODMONEDA, PR.CODCOMPROBANTE, " & _
                "PR.CODSUCURSAL, CONVERT(VARCHAR(10), PR.FECHAPRESUPUESTO, 103) AS FECHAPRESUPUESTO, " & _
                "PR.TOTALEXENTA, PR.TOTALGRAVADA, PR.TOTALIVA, PR.TOTALDESCUENTO, PR.COTIZACION1, PR.COTIZACION2, " & _
                "PR.NUMPRESUPUESTO, PR.FECGRA, PR.TIPOVENTA, PR.MODALIDADPAGO, PR.CODVENDEDOR, RTRIM(VD.NUMVENDEDOR) AS NUMVENDEDOR, " & _
                "RTRIM(VD.DESVENDEDOR) AS DESVENDEDOR, RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, " & _
                "(RTRIM(C.APELLIDO)+', ' + RTRIM(C.NOMBRE)) AS NOMBRECLIENTE, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
                "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, PR.PORCENTAJEDESCUENTO, PR.ESTADO, ISNULL(RTRIM(PR.DIRENVIO), '') AS DIRENVIO, ISNULL(PR.CODLISTA,0) AS CODLISTA, ISNULL(RTRIM(TL.NUMLISTA),'') AS NUMLISTA, ISNULL(RTRIM(TL.DESLISTA),'') AS DESLISTA " & _
        "FROM PRESUPUESTOVENTAS PR INNER JOIN CLIENTES C ON PR.CODCLIENTE = C.CODCLIENTE " & _
                "INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA " & _
                "INNER JOIN VENDEDOR VD ON PR.CODVENDEDOR = VD.CODVENDEDOR " & _
                "INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " & _
                "INNER JOIN TIPOCOMPROBANTE TC ON PR.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                "INNER JOIN USUARIO US ON PR.CODUSUARIO = US.CODUSUARIO " & _
                "LEFT OUTER JOIN TIPOLISTA TL ON TL.CODLISTA = PR.CODLISTA " & _
                "WHERE PR.CODPRESUPUESTO = " & codigo_de_busqueda & " "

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
    ''' Returns the lines of one quote joined to product, IVA and client data, in the order they
    ''' were saved.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo_Presupuesto As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""
        ' COSTOPROMEDIO is always the constant 0 here. CLIENTEEXENTO comes from the quote's client
        ' and repeats on every line. A line whose product or IVA row is missing drops out because
        ' of the inner joins.
        sql = "SELECT PR.CODPRESUPUESTO, PR.CODPRODUCTO, PR.CANTIDAD AS CANTIDAD, " & _
                  "0 AS COSTOPROMEDIO, " & _
                   "PR.PRECIOVENTABRUTO, PR.PRECIOVENTANETO, PR.PRECIOVENTALISTA, " & _
                   "PR.COSTOULTIMO, PR.IVA, PR.DESCUENTO, PR.PORCENCOMI, " & _
                   "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
                   "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
                   "P.CODMONEDA, P.CODIVA, I.COHEFICIENTE, " & _
                   "CL.CLIENTEEXENTO FROM PRESUPUESTOVENTASDETALLE PR " & _
                   "INNER JOIN PRODUCTOS P ON PR.CODPRODUCTO = P.CODPRODUCTO INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
                   "INNER JOIN PRESUPUESTOVENTAS PV ON PR.CODPRESUPUESTO = PV.CODPRESUPUESTO " & _
                    "INNER JOIN CLIENTES CL ON PV.CODCLIENTE = CL.CODCLIENTE " & _
                   "WHERE PR.CODPRESUPUESTO = " & codigo_Presupuesto & " ORDER BY PR.LINEANUMERO"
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

    ''' <summary>
    ''' Because of the inner join with DESCUENTOPRODUCTO, a product without a matching discount row
    ''' returns nothing. A NULL COSTOPP comes back as 0, and an error is shown.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""

        ' PORCENTAJEIVA and COHEFICIENTE come from the IVA row the product points to.
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, " & _
            "PORCENTAJEDESCUENTO, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA, I.COHEFICIENTE " & _
            "FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
            "INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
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
    ''' Reads the rows marked ORDEN = 1 from any table that has CODEMPRESA and ORDEN columns. The
    ''' caller supplies the table and column names.
    ''' </summary>
    Public Function OrdenPrioridad(ByVal campo_Cod As String, ByVal campo_Num As String, ByVal campo_Des As String, ByVal nombre_tabla As String, ByVal valor_empresa As Long) As DataTable

        ser.Abrir(sqlc)
        dtPrioridad.Rows.Clear()
        sql = ""

        ' For example, the arguments "CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA" and 1 build
        ' SELECT CODMONEDA, RTRIM(NUMMONEDA) AS NUMMONEDA, RTRIM(DESMONEDA) AS DESMONEDA FROM
        ' MONEDA WHERE CODEMPRESA = 1 AND ORDEN = 1, so each trimmed column keeps its own name.
        sql = "SELECT " & campo_Cod & " , RTRIM(" & campo_Num & ") AS " & campo_Num & " , RTRIM(" & campo_Des & ") AS  " & campo_Des & "  FROM " & nombre_tabla & "  WHERE CODEMPRESA = " & valor_empresa & "  AND ORDEN = 1"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtPrioridad)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtPrioridad

    End Function

    ''' <summary>
    ''' Returns the product's PRECIO rows for the company, each with client type, priority, currency
    ''' and list codes. A NULL PRECIOVENTA comes back as 0.
    ''' </summary>
    Public Function ProductoPrecio(ByVal codigo_de_producto As Long, ByVal codigo_empresa As Long, ByVal codigo_sucursal As Long) As DataTable
        ser.Abrir(sqlc)
        dtPrecio.Rows.Clear()
        sql = ""

        If Not codigo_sucursal = 0 Then
            sql = "DECLARE @EMPRE NUMERIC(9), @SUCU NUMERIC(9) " & _
                "SET @EMPRE = " & codigo_empresa & " " & _
                "SET @SUCU = " & codigo_sucursal & " " & _
                "SELECT PR.CODPRODUCTO, PR.CODTIPOCLIENTE, " & _
                "PR.CODPRIORIDAD, PR.CODMONEDA, PR.CODLISTA, ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA " & _
                "FROM PRECIO PR " & _
                "WHERE PR.CODPRODUCTO = " & codigo_de_producto & " " & _
                "AND PR.CODEMPRESA = @EMPRE "
        Else
            ' This branch runs when the branch code is 0.
            sql = "SELECT PR.CODPRODUCTO, PR.CODTIPOCLIENTE, " & _
                "PR.CODPRIORIDAD, PR.CODMONEDA, PR.CODLISTA, ISNULL(PR.PRECIOVENTA,0) AS PRECIOVENTA " & _
                "FROM PRECIO PR " & _
                "WHERE PR.CODPRODUCTO = " & codigo_de_producto & " " & _
                "AND PR.CODEMPRESA = " & codigo_empresa & " "
        End If

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlDataAdapter(cmd)
            da.Fill(dtPrecio)


        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtPrecio
    End Function

    ''' <summary>
    ''' Returns the stock CANTIDAD of the product at the branch, taken from the first row read. It
    ''' returns 0 when there is no row and also when any error occurs.
    ''' </summary>
    Public Function ProductoSucursal(ByVal codigoProducto As Long, ByVal codigoSucursal As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""


        sql = "SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS " & _
             "WHERE PS.CODPRODUCTO = " & codigoProducto & " AND " & _
             "PS.CODSUCURSAL = " & codigoSucursal & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            If dr.HasRows Then
                dr.Read()
                ' Returning from inside Try still runs Finally, which closes the reader before the
                ' connection.
                Return dr.Item("CANTIDAD")
            Else
                Return 0
            End If

        Catch
            Return 0
        Finally
            ' dr can be Nothing here when ExecuteReader fails on the first call, so it is checked
            ' before Close.
            If Not dr Is Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Cancels a quote by changing its status, in a transaction, and logs the change. Returns True
    ''' after the commit and False after any error.
    ''' </summary>
    Public Function anular(ByVal cod_presupuesto As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal codcomprobante As Long, ByVal codempresa As Long, ByVal numero As String, ByVal codmoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fecha As String, ByVal clientes As String, ByVal importes As String, ByVal codusuario As Long) As Boolean
        ser.Abrir(sqlc)
        Dim myTrans As SqlTransaction = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "AnularPresupuesto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""

            ' Only ESTADO changes, to 1. The header and its lines stay in the database, so
            ' DsRecorrerDescripcion still finds the quote and shows ESTADO 1.
            sql = "UPDATE PRESUPUESTOVENTAS SET ESTADO = 1 WHERE CODPRESUPUESTO = " & cod_presupuesto & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Unlike Insertar and Eliminar, the client text is taken from the caller as given and
            ' not looked up by code.
            auditoria.InsertarMovimiento("Presupuesto", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codempresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & " ANULACIÓN DE PRESUPUESTOS. ", numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "ANULACIÓN DE PRESUPUESTO DEL CLIENTE : " & clientes, importes, detalles.Rows.Count, 0, 0, 1, codusuario, codempresa, cmd)
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("AnularPresupuesto")
            Catch rollBackEx As SqlException

                If Not myTrans.Connection Is Nothing Then
                    Return False

                End If

            End Try
            ' The result is False whether or not the rollback succeeded, and the connection is
            ' closed in Finally.
            Return False
        Finally
            ser.Cerrar(sqlc)

        End Try

        Return True
    End Function

#End Region

End Class
