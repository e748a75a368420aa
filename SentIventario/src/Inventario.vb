' Keeps inventory count documents in SQL Server and turns them into branch stock, product cost and
' adjustment records. Insertar, Modificar and eliminar follow one pattern. Each calls ser.Abrir,
' starts a named transaction, writes the header and INVENTARIODETALLE lines, hands cmd to the
' audit call and commits; on failure it rolls back and answers 0 or False. The Ds methods and
' ProductoDatos refill member DataTables for display. CierreInventarioGeneral and
' CierreInventarioParcial each run one large T-SQL batch that compares counted quantities with
' PRODUCTOSUCURSAL stock, records INVENTARIODIFERENCIA rows, rewrites stock and last cost and
' marks documents closed; the partial close then builds positive and negative AJUSTE documents
' from those differences. All methods share one connection, command, transaction and reader field,
' so calls on one instance must not overlap.
Imports System.Data.SqlClient

''' <summary>
''' Keeps no data between calls apart from the reused ADO.NET objects and the four cached tables
''' below; each public method calls ser.Abrir(sqlc) on entry and ser.Cerrar(sqlc) in its Finally
''' block.
''' </summary>
Public Class Inventario

#Region "Variables"
    ''' <summary>
    ''' Supplies the Descripcion_Tabla lookups used to build audit texts and, in the partial close,
    ''' the configured currency and its exchange rates.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    ''' <summary>
    ''' Records one audit movement at the end of each write or close; it is handed cmd, which at
    ''' that point is still bound to sqlc and myTrans.
    ''' </summary>
    Dim auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Its Abrir and Cerrar calls bracket every use of sqlc in this class.
    ''' </summary>
    Dim ser As New BD.ABD
    ''' <summary>
    ''' One command shared by every query in the class; CommandText, Parameters, Connection and
    ''' Transaction are overwritten step by step, so parameters left from an earlier statement stay
    ''' attached until Parameters.Clear is called.
    ''' </summary>
    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    ''' <summary>
    ''' Transaction of the write or close method currently running; each of those methods replaces
    ''' it with a new one.
    ''' </summary>
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Scratch text for the statement being built; every step overwrites it before use.
    ''' </summary>
    Dim sql As String
    ''' <summary>
    ''' Reader for batches that end in a SELECT; it has to be closed before cmd runs again on the
    ''' same connection.
    ''' </summary>
    Dim dr As SqlDataReader
    ''' <summary>
    ''' Adapter rebuilt around cmd by every method that fills a DataTable.
    ''' </summary>
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Text forms of quantity and costs after the separator conversion in the loops, which maps
    ''' "1.234,50" to "1234.50" for use in SQL; costopromedio and costo below hold the same
    ''' conversion.
    ''' </summary>
    Dim cantidad As String
    Dim costopromedio As String
    Dim costo As String


    ''' <summary>
    ''' Each Ds method and ProductoDatos clears its table, refills it and returns the same instance
    ''' every time, so a table a caller still holds is emptied and refilled by the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtProducto As New DataTable("PRODUCTO")
#End Region

#Region "Metodos"

#Region "Transacciones"

    ''' <summary>
    ''' Creates an inventory header and its lines in one transaction and returns the new
    ''' CODINVENTARIO, or 0 after a rollback. codSucursalPertenece, together with the IP, selects
    ''' the DETPC counter row, while codigoSucursal is the branch stored on the header.
    ''' </summary>
    Public Function Insertar(ByVal codSucursalPertenece As Long, ByVal codigoMoneda As Long, ByVal codigoUsuario As Long, ByVal codigoEmpresa As Long, ByVal codigoSucursal As Integer, ByVal codigoComprobante As Integer, ByVal numeroInventario As String, _
                             ByVal fechaInventario As String, ByVal estado As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal tipoInventario As Integer, _
                             ByVal detalles As DataTable, ByVal Ipmaquina As String) As Long

        ' BeginTransaction requires an open connection, so ser.Abrir must come first.
        ser.Abrir(sqlc)
        ' The name given here is the one the Catch passes to Rollback.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarInventario")
        cmd.Connection = sqlc
        ' Every command below, the audit call included, runs under this transaction, so a failure
        ' on any detail line also undoes the header and the DETPC update.
        cmd.Transaction = myTrans
        Dim codigo As Long, numero As String
        Try
            sql = ""
            ' In the first batch only these five values are sent as parameters; the numeric codes
            ' are concatenated into the text. If(x, "") sends an empty string in place of a null
            ' argument.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(Ipmaquina, ""))
            cmd.Parameters.AddWithValue("@ESTADO", If(estado, ""))
            cmd.Parameters.AddWithValue("@FECHAINV", If(fechaInventario, ""))
            cmd.Parameters.AddWithValue("@COT1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COT2", If(cotizacion2, ""))
            ' The batch sets CODINVENTARIO to MAX+1 (1 on an empty table). The document number
            ' starts at DETPC.ULTIMO + 1 for this company, branch, IP and comprobante, or 1
            ' without such a row, and steps up while a header with that NUMINVENTARIO and
            ' comprobante exists. Example: ULTIMO 41 with 42 and 43 already used gives 44. The
            ' batch then inserts the header, writes the chosen number back to DETPC.ULTIMO and
            ' selects CODIGO and NUMERO.
            sql = "DECLARE @EXISTE NUMERIC(18), @CONDICION INTEGER, @NUMEROCOMPROBANTE NUMERIC(18), @NUMORDEN INTEGER, @CODIGO AS NUMERIC(18) " & _
            "SET @CODIGO = (SELECT ISNULL(MAX(CODINVENTARIO), 0) + 1 FROM INVENTARIO) " & _
            "SET  @CONDICION = 10 " & _
            "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & codigoEmpresa & " AND D.CODSUCURSAL = " & codSucursalPertenece & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & codigoComprobante & "), 1) " & _
            "WHILE @CONDICION = 10 " & _
            "	BEGIN " & _
            "		SELECT @EXISTE=ISNULL(MAX(CODINVENTARIO),0) FROM INVENTARIO " & _
            "       WHERE NUMINVENTARIO = @NUMORDEN AND CODCOMPROBANTE = " & codigoComprobante & " " & _
            "		IF @EXISTE = 0 " & _
            "			BEGIN " & _
            "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
            "				SET @CONDICION=20 " & _
            "			END " & _
            "		ELSE " & _
            "			BEGIN " & _
            "				SET @NUMORDEN=@NUMORDEN + 1 " & _
            "			END " & _
            "		END " & _
            "INSERT INTO INVENTARIO(CODINVENTARIO, CODSUCURSAL, CODCOMPROBANTE, CODUSUARIO, CODEMPRESA, NUMINVENTARIO,ESTADO,TIPOINVENTARIO,FECHAINVENTARIO,COTIZACION1,COTIZACION2,CODMONEDA,FECGRA) " & _
            " VALUES (@CODIGO," & codigoSucursal & ", " & codigoComprobante & ", " & codigoUsuario & ", " & codigoEmpresa & ", @NUMEROCOMPROBANTE, @ESTADO," & tipoInventario & ",@FECHAINV, @COT1, @COT2," & codigoMoneda & ",GETDATE()) " & _
            "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE WHERE IP = @IP AND CODEMPRESA = " & codigoEmpresa & " AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codigoComprobante & " " & _
            "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql
            ' The batch's closing SELECT is its only result set, so a single Read yields both the
            ' key and the number.
            dr = cmd.ExecuteReader
            If dr.HasRows = True Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                numero = dr.Item("NUMERO")
                ' Closing here lets the detail inserts reuse cmd on the same connection; SqlClient
                ' rejects a new command while a reader is open unless multiple active result sets
                ' are enabled.
                dr.Close()
            End If

            sql = ""
            ' Lines are written in DataTable order. i becomes LINEANUMERO, starting at 0, and
            ' DsRecorrerDetalle later sorts by it.
            For i As Long = 0 To detalles.Rows.Count - 1
                ' Cantidad 
                cantidad = detalles.Rows(i)("Cantidad")
                ' Dots are dropped as thousands separators and the comma becomes the decimal
                ' point, so "1.250,5" turns into "1250.5". The cell text must therefore already
                ' use comma decimals, because "1250.5" would become "12505".
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                ' Costo Promedio 
                costopromedio = detalles.Rows(i)("CostoPromedio")
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")

                ' Ultimo Costo 
                costo = detalles.Rows(i)("UltimoCosto")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = "INSERT INTO INVENTARIODETALLE(CODPRODUCTO, CODINVENTARIO, CANTIDAD, " & _
                "COSTOPP, COSTOULTIMO, FECGRA, LINEANUMERO) " & _
                "VALUES (@CODPRODUCTO, @CODINVENTARIO, @CANTIDAD, @COSTOPP, @COSTOULTIMO, GETDATE(), @LINEANUMERO) "
                ' Cleared on every pass so each insert carries only its own six values and none of
                ' the header batch's parameters.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i)("CodProducto"))
                ' codigo is the header key read back from the first batch.
                cmd.Parameters.AddWithValue("@CODINVENTARIO", codigo)
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTOPP", costopromedio)
                cmd.Parameters.AddWithValue("@COSTOULTIMO", costo)
                cmd.Parameters.AddWithValue("@LINEANUMERO", i)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            Dim Comprobante As String
            ' Only tipoInventario 1 is labelled general; any other value is audited as partial.
            If tipoInventario = 1 Then
                Comprobante = "INVENTARIO GENERAL"
            Else
                Comprobante = "INVENTARIO PARCIAL"
            End If

            ' Cleared so the audit call receives cmd with no detail-line parameters left on it.
            cmd.Parameters.Clear()
            'Setear cabecera de la auditoria con los datos importados
            auditoria.InsertarMovimiento("Inventario", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codigoEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigoComprobante, codigoEmpresa) & "  - CARGA DE INVENTARIO " & Comprobante & " ", numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigoMoneda, codigoEmpresa), cotizacion1, cotizacion2, fechaInventario, Now.ToShortDateString, "CARGA DE INVENTARIO SOLAMENTE", "0", detalles.Rows.Count, 1, 0, 0, codigoUsuario, codigoEmpresa, cmd)
            ' The commit happens only after the audit call returns, so an exception from the audit
            ' also discards the inventory.
            myTrans.Commit()
            Return codigo
        Catch ex As Exception
            Try
                ' Rolling back by the transaction name undoes everything done since
                ' BeginTransaction.
                myTrans.Rollback("InsertarInventario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Runs on every exit path, including the Returns inside the Catch.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Replaces all lines of an existing inventory with the rows of detalles and returns
    ''' codInventario, or 0 after a rollback. The INVENTARIO header row is not updated; the header
    ''' arguments only feed the audit entry.
    ''' </summary>
    Public Function Modificar(ByVal codInventario As Long, ByVal codigoMoneda As Long, ByVal codigoUsuario As Long, ByVal codigoEmpresa As Long, ByVal codigoSucursal As Integer, ByVal codigoComprobante As Integer, ByVal numeroInventario As String, _
                           ByVal fechaInventario As String, ByVal estado As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal tipoInventario As Integer, _
                           ByVal detalles As DataTable, ByVal Ipmaquina As String) As Long

        ' Same order as Insertar: the connection is opened, then the named transaction is started
        ' and attached to cmd.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarInventario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Every old line is deleted first so the new rows fully replace them; an empty
            ' detalles leaves the inventory with no lines at all.
            sql = "DELETE FROM INVENTARIODETALLE WHERE CODINVENTARIO = " & codInventario & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' Same separator conversion and insert as in Insertar, with LINEANUMERO restarting at
            ' 0 so the saved order matches the rows passed in.
            For i As Long = 0 To detalles.Rows.Count - 1
                ' Cantidad 
                cantidad = detalles.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                ' Costo Promedio 
                costopromedio = detalles.Rows(i)("CostoPromedio")
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")

                ' Ultimo Costo 
                costo = detalles.Rows(i)("UltimoCosto")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = "INSERT INTO INVENTARIODETALLE(CODPRODUCTO, CODINVENTARIO, CANTIDAD, " & _
                "COSTOPP, COSTOULTIMO, FECGRA, LINEANUMERO) " & _
                "VALUES (@CODPRODUCTO, @CODINVENTARIO, @CANTIDAD, @COSTOPP, @COSTOULTIMO, GETDATE(), @LINEANUMERO) "
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(i)("CodProducto"))
                cmd.Parameters.AddWithValue("@CODINVENTARIO", codInventario)
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTOPP", costopromedio)
                cmd.Parameters.AddWithValue("@COSTOULTIMO", costo)
                cmd.Parameters.AddWithValue("@LINEANUMERO", i)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            ' Cleared so the audit call does not see the last line's parameters.
            cmd.Parameters.Clear()

            Dim Comprobante As String
            If tipoInventario = 1 Then
                Comprobante = "INVENTARIO GENERAL"
            Else
                Comprobante = "INVENTARIO PARCIAL"
            End If

            'Setear cabecera de la auditoria con los datos importados
            auditoria.InsertarMovimiento("Inventario", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codigoEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigoComprobante, codigoEmpresa) & "  - CARGA DE INVENTARIO " & Comprobante & " ", numeroInventario, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigoMoneda, codigoEmpresa), cotizacion1, cotizacion2, fechaInventario, Now.ToShortDateString, "CARGA DE INVENTARIO SOLAMENTE", "0", detalles.Rows.Count, 0, 1, 0, codigoUsuario, codigoEmpresa, cmd)
            ' Deletion and reinsertion of the lines become visible together only at this commit.
            myTrans.Commit()
            Return codInventario
        Catch ex As Exception
            Try
                ' On failure the delete is rolled back as well, so the previous lines remain.
                myTrans.Rollback("ModificarInventario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes an inventory and its lines and returns True, or False after a rollback. detalles is
    ''' used only for its row count in the audit entry, and the other arguments only shape the audit
    ''' text.
    ''' </summary>
    Public Function eliminar(ByVal codInventario As Long, ByVal codigoSucursal As Long, ByVal detalles As DataTable, ByVal tipoInventario As Integer, ByVal codigoEmpresa As Long, ByVal codigoUsuario As Long, ByVal codigoComprobante As Long, ByVal codigoMoneda As Long, ByVal numero As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fechaInventario As String) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarInventario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Lines are removed before the header so no INVENTARIODETALLE rows are left pointing
            ' at a deleted CODINVENTARIO.
            sql = "DELETE FROM INVENTARIODETALLE WHERE CODINVENTARIO = " & codInventario & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' A code with no header simply deletes nothing; the method still audits and returns
            ' True.
            sql = "DELETE FROM INVENTARIO WHERE CODINVENTARIO = " & codInventario & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Dim Comprobante As String
            If tipoInventario = 1 Then
                Comprobante = "INVENTARIO GENERAL"
            Else
                Comprobante = "INVENTARIO PARCIAL"
            End If
            ' The audit text says ELIMINAR, and the last of the three flags is set.
            auditoria.InsertarMovimiento("Inventario", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codigoEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigoComprobante, codigoEmpresa) & "  - ELIMINAR DE INVENTARIO " & Comprobante & " ", numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigoMoneda, codigoEmpresa), cotizacion1, cotizacion2, fechaInventario, Now.ToShortDateString, "ELIMINAR INVENTARIO ", "0", detalles.Rows.Count, 0, 0, 1, codigoUsuario, codigoEmpresa, cmd)
            ' Both deletes and the audit entry take effect together here.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarInventario")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "Datasets"

    ''' <summary>
    ''' Lists every CODINVENTARIO of one company in dtCodigo, in no guaranteed order. There is no
    ''' Catch, so a query error reaches the caller after Finally runs.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            sql = "SELECT CODINVENTARIO FROM INVENTARIO WHERE CODEMPRESA = " & codigo_empresa & ""
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' A new adapter wraps the shared cmd, so Fill runs whatever CommandText was just set.
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns one inventory header with its currency, branch and comprobante codes and
    ''' descriptions. Because of the inner joins, a missing currency, branch or comprobante yields
    ''' an empty table.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            ' Style 103 returns FECHAINVENTARIO as dd/mm/yyyy text, and RTRIM strips trailing
            ' blanks from the lookup codes and descriptions.
            sql = "SELECT V.CODINVENTARIO AS CODINVENTARIO, V.CODMONEDA AS CODMONEDA, V.CODCOMPROBANTE AS CODCOMPROBANTE, " & _
            "V.CODSUCURSAL AS CODSUCURSAL , CONVERT(VARCHAR(10),V.FECHAINVENTARIO,103) AS FECHAINVENTARIO, V.COTIZACION1 AS COTIZACION1, " & _
            "V.COTIZACION2 AS COTIZACION2, V.NUMINVENTARIO AS NUMINVENTARIO, V.TIPOINVENTARIO AS TIPOINVENTARIO, V.ESTADO AS ESTADO, " & _
            "RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
            "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE " & _
            "FROM INVENTARIO V, MONEDA M, SUCURSAL S, TIPOCOMPROBANTE TC WHERE V.CODINVENTARIO = " & codigo_de_busqueda & " AND V.CODMONEDA = M.CODMONEDA " & _
            "AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODSUCURSAL = S.CODSUCURSAL  "

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)

            ' Errors are not caught here, so they propagate after the connection is closed.
            da.Fill(dtDescripcion)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns the lines of one inventory joined to PRODUCTOS, ordered by LINEANUMERO so they come
    ''' back in the order they were saved; a line whose product row is missing is dropped by the
    ''' inner join.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigoInventario As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()

        ' A null COSTOPP comes back as 0 under the name COSTOPROMEDIO, and a null description as
        ' an empty string.
        sql = "SELECT I.CODINVENTARIO, I.CODPRODUCTO, I.CANTIDAD, " & _
        "ISNULL(I.COSTOPP,0) AS COSTOPROMEDIO, I.COSTOULTIMO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
        "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.CODIVA, P.CODLINEA AS CODLINEA " & _
        "FROM INVENTARIODETALLE I INNER JOIN PRODUCTOS P ON I.CODPRODUCTO = P.CODPRODUCTO " & _
        "WHERE I.CODINVENTARIO = " & codigoInventario & " " & _
        "ORDER BY LINEANUMERO"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' If Fill throws, the Catch below discards the error and the caller receives the
            ' cleared table.
            da.Fill(dtDetalle)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    ''' <summary>
    ''' Returns the description, currency and three cost fields of one product in dtProducto, with a
    ''' null COSTOPP reported as 0; as with the detail query, a failed query leaves the table empty.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP " & _
        "FROM PRODUCTOS " & _
        "WHERE CODPRODUCTO = " & codigoProducto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProducto
    End Function

#End Region

    ''' <summary>
    ''' Closes all open inventories of one type for a branch and returns the number of detail lines
    ''' applied, remapped below. It returns -1 after an exception, which is also shown in a message
    ''' box. The work is one T-SQL batch plus an audit entry, inside one transaction.
    ''' </summary>
    Public Function CierreInventarioGeneral(ByVal codigoUsuario As Long, ByVal codigoEmpresa As Long, ByVal codigoSucursal As Integer, _
                                            ByVal fecha As String, ByVal tipoInventario As Integer, ByVal ventasDia As Integer) As Long

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "CerrarInventario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            ' First phase of the batch: for each product in documents with ESTADO <> 1 of this
            ' type, branch and company, it sums the counted quantity across documents. It takes
            ' branch stock from PRODUCTOSUCURSAL (0 without a row) and a closing cost of COSTOPP,
            ' or ULTIMOCOSTO when COSTOPP is 0 or null, then inserts one INVENTARIODIFERENCIA row
            ' keyed MAX+1. Example: counts of 5 and 3 against stock 6 store 8 and 6.
            sql = ""
            ' @CONTADOR rises by 10 per difference row and only tells whether any were written. If
            ' some were and the type is 1, every PRODUCTOSUCURSAL row of the branch gets CANTIDAD
            ' and STOCKINICIAL 0 plus the close date, so the next phase can rebuild stock by
            ' addition.
            cmd.Parameters.Clear()
            ' @FECHA is the batch's only parameter and is cast to DATETIME, so the string has to
            ' be a date SQL Server can parse under the session's settings.
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            ' Second phase: @CONTADOR restarts and counts each line of ESTADO 0 documents of this
            ' type and branch. A missing PRODUCTOSUCURSAL row is created with the counted
            ' quantity. For type 1 the quantity is added, so several lines of a product sum after
            ' the reset. Otherwise CANTIDAD + ((CANTIDAD - @CANTIDAD) * -1) equals @CANTIDAD:
            ' stock 10, count 7 gives 10 + (3 * -1) = 7. STOCKINICIAL matches, since the update
            ' reads pre-update values, and with several lines the last wins.
            sql = " /*DECLARACION DE VARIABLES*/ " & vbCrLf & _
                    " DECLARE @CODPRODUCTO NUMERIC(18), " & vbCrLf & _
                    " @CANTIDADENCONTRADA NUMERIC(18,5), " & vbCrLf & _
                    " @CANTIDAD NUMERIC(18,5), " & vbCrLf & _
                    " @STOCKACTUAL NUMERIC(18,5), " & vbCrLf & _
                    " @COSTOULTIMO NUMERIC(18,5), " & vbCrLf & _
                    " @COSTOPPALCIERRE NUMERIC(18,5), " & vbCrLf & _
                    " @CODSUCURSAL NUMERIC(18), " & vbCrLf & _
                    " @CODIGO NUMERIC(18), " & vbCrLf & _
                    " @FECHACIERRE DATETIME, " & vbCrLf & _
                    " @TIPOINVENTARIO INTEGER, " & vbCrLf & _
                    " @CODUSUARIO NUMERIC(18), " & vbCrLf & _
                    " @CODEMPRESA NUMERIC(18), " & vbCrLf & _
                    " @CODINVENTARIO NUMERIC(18), " & vbCrLf & _
                    " @CONTADOR NUMERIC(18), " & vbCrLf & _
                    " @VENTASDIA NUMERIC(18) " & vbCrLf & _
                    " /*SETEO DE VARIABLES*/ " & vbCrLf & _
                    " SET @CODEMPRESA = " & codigoEmpresa & " " & vbCrLf & _
                    " SET @CODSUCURSAL = " & codigoSucursal & " " & vbCrLf & _
                    " SET @CODUSUARIO = " & codigoUsuario & " " & vbCrLf & _
                    " SET @FECHACIERRE = CAST(@FECHA AS DATETIME) " & vbCrLf & _
                    " SET @TIPOINVENTARIO =  " & tipoInventario & " " & vbCrLf & _
                    " SET @CONTADOR = 0 " & vbCrLf & _
                    " SET @VENTASDIA = " & ventasDia & " " & vbCrLf & _
                    "  /*CURSOR DE INVENTARIO*/ " & vbCrLf & _
                    " DECLARE CURSOR_DIFERENCIA_INVENTARIO CURSOR FOR " & vbCrLf & _
                    "       SELECT MAX(INVD.CODPRODUCTO) AS CODPRODUCTO, " & vbCrLf & _
                    "       SUM(INVD.CANTIDAD) AS CANTIDADENCONTRADA, " & vbCrLf & _
                    "       ISNULL(MAX(PS.CANTIDAD), 0) AS STOCKACTUAL, " & vbCrLf & _
                    "       ISNULL(MAX(P.ULTIMOCOSTO), 0) AS COSTOULTIMO, " & vbCrLf & _
                    "       CASE ISNULL(MAX(P.COSTOPP), 0) " & vbCrLf & _
                    "       WHEN 0 THEN MAX(P.ULTIMOCOSTO) " & vbCrLf & _
                    "       ELSE MAX(P.COSTOPP) END  AS COSTOPPALCIERRE " & vbCrLf & _
                    "       FROM INVENTARIO I INNER JOIN INVENTARIODETALLE INVD ON I.CODINVENTARIO = INVD.CODINVENTARIO " & vbCrLf & _
                    "       INNER JOIN PRODUCTOS P ON INVD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
                    "       LEFT OUTER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = I.CODSUCURSAL " & vbCrLf & _
                    "       WHERE I.ESTADO <> 1 " & vbCrLf & _
                    "       AND I.TIPOINVENTARIO = @TIPOINVENTARIO " & vbCrLf & _
                    "       AND I.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "       AND I.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
                    "       GROUP BY INVD.CODPRODUCTO " & vbCrLf & _
                    " OPEN CURSOR_DIFERENCIA_INVENTARIO " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_DIFERENCIA_INVENTARIO INTO @CODPRODUCTO, @CANTIDADENCONTRADA, @STOCKACTUAL, @COSTOULTIMO, @COSTOPPALCIERRE " & vbCrLf & _
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "       SET @CONTADOR = @CONTADOR + 10 " & vbCrLf & _
                    "       SET @CODIGO = (SELECT ISNULL(MAX(CODDIFERENCIA),0) + 1 FROM INVENTARIODIFERENCIA) " & vbCrLf & _
                    "       INSERT INTO INVENTARIODIFERENCIA(CODDIFERENCIA, CODSUCURSAL, CODPRODUCTO, FECHACIERRE, " & vbCrLf & _
                    "       CANTIDADENCONTRADA, STOCKACTUAL, COSTOPPALCIERRE, TIPOINVENTARIO, CODUSUARIO, CODEMPRESA,FECGRA) " & vbCrLf & _
                    "       VALUES(@CODIGO, @CODSUCURSAL, @CODPRODUCTO, @FECHACIERRE, " & vbCrLf & _
                    "       @CANTIDADENCONTRADA, @STOCKACTUAL, @COSTOPPALCIERRE, @TIPOINVENTARIO, @CODUSUARIO, @CODEMPRESA, GETDATE()) " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_DIFERENCIA_INVENTARIO INTO @CODPRODUCTO, @CANTIDADENCONTRADA, @STOCKACTUAL, @COSTOULTIMO, @COSTOPPALCIERRE " & vbCrLf & _
                    " END " & vbCrLf & _
                    " CLOSE CURSOR_DIFERENCIA_INVENTARIO " & vbCrLf & _
                    " DEALLOCATE CURSOR_DIFERENCIA_INVENTARIO " & vbCrLf & _
                    "  /*VERIFICA SI FUERON INSERTADOS REGISTROS EN LA TABLA INVENTARIODIFERENCIA*/ " & vbCrLf & _
                    " IF @CONTADOR > 0 AND @TIPOINVENTARIO = 1 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " /*ACTUALIZA PRODUCTOSUCURSAL DE TODOS LOS PRODUCTOS*/ " & vbCrLf & _
                    "       UPDATE PRODUCTOSUCURSAL SET CANTIDAD = 0, STOCKINICIAL = 0, ULTIMOINVENTARIO = @FECHACIERRE " & vbCrLf & _
                    "       WHERE CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    " END " & vbCrLf & _
                    " " & _
                    " SET @CONTADOR = 0 " & vbCrLf & _
                    " DECLARE CURSOR_INVENTARIO CURSOR FOR " & vbCrLf & _
                    "       SELECT I.CODINVENTARIO AS CODINVENTARIO, D.CODPRODUCTO AS CODPRODUCTO, " & vbCrLf & _
                    "       D.CANTIDAD AS CANTIDAD, D.COSTOULTIMO AS COSTO " & vbCrLf & _
                    "       FROM INVENTARIODETALLE D INNER JOIN INVENTARIO I ON D.CODINVENTARIO = I.CODINVENTARIO " & vbCrLf & _
                    "       WHERE I.ESTADO = 0 " & vbCrLf & _
                    "       AND I.TIPOINVENTARIO = @TIPOINVENTARIO " & vbCrLf & _
                    "       AND I.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    " OPEN CURSOR_INVENTARIO " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_INVENTARIO INTO @CODINVENTARIO, @CODPRODUCTO, @CANTIDAD, @COSTOULTIMO " & vbCrLf & _
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "       SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
                    "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & vbCrLf & _
                    "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & vbCrLf & _
                    "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @CANTIDAD, @CANTIDAD, @FECHACIERRE, GETDATE()) " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       ELSE " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           IF @TIPOINVENTARIO = 1 " & vbCrLf & _
                    "           BEGIN " & vbCrLf & _
                    "               UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD, " & vbCrLf & _
                    "               STOCKINICIAL = STOCKINICIAL + @CANTIDAD, " & vbCrLf & _
                    "               ULTIMOINVENTARIO = @FECHACIERRE, " & vbCrLf & _
                    "               FECGRA = GETDATE() " & vbCrLf & _
                    "               WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "           END " & vbCrLf & _
                    "           ELSE " & vbCrLf & _
                    "           BEGIN " & vbCrLf & _
                    "               UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + ((CANTIDAD - @CANTIDAD)* -1), " & vbCrLf & _
                    "               STOCKINICIAL = CANTIDAD + ((CANTIDAD - @CANTIDAD)* -1), " & vbCrLf & _
                    "               ULTIMOINVENTARIO = @FECHACIERRE , FECGRA = GETDATE() " & vbCrLf & _
                    "               WHERE CODSUCURSAL = @CODSUCURSAL AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf & _
                    "           END " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & vbCrLf & _
                    "       ULTIMOCOSTO = @COSTOULTIMO " & vbCrLf & _
                    "       WHERE CODPRODUCTO = @CODPRODUCTO " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_INVENTARIO INTO @CODINVENTARIO, @CODPRODUCTO, @CANTIDAD, @COSTOULTIMO " & vbCrLf & _
                    " END " & vbCrLf & _
                    " CLOSE CURSOR_INVENTARIO " & vbCrLf & _
                    " DEALLOCATE CURSOR_INVENTARIO " & vbCrLf & _
                    " /*ACTUALIZA EL ESTADO DE TODOS LOS COMPROBANTES DE INVENTARIO*/ " & vbCrLf & _
                    " UPDATE INVENTARIO SET ESTADO = 1 " & vbCrLf & _
                    " WHERE CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    " AND ESTADO = 0 " & vbCrLf & _
                    " AND TIPOINVENTARIO = @TIPOINVENTARIO " & vbCrLf & _
                    " IF @CONTADOR > 0 AND @VENTASDIA = 1 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "       DECLARE CURSOR_VENTA_INVENTARIO CURSOR FOR " & vbCrLf & _
                    "           SELECT VD.CODPRODUCTO AS CODPRODUCTO, SUM(VD.CANTIDADVENTA) AS CANTIDAD " & vbCrLf & _
                    "           FROM VENTASDETALLE VD " & vbCrLf & _
                    "           INNER JOIN VENTAS V ON V.CODVENTA = VD.CODVENTA " & vbCrLf & _
                    "           WHERE V.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "           AND V.FECHAVENTA = @FECHACIERRE " & vbCrLf & _
                    "           AND VD.CODPRODUCTO IN(SELECT ID.CODPRODUCTO " & vbCrLf & _
                    "           FROM INVENTARIODETALLE ID INNER JOIN INVENTARIO I ON I.CODINVENTARIO = ID.CODINVENTARIO" & _
                    "            AND I.FECHAINVENTARIO = @FECHACIERRE" & _
                    "            AND I.CODSUCURSAL = @CODSUCURSAL" & _
                    "            AND I.TIPOINVENTARIO = @TIPOINVENTARIO) " & vbCrLf & _
                    "       GROUP BY VD.CODPRODUCTO " & vbCrLf & _
                    "       ORDER BY CODPRODUCTO " & vbCrLf & _
                    "       OPEN CURSOR_VENTA_INVENTARIO " & vbCrLf & _
                    "       FETCH NEXT FROM CURSOR_VENTA_INVENTARIO INTO @CODPRODUCTO, @CANTIDAD " & vbCrLf & _
                    "       WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD  " & vbCrLf & _
                    "           WHERE CODPRODUCTO = @CODPRODUCTO " & vbCrLf & _
                    "           AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "           FETCH NEXT FROM CURSOR_VENTA_INVENTARIO INTO @CODPRODUCTO, @CANTIDAD " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       CLOSE CURSOR_VENTA_INVENTARIO " & vbCrLf & _
                    "       DEALLOCATE CURSOR_VENTA_INVENTARIO " & vbCrLf & _
                    " END " & vbCrLf & _
                    " SELECT @CONTADOR AS CONTADOR "

            ' Each line then moves ULTIMOCOSTO into COSTOANTERIOR and stores the line's cost.
            ' Next, the ESTADO 0 documents of the type and branch become ESTADO 1. If lines were
            ' applied and ventasDia is 1, the close-date sales of products counted in inventories
            ' of that date are subtracted; for example, a count of 8 with 2 sold leaves 6.
            cmd.CommandText = sql

            ' The closing SELECT returns @CONTADOR from the second phase, which is the number of
            ' detail lines applied.
            dr = cmd.ExecuteReader
            Dim cantidadRegistros As Long

            If dr.HasRows Then
                dr.Read()
                cantidadRegistros = dr.Item("CONTADOR")
                dr.Close()
            Else
                ' Without a row, the method returns 2 from inside the Try; Finally still closes
                ' the connection.
                Return 2
            End If

            cmd.Parameters.Clear()
            ' By now cmd carries no parameters, and the audit text has no document number,
            ' currency or rates.
            auditoria.InsertarMovimiento("Inventario", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codigoEmpresa), vbCrLf & "CIERRE DE INVENTARIO GENERAL ", "", "", "", "", fecha, Now.ToShortDateString, "", "0", 0, 1, 0, 0, codigoUsuario, codigoEmpresa, cmd)

            myTrans.Commit()
            ' The count is remapped before returning: 2 becomes 3 and 0 becomes 2. So 2 and 3
            ' lines both return 3, no lines returns 2 like the no-row path, and other counts such
            ' as 5 pass through unchanged.
            If cantidadRegistros = 2 Then cantidadRegistros = 3
            If cantidadRegistros = 0 Then cantidadRegistros = 2

            Return cantidadRegistros
        Catch ex As Exception
            ' The full exception text is shown to the user before the rollback, and -1 tells the
            ' caller the close failed.
            MsgBox(ex.ToString)
            ' Unlike in the write methods, an exception thrown by Rollback itself is not caught
            ' here and leaves the method.
            myTrans.Rollback("CerrarInventario")
            Return -1
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Closes the open inventories of one type, branch and date, then turns that date's unprocessed
    ''' differences into adjustment documents. It returns the remapped line count, 2 when the batch
    ''' yields no row, or -1 after an exception shown in a message box.
    ''' </summary>
    Public Function CierreInventarioParcial(ByVal codigoUsuario As Long, ByVal codigoEmpresa As Long, ByVal codigoSucursal As Integer, _
                                        ByVal fecha As String, ByVal tipoInventario As Integer, ByVal ventasDia As Integer) As Long

        ser.Abrir(sqlc)
        ' Uses the same transaction name as the general close, and the Catch passes that name to
        ' Rollback.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "CerrarInventario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Dim capECM As Long
        Dim Dt_Cotizacion As New DataTable
        Dim cotizacionMonedaUno As String
        Dim cotizacionMonedaDos As String

        Try
        ' capECM is read from CONFIGURACION through Validar_Tabla and becomes CODMONEDA of every
        ' adjustment header created below.
        capECM = funcion.Validar_Tabla("MONEDA1", "CONFIGURACION", "CODEMPRESA", codigoEmpresa, codigoEmpresa)
        ' Rates are looked up for today's date, not for fecha. Rows(0) throws when no rate row
        ' exists, and the Catch turns that into -1 after a rollback.
        Dt_Cotizacion = funcion.Moneda_Cotizacion(codigoEmpresa, capECM, Now.ToShortDateString).Tables("Table")

        ' Same separator conversion as the amounts, because both rates are concatenated straight
        ' into the AJUSTE insert and must reach SQL with a dot decimal.
        cotizacionMonedaUno = Dt_Cotizacion.Rows(0).Item("Cotizacion1venta")
        cotizacionMonedaUno = cotizacionMonedaUno.Replace(".", "")
        cotizacionMonedaUno = cotizacionMonedaUno.Replace(",", ".")

        cotizacionMonedaDos = Dt_Cotizacion.Rows(0).Item("Cotizacion2venta")
        cotizacionMonedaDos = cotizacionMonedaDos.Replace(".", "")
        cotizacionMonedaDos = cotizacionMonedaDos.Replace(",", ".")

            ' In the second phase, new PRODUCTOSUCURSAL rows get STOCKINICIAL 0, and updates leave
            ' STOCKINICIAL and ULTIMOINVENTARIO untouched. When the document currency differs from
            ' the product's, the line cost becomes ROUND(cost * COTIZACION1 / COTIZACION2, 2)
            ' before it is stored as ULTIMOCOSTO; for example, 100 with rates 5 and 2 gives
            ' 250.00.
            sql = ""
            ' Only documents of the close date are set to ESTADO 1, and the close date's sales are
            ' subtracted when ventasDia is 5 rather than 1.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            ' Compared with the general close, the first phase also requires FECHAINVENTARIO to
            ' equal the close date, and it takes COSTOULTIMO and COSTOPPALCIERRE as the largest
            ' values among the product's lines instead of from PRODUCTOS. Each
            ' INVENTARIODIFERENCIA row is written with ESTADO 0 and that last cost, which the
            ' adjustment query below reads. For type 1 only CANTIDAD is reset to 0.
            sql = " /*DECLARACION DE VARIABLES*/ " & vbCrLf & _
                    " DECLARE @CODPRODUCTO NUMERIC(18), " & vbCrLf & _
                    " @CANTIDADENCONTRADA NUMERIC(18,5), " & vbCrLf & _
                    " @CANTIDAD NUMERIC(18,5), " & vbCrLf & _
                    " @STOCKACTUAL NUMERIC(18,5), " & vbCrLf & _
                    " @COSTOULTIMO NUMERIC(18,5), " & vbCrLf & _
                    " @COSTOPPALCIERRE NUMERIC(18,5), " & vbCrLf & _
                    " @CODSUCURSAL NUMERIC(18), " & vbCrLf & _
                    " @CODIGO NUMERIC(18), " & vbCrLf & _
                    " @FECHACIERRE DATETIME, " & vbCrLf & _
                    " @TIPOINVENTARIO INTEGER, " & vbCrLf & _
                    " @CODUSUARIO NUMERIC(18), " & vbCrLf & _
                    " @CODEMPRESA NUMERIC(18), " & vbCrLf & _
                    " @CODINVENTARIO NUMERIC(18), " & vbCrLf & _
                    " @CONTADOR NUMERIC(18), " & vbCrLf & _
                    " @VENTASDIA NUMERIC(18), " & vbCrLf & _
                    " @CODMONEDA NUMERIC(9), @CODMONEDAPRODUCTO NUMERIC(9), " & vbCrLf & _
                    " @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf & _
                    " /*SETEO DE VARIABLES*/ " & vbCrLf & _
                    " SET @CODEMPRESA = " & codigoEmpresa & " " & vbCrLf & _
                    " SET @CODSUCURSAL = " & codigoSucursal & " " & vbCrLf & _
                    " SET @CODUSUARIO = " & codigoUsuario & " " & vbCrLf & _
                    " SET @FECHACIERRE = CAST(@FECHA AS DATETIME) " & vbCrLf & _
                    " SET @TIPOINVENTARIO =  " & tipoInventario & " " & vbCrLf & _
                    " SET @CONTADOR = 0 " & vbCrLf & _
                    " SET @VENTASDIA = " & ventasDia & " " & vbCrLf & _
                    "  /*CURSOR DE INVENTARIO*/ " & vbCrLf & _
                    " DECLARE CURSOR_DIFERENCIA_INVENTARIO CURSOR FOR " & vbCrLf & _
                    "       SELECT MAX(INVD.CODPRODUCTO) AS CODPRODUCTO, " & vbCrLf & _
                    "       SUM(INVD.CANTIDAD) AS CANTIDADENCONTRADA, " & vbCrLf & _
                    " /* ISNULL(DBO.FN_STOCK_SUCURSAL(MAX(I.CODSUCURSAL), INVD.CODPRODUCTO, MAX(I.FECHAINVENTARIO)), 0) AS STOCKACTUAL, */" & _
                    "       ISNULL(MAX(PS.CANTIDAD), 0) AS STOCKACTUAL, " & _
                    " " & vbCrLf & _
                    "       MAX(INVD.COSTOULTIMO)  AS COSTOULTIMO, " & vbCrLf & _
                    "       MAX(INVD.COSTOPP) AS COSTOPPALCIERRE " & vbCrLf & _
                    "       FROM INVENTARIO I INNER JOIN INVENTARIODETALLE INVD ON I.CODINVENTARIO = INVD.CODINVENTARIO " & vbCrLf & _
                    "       INNER JOIN PRODUCTOS P ON INVD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
                    "       LEFT OUTER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = I.CODSUCURSAL " & vbCrLf & _
                    "       WHERE I.ESTADO <> 1 " & vbCrLf & _
                    "       AND I.TIPOINVENTARIO = @TIPOINVENTARIO " & vbCrLf & _
                    "       AND I.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "       AND I.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
                    "       AND CAST(I.FECHAINVENTARIO AS DATETIME) =  @FECHACIERRE " & vbCrLf & _
                    "       GROUP BY INVD.CODPRODUCTO " & vbCrLf & _
                    " OPEN CURSOR_DIFERENCIA_INVENTARIO " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_DIFERENCIA_INVENTARIO INTO @CODPRODUCTO, @CANTIDADENCONTRADA, @STOCKACTUAL, @COSTOULTIMO, @COSTOPPALCIERRE " & vbCrLf & _
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "       SET @CONTADOR = @CONTADOR + 10 " & vbCrLf & _
                    "       SET @CODIGO = (SELECT ISNULL(MAX(CODDIFERENCIA),0) + 1 FROM INVENTARIODIFERENCIA) " & vbCrLf & _
                    "       INSERT INTO INVENTARIODIFERENCIA(CODDIFERENCIA, CODSUCURSAL, CODPRODUCTO, FECHACIERRE, " & vbCrLf & _
                    "       CANTIDADENCONTRADA, STOCKACTUAL, COSTOPPALCIERRE, TIPOINVENTARIO, CODUSUARIO, CODEMPRESA, FECGRA, COSTOULTIMO, ESTADO) " & vbCrLf & _
                    "       VALUES(@CODIGO, @CODSUCURSAL, @CODPRODUCTO, @FECHACIERRE, " & vbCrLf & _
                    "       @CANTIDADENCONTRADA, @STOCKACTUAL, @COSTOPPALCIERRE, @TIPOINVENTARIO, @CODUSUARIO, @CODEMPRESA, GETDATE(), @COSTOULTIMO,0) " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_DIFERENCIA_INVENTARIO INTO @CODPRODUCTO, @CANTIDADENCONTRADA, @STOCKACTUAL, @COSTOULTIMO, @COSTOPPALCIERRE " & vbCrLf & _
                    " END " & vbCrLf & _
                    " CLOSE CURSOR_DIFERENCIA_INVENTARIO " & vbCrLf & _
                    " DEALLOCATE CURSOR_DIFERENCIA_INVENTARIO " & vbCrLf & _
                    "  /*VERIFICA SI FUERON INSERTADOS REGISTROS EN LA TABLA INVENTARIODIFERENCIA*/ " & vbCrLf & _
                    " IF @CONTADOR > 0 AND @TIPOINVENTARIO = 1 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    " /*ACTUALIZA PRODUCTOSUCURSAL DE TODOS LOS PRODUCTOS*/ " & vbCrLf & _
                    "       UPDATE PRODUCTOSUCURSAL SET CANTIDAD = 0 " & vbCrLf & _
                    "       WHERE CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    " END " & vbCrLf & _
                    " " & _
                    " SET @CONTADOR = 0 " & vbCrLf & _
                    " DECLARE CURSOR_INVENTARIO CURSOR FOR " & vbCrLf & _
                    "       SELECT I.CODINVENTARIO AS CODINVENTARIO, D.CODPRODUCTO AS CODPRODUCTO, " & vbCrLf & _
                    "       D.CANTIDAD AS CANTIDAD, D.COSTOULTIMO AS COSTO, " & vbCrLf & _
                    "       P.CODMONEDA AS CODMONEDAPRODUCTO, I.CODMONEDA AS CODMONEDA, " & vbCrLf & _
                    "       I.COTIZACION1 AS COTIZACION1, I.COTIZACION2 AS COTIZACION2   " & vbCrLf & _
                    "       FROM INVENTARIODETALLE D " & vbCrLf & _
                    "       INNER JOIN INVENTARIO I ON D.CODINVENTARIO = I.CODINVENTARIO " & vbCrLf & _
                    "       INNER JOIN PRODUCTOS P ON D.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
                    "       WHERE I.ESTADO = 0 " & vbCrLf & _
                    "       AND I.TIPOINVENTARIO = @TIPOINVENTARIO " & vbCrLf & _
                    "       AND CAST(I.FECHAINVENTARIO AS DATETIME) =  @FECHACIERRE " & vbCrLf & _
                    "       AND I.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    " OPEN CURSOR_INVENTARIO " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_INVENTARIO INTO @CODINVENTARIO, @CODPRODUCTO, @CANTIDAD, @COSTOULTIMO, @CODMONEDAPRODUCTO, @CODMONEDA, @COTIZACION1, @COTIZACION2 " & vbCrLf & _
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "       SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
                    "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & vbCrLf & _
                    "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & vbCrLf & _
                    "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @CANTIDAD, 0, @FECHACIERRE, GETDATE()) " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       ELSE " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           IF @TIPOINVENTARIO = 1 " & vbCrLf & _
                    "           BEGIN " & vbCrLf & _
                    "               UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD, " & vbCrLf & _
                    "               /*STOCKINICIAL = STOCKINICIAL + @CANTIDAD,*/ " & vbCrLf & _
                    "               FECGRA = GETDATE() " & vbCrLf & _
                    "               WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "           END " & vbCrLf & _
                    "           ELSE " & vbCrLf & _
                    "           BEGIN " & vbCrLf & _
                    "               UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + ((CANTIDAD - @CANTIDAD)* -1), " & vbCrLf & _
                    "               /*STOCKINICIAL = CANTIDAD + ((CANTIDAD - @CANTIDAD)* -1),*/" & vbCrLf & _
                    "               FECGRA = GETDATE() " & vbCrLf & _
                    "               WHERE CODSUCURSAL = @CODSUCURSAL AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf & _
                    "           END " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       IF @CODMONEDA <> @CODMONEDAPRODUCTO " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           SET @COSTOULTIMO = ROUND(@COSTOULTIMO * @COTIZACION1 / @COTIZACION2,2)  " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & vbCrLf & _
                    "       ULTIMOCOSTO = @COSTOULTIMO " & vbCrLf & _
                    "       WHERE CODPRODUCTO = @CODPRODUCTO " & vbCrLf & _
                    " FETCH NEXT FROM CURSOR_INVENTARIO INTO @CODINVENTARIO, @CODPRODUCTO, @CANTIDAD, @COSTOULTIMO, @CODMONEDAPRODUCTO, @CODMONEDA, @COTIZACION1, @COTIZACION2 " & vbCrLf & _
                    " END " & vbCrLf & _
                    " CLOSE CURSOR_INVENTARIO " & vbCrLf & _
                    " DEALLOCATE CURSOR_INVENTARIO " & vbCrLf & _
                    " /*ACTUALIZA EL ESTADO DE TODOS LOS COMPROBANTES DE INVENTARIO*/ " & vbCrLf & _
                    " UPDATE INVENTARIO SET ESTADO = 1 " & vbCrLf & _
                    " WHERE CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    " AND FECHAINVENTARIO = @FECHACIERRE " & _
                    " AND ESTADO = 0 " & vbCrLf & _
                    " AND TIPOINVENTARIO = @TIPOINVENTARIO " & vbCrLf & _
                    " IF @CONTADOR > 0 AND @VENTASDIA = 5 " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "       DECLARE CURSOR_VENTA_INVENTARIO CURSOR FOR " & vbCrLf & _
                    "           SELECT VD.CODPRODUCTO AS CODPRODUCTO, SUM(VD.CANTIDADVENTA) AS CANTIDAD " & vbCrLf & _
                    "           FROM VENTASDETALLE VD " & vbCrLf & _
                    "           INNER JOIN VENTAS V ON V.CODVENTA = VD.CODVENTA " & vbCrLf & _
                    "           WHERE V.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "           AND V.FECHAVENTA = @FECHACIERRE " & vbCrLf & _
                    "           AND VD.CODPRODUCTO IN(SELECT ID.CODPRODUCTO " & vbCrLf & _
                    "           FROM INVENTARIODETALLE ID INNER JOIN INVENTARIO I ON I.CODINVENTARIO = ID.CODINVENTARIO" & _
                    "            AND I.FECHAINVENTARIO = @FECHACIERRE" & _
                    "            AND I.CODSUCURSAL = @CODSUCURSAL" & _
                    "            AND I.TIPOINVENTARIO = @TIPOINVENTARIO) " & vbCrLf & _
                    "           GROUP BY VD.CODPRODUCTO " & vbCrLf & _
                    "           ORDER BY CODPRODUCTO " & vbCrLf & _
                    "       OPEN CURSOR_VENTA_INVENTARIO " & vbCrLf & _
                    "       FETCH NEXT FROM CURSOR_VENTA_INVENTARIO INTO @CODPRODUCTO, @CANTIDAD " & vbCrLf & _
                    "       WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD  " & vbCrLf & _
                    "           WHERE CODPRODUCTO = @CODPRODUCTO " & vbCrLf & _
                    "           AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "           FETCH NEXT FROM CURSOR_VENTA_INVENTARIO INTO @CODPRODUCTO, @CANTIDAD " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       CLOSE CURSOR_VENTA_INVENTARIO " & vbCrLf & _
                    "       DEALLOCATE CURSOR_VENTA_INVENTARIO " & vbCrLf & _
                    " END " & vbCrLf & _
                    " SELECT @CONTADOR AS CONTADOR "

            cmd.CommandText = sql

            ' As in the general close, the batch's closing SELECT returns the number of detail
            ' lines applied.
            dr = cmd.ExecuteReader
            Dim cantidadRegistros, codigoAjuste As Long
            Dim linea, ajCant, ajCantNegativo As Integer

            Dim dt As New DataTable

            If dr.HasRows Then
                dr.Read()
                cantidadRegistros = dr.Item("CONTADOR")
                ' The reader is closed before cmd is reused for the difference query on the same
                ' connection.
                dr.Close()

                dt.Rows.Clear()

                sql = ""
                ' Reads the close date's unprocessed differences (ESTADO 0) for this company and
                ' branch. Rows counted above stock get ORDEN 1 and DIFERENCIA counted minus stock;
                ' rows below get ORDEN 2 and stock minus counted, so DIFERENCIA is always
                ' positive, and equal rows are skipped. ORDER BY ORDEN puts all positive rows
                ' first. Example: counted 8 against stock 5 gives ORDEN 1 and DIFERENCIA 3.
                sql = "/*Ajuste Positivo*/ " &
                    "SELECT 1 AS ORDEN, C.CODSUCURSAL AS CODSUCURSAL, " &
                    "CONVERT(VARCHAR(10),C.FECHACIERRE,103) AS FECHACIERRE,  " &
                    "C.CODPRODUCTO AS CODPRODUCTO,  " &
                    "C.CANTIDADENCONTRADA AS CANTIDADENCONTRADA,  " &
                    "C.STOCKACTUAL AS STOCKACTUAL, C.CANTIDADENCONTRADA - C.STOCKACTUAL  AS DIFERENCIA, " &
                    "'AJUSTE + ' AS TIPO,  " &
                    "C.COSTOPPALCIERRE AS COSTOPP, C.COSTOULTIMO AS COSTOULTIMO, C.CODDIFERENCIA AS CODDIFERENCIA  " &
                    " FROM INVENTARIODIFERENCIA C  " &
                    "WHERE C.CODEMPRESA = " & codigoEmpresa & " " &
                    " AND C.ESTADO = 0 " &
                    " AND C.FECHACIERRE = CAST(@FECHA AS DATETIME) " &
                    " AND C.CODSUCURSAL = " & codigoSucursal & " " &
                    " AND C.CANTIDADENCONTRADA > C.STOCKACTUAL " &
                    " UNION ALL " &
                    "/*Ajuste Negativo*/ " &
                    "SELECT 2 AS ORDEN, C.CODSUCURSAL AS CODSUCURSAL, " &
                    "CONVERT(VARCHAR(10),C.FECHACIERRE,103) AS FECHACIERRE,  " &
                    "C.CODPRODUCTO AS CODPRODUCTO,  " &
                    "C.CANTIDADENCONTRADA AS CANTIDADENCONTRADA,  " &
                    "C.STOCKACTUAL AS STOCKACTUAL, C.STOCKACTUAL - C.CANTIDADENCONTRADA AS DIFERENCIA, " &
                    "'AJUSTE - ' AS TIPO,  " &
                    "C.COSTOPPALCIERRE COSTOPP, C.COSTOULTIMO AS COSTOULTIMO, C.CODDIFERENCIA AS CODDIFERENCIA " &
                    " FROM INVENTARIODIFERENCIA C  " &
                    "WHERE C.CODEMPRESA = " & codigoEmpresa & " " &
                    " AND C.ESTADO = 0 " &
                    " AND C.FECHACIERRE = CAST(@FECHA AS DATETIME) " &
                    " AND C.CODSUCURSAL = " & codigoSucursal & " " &
                    " AND C.CANTIDADENCONTRADA < C.STOCKACTUAL " &
                    " ORDER BY ORDEN "
                ' @FECHA, added before the close batch, is still in cmd.Parameters and is reused
                ' by this query and by the AJUSTE inserts, so the parameters must not be cleared
                ' before them.
                cmd.CommandText = sql
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
            Else
                ' Returns 2 directly when the close batch yields no row, skipping the adjustments;
                ' Finally still closes the connection.
                Return 2
            End If

            ' ajCant and ajCantNegativo become 1 once the positive or negative header exists, so
            ' no second header of that kind is created in one close. codigoAjuste names the header
            ' the following rows attach to, which relies on the rows being sorted by ORDEN.
            codigoAjuste = 0
            ajCant = 0
            ajCantNegativo = 0
            linea = 0

            For i As Integer = 0 To dt.Rows.Count - 1

                ' The first ORDEN 1 row creates the positive header, and linea restarts so its
                ' lines are numbered from 1.
                If dt.Rows(i).Item("ORDEN") = 1 And ajCant = 0 Then
                    linea = 0
                    sql = ""
                    ' The batch finds the company's 'AI+' and 'AI-' comprobantes and concept '04'
                    ' and sets CODAJUSTE to MAX+1. NUMAJUSTE starts at the largest 'AI+' number
                    ' plus 1 (1 when none exists) and steps up while that number is taken. The
                    ' header is inserted with TIPOAJUSTE 1, FECHAAJUSTE from @FECHA, the converted
                    ' rates and a TOTALCOSTOAJUSTE of 0 that the lines then increase.
                    sql = "DECLARE @EXISTE INTEGER, @CODEMPRESA NUMERIC(9), @CODSUCURSAL NUMERIC(9), @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, @CODIGO NUMERIC(18), @COMPROBANTEAJUSTEMAS NUMERIC(9), @COMPROBANTEAJUSTEMENOS NUMERIC(9), @CONCEPTOAJUSTE NUMERIC(9) " &
                            "SET @CODEMPRESA = " & codigoEmpresa & " " &
                            "SET @CODSUCURSAL = " & codigoSucursal & " " &
                            "SET @COMPROBANTEAJUSTEMAS = (SELECT MAX(CODCOMPROBANTE) FROM TIPOCOMPROBANTE WHERE NUMTIPOCOMPRO = 'AI+' AND CODEMPRESA = @CODEMPRESA) " &
                            "SET @COMPROBANTEAJUSTEMENOS = (SELECT MAX(CODCOMPROBANTE) FROM TIPOCOMPROBANTE WHERE NUMTIPOCOMPRO = 'AI-' AND CODEMPRESA = @CODEMPRESA) " &
                            "SET @CONCEPTOAJUSTE = (SELECT MAX(CODCONCEPTO) FROM CONCEPTO WHERE NUMCONCEPTO = '04' AND CODEMPRESA = @CODEMPRESA) " &
                            "SET @CODIGO = (SELECT ISNULL(MAX(CODAJUSTE), 0) + 1 FROM AJUSTE) " &
                            "SET @CONDICION = 10 " &
                            "SET @NUMORDEN = ISNULL((SELECT MAX(NUMAJUSTE) + 1 FROM AJUSTE A WHERE A.CODEMPRESA = @CODEMPRESA AND A.CODCOMPROBANTE = @COMPROBANTEAJUSTEMAS),1) " &
                            "WHILE @CONDICION = 10 " &
                            "	BEGIN " &
                            "		SELECT @EXISTE=ISNULL(MAX(CODAJUSTE),0) FROM AJUSTE " &
                            "       WHERE CODEMPRESA = @CODEMPRESA AND NUMAJUSTE = @NUMORDEN AND CODCOMPROBANTE = @COMPROBANTEAJUSTEMAS " &
                            "		IF @EXISTE = 0 " &
                            "			BEGIN " &
                            "				SET @NUMEROCOMPROBANTE = @NUMORDEN " &
                            "				SET @CONDICION=20 " &
                            "			END " &
                            "		ELSE " &
                            "			BEGIN " &
                            "				SET @NUMORDEN = @NUMORDEN + 1 " &
                            "			END " &
                            "		END " &
                            "INSERT INTO AJUSTE(CODAJUSTE, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, NUMAJUSTE, FECHAAJUSTE, " &
                            "CODCONCEPTO, TIPOAJUSTE, COTIZACION1, COTIZACION2, TOTALCOSTOAJUSTE, FECGRA) " &
                            " VALUES (@CODIGO," & capECM & ", " & codigoUsuario & ", @CODEMPRESA, @CODSUCURSAL, @COMPROBANTEAJUSTEMAS, " &
                            " @NUMEROCOMPROBANTE, @FECHA, @CONCEPTOAJUSTE, 1, " & cotizacionMonedaUno & ", " & cotizacionMonedaDos & ", 0, GETDATE()) " &
                            "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

                    cmd.CommandText = sql

                    dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        codigoAjuste = dr.Item("CODIGO")
                        dr.Close()
                        ' From here on, ORDEN 1 rows attach to this header without creating
                        ' another.
                        ajCant = 1
                    End If

                ElseIf dt.Rows(i).Item("ORDEN") = 2 And ajCantNegativo = 0 Then
                    ' The first ORDEN 2 row creates the negative header the same way, against
                    ' 'AI-' with TIPOAJUSTE 0, and restarts linea for its lines.
                    linea = 0
                    sql = ""
                    sql = "DECLARE @EXISTE INTEGER, @CODEMPRESA NUMERIC(9), @CODSUCURSAL NUMERIC(9), @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, @CODIGO NUMERIC(18), @COMPROBANTEAJUSTEMAS NUMERIC(9), @COMPROBANTEAJUSTEMENOS NUMERIC(9), @CONCEPTOAJUSTE NUMERIC(9) " &
                    "SET @CODEMPRESA = " & codigoEmpresa & " " &
                    "SET @CODSUCURSAL = " & codigoSucursal & " " &
                    "SET @COMPROBANTEAJUSTEMAS = (SELECT MAX(CODCOMPROBANTE) FROM TIPOCOMPROBANTE WHERE NUMTIPOCOMPRO = 'AI+' AND CODEMPRESA = @CODEMPRESA) " &
                            "SET @COMPROBANTEAJUSTEMENOS = (SELECT MAX(CODCOMPROBANTE) FROM TIPOCOMPROBANTE WHERE NUMTIPOCOMPRO = 'AI-' AND CODEMPRESA = @CODEMPRESA) " &
                            "SET @CONCEPTOAJUSTE = (SELECT MAX(CODCONCEPTO) FROM CONCEPTO WHERE NUMCONCEPTO = '04' AND CODEMPRESA = @CODEMPRESA) " &
                            "SET @CODIGO = (SELECT ISNULL(MAX(CODAJUSTE), 0) + 1 FROM AJUSTE) " &
                            "SET @CONDICION = 10 " &
                            "SET @NUMORDEN = ISNULL((SELECT MAX(NUMAJUSTE) + 1 FROM AJUSTE A WHERE A.CODEMPRESA = @CODEMPRESA AND A.CODCOMPROBANTE = @COMPROBANTEAJUSTEMENOS),1) " &
                            "WHILE @CONDICION = 10 " &
                            "	BEGIN " &
                            "		SELECT @EXISTE=ISNULL(MAX(CODAJUSTE),0) FROM AJUSTE " &
                            "       WHERE CODEMPRESA = @CODEMPRESA AND NUMAJUSTE = @NUMORDEN AND CODCOMPROBANTE = @COMPROBANTEAJUSTEMENOS " &
                            "		IF @EXISTE = 0 " &
                            "			BEGIN " &
                            "				SET @NUMEROCOMPROBANTE = @NUMORDEN " &
                            "				SET @CONDICION=20 " &
                            "			END " &
                            "		ELSE " &
                            "			BEGIN " &
                            "				SET @NUMORDEN = @NUMORDEN + 1 " &
                            "			END " &
                            "		END " &
                            "INSERT INTO AJUSTE(CODAJUSTE, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, NUMAJUSTE, FECHAAJUSTE, " &
                            "CODCONCEPTO, TIPOAJUSTE, COTIZACION1, COTIZACION2, TOTALCOSTOAJUSTE, FECGRA) " &
                            " VALUES (@CODIGO," & capECM & ", " & codigoUsuario & ", @CODEMPRESA, @CODSUCURSAL, @COMPROBANTEAJUSTEMENOS, " &
                            " @NUMEROCOMPROBANTE, @FECHA, @CONCEPTOAJUSTE, 0, " & cotizacionMonedaUno & ", " & cotizacionMonedaDos & ", 0, GETDATE()) " &
                            "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
                    cmd.CommandText = sql

                    dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        codigoAjuste = dr.Item("CODIGO")
                        dr.Close()
                        ' From here on, ORDEN 2 rows attach to the negative header.
                        ajCantNegativo = 1
                    End If

                End If

                ' linea is 1 for the first line of each header and counts up from there.
                linea += 1
                sql = ""
                ' Cantidad
                cantidad = dt.Rows(i).Item("DIFERENCIA")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                ' Costo Promedio
                costopromedio = dt.Rows(i).Item("COSTOPP")
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")

                ' Ultimo Costo 
                costo = dt.Rows(i).Item("COSTOULTIMO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                ' The line values are concatenated into the statement, and the same batch adds
                ' ROUND(costpp * quantity, 0) to the header total; for example, COSTOPP 12.5 and
                ' DIFERENCIA 3 add ROUND(37.5, 0) = 38.
                sql &= "INSERT INTO AJUSTEDETALLE(CODPRODUCTO, CODAJUSTE, CANTIDADAJUSTE, " & _
                "COSTOPROMEDIO, COSTOULTIMO, LINEANUMERO) " & _
                "VALUES (" & dt.Rows(i).Item("Codproducto") & ", " & codigoAjuste & ", " & "" & cantidad & ", " &
                         costopromedio & ", " & costo & ", " & linea & ") " & vbCrLf &
                 " UPDATE AJUSTE SET TOTALCOSTOAJUSTE = TOTALCOSTOAJUSTE + ROUND(" & costopromedio & " * " & cantidad & ",0) " &
                 " WHERE CODAJUSTE = " & codigoAjuste & " "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' Every difference just adjusted is set to ESTADO 1, so a later partial close for the
            ' same date does not adjust it again, since the query above reads only ESTADO 0.
            For i As Integer = 0 To dt.Rows.Count - 1
                sql = ""
                sql = "UPDATE INVENTARIODIFERENCIA SET ESTADO = 1 " & _
                      " WHERE CODDIFERENCIA = " & dt.Rows(i).Item("CODDIFERENCIA") & " "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            ' Parameters are cleared only here, after @FECHA was last needed.
            cmd.Parameters.Clear()
            ' The audit entry records the close date and branch only, with no document number or
            ' currency.
            auditoria.InsertarMovimiento("Inventario", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codigoEmpresa), "CIERRE DE INVENTARIO PARCIAL ", "", "", "", "", fecha, Now.ToShortDateString, "", "0", 0, 1, 0, 0, codigoUsuario, codigoEmpresa, cmd)

            ' This single commit covers the close batch, both adjustment documents, the difference
            ' updates and the audit entry.
            myTrans.Commit()
            ' Same remapping as the general close: no lines returns 2, and 2 lines returns 3.
            If cantidadRegistros = 2 Then cantidadRegistros = 3
            If cantidadRegistros = 0 Then cantidadRegistros = 2
            Return cantidadRegistros
        Catch ex As Exception
            ' The exception text is shown to the user, and the whole close, adjustments included,
            ' is rolled back.
            MsgBox(ex.ToString)
            myTrans.Rollback("CerrarInventario")
            Return -1
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


#End Region

End Class
