Imports BD.ABD
Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Reads and changes chicken production lots (PRODUCCIONPOLLO) and their detail lines
''' (PRODUCCIONPOLLODETALLE) in SQL Server, and keeps branch stock in PRODUCTOSUCURSAL in step with
''' each change. The Ds methods build SELECT text, fill a DataTable and return it. The write methods
''' open the shared connection, begin a named transaction bound to the shared command, run a fixed
''' sequence of statements, hand the same command to the audit call, and then commit or roll back.
''' EliminarAjustes, EliminarTransferencias and ActualizarTransferencias open nothing themselves and
''' rely on Eliminar having bound cmd to its transaction first. A lot counts as current while
''' FECHAFIN is null; Procesar can set that date and ReestablecerProduccion clears it.
''' </summary>
Public Class ProduccionPollo

    '//=== DATASETS NECESARIOS 
    Private funcion As New Funcion.Funcion
    ''' <summary>
    ''' Every write method hands cmd to auditoria.InsertarTabla while cmd is still bound to the open
    ''' transaction, just before Commit.
    ''' </summary>
    Private auditoria As New SentAuditoria.Auditoria

    '//=== VARIABLES DE SQL SERVER 
    Private ser As New BD.ABD

    ''' <summary>
    ''' The connection, command, transaction and SQL text are instance fields reused by every
    ''' method, so two calls on the same instance must not overlap. Parameters added to cmd stay on
    ''' it from one statement to the next until Parameters.Clear is called.
    ''' </summary>
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Private da As SqlDataAdapter

    '//=== DATA TABLE 
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtDetalle As New DataTable("DETALLE")
    ''' <summary>
    ''' Result table shared by DsRecorrerProduccionActual and DsRecorrerProduccionFinalizada. Each
    ''' call clears its rows and refills it, so a table returned earlier by either method is emptied
    ''' and refilled by the next call. Rows.Clear keeps columns, so once both queries have run the
    ''' instance carries FECHA as well as FECHAINICIO and FECHAFIN.
    ''' </summary>
    Private dtProduccionActual As New DataTable("PRODUCCCIONACTUAL")


    ''' <summary>
    ''' Creates the command and connection once. Every method except the three helpers passes sqlc
    ''' to ser.Abrir at the start and ser.Cerrar at the end, and sets cmd.Connection itself.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Lists the open lots (FECHAFIN null) of one company with branch, product and currency, and
    ''' values the remaining stock as CANTIDADACTUAL times COSTOACTUAL; for example, 800 birds at
    ''' 2.5 gives a COSTOTOTAL of 2000. condiciones is appended right after the company filter, so
    ''' it must be empty or begin with a clause such as " AND ...". The inner join on SP drops lots
    ''' whose branch has no matching CODSUCURSALPERTENECE row.
    ''' </summary>
    Public Function DsRecorrerProduccionActual(ByVal codEmpresa As Long, ByVal condiciones As String) As DataTable
        ser.Abrir(sqlc)
        dtProduccionActual.Rows.Clear()

        sql = ""
        ' FECHA is dd/mm/yyyy text (style 103) meant for display. FECHAORDEN keeps the real
        ' datetime so callers can sort in date order, because the text sorts by day first.
        sql = " /*LOTES VIGENTES CON STOCK DE POLLITOS*/ " & _
              " SELECT P.CODPRODUCCION, P.NUMPRODUCCION, S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " CONVERT(VARCHAR(10), P.FECHAINICIO, 103) AS FECHA, " & _
              " P.FECHAINICIO AS FECHAORDEN, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS PRODUCTO, " & _
              " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CANTIDADACTUAL AS CANTIDAD, " & _
              " P.COSTOACTUAL AS COSTO, (P.CANTIDADACTUAL * P.COSTOACTUAL) AS COSTOTOTAL " & _
              " FROM PRODUCCIONPOLLO P INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
              " INNER JOIN SUCURSAL SP ON SP.CODSUCURSAL = S.CODSUCURSALPERTENECE " & _
              " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
              " WHERE P.FECHAFIN IS NULL " & _
              " AND P.CODEMPRESA = " & codEmpresa & condiciones & _
              " ORDER BY NUMPRODUCCION "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            ' On failure the error is shown and the table is still returned with whatever rows
            ' Fill had added, often none. Finally closes the connection on both paths.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProduccionActual

    End Function

    ''' <summary>
    ''' Lists closed lots (FECHAFIN set) and reports CANTIDADTRANSFERIDA as the quantity. COSTOTOTAL
    ''' is rebuilt from the detail lines: each line's CANTIDAD*COSTO*COTIZACION1 is divided by the
    ''' lot's COTIZACION1 to bring it into the lot's currency, then purchases plus non-CODPOLLO
    ''' transfers minus adjustments. Example with all rates at 1: a purchase of 1000 x 0.5 = 500,
    ''' feed of 200 x 1.5 = 300 and an adjustment of 40 x 0.5 = 20 give 500 + 300 - 20 = 780.
    ''' </summary>
    Public Function DsRecorrerProduccionFinalizada(ByVal codEmpresa As Long, ByVal CODPOLLO As Long, ByVal condiciones As String) As DataTable
        ser.Abrir(sqlc)
        dtProduccionActual.Rows.Clear()

        sql = ""
        ' ISNULL turns a group with no lines into 0, so a lot with no adjustments still gets a
        ' numeric total instead of NULL. The CODPOLLO filter keeps shipments of the finished
        ' product out of the cost.
        sql = " /*LOTES FINALES CON STOCK DE POLLITOS*/ " & _
              " SELECT P.CODPRODUCCION, P.NUMPRODUCCION, S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " CONVERT(VARCHAR(10), P.FECHAINICIO, 103) AS FECHAINICIO, " & _
              " CONVERT(VARCHAR(10), P.FECHAFIN, 103) AS FECHAFIN, " & _
              " P.FECHAINICIO AS FECHAORDEN, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS PRODUCTO, " & _
              " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CANTIDADTRANSFERIDA AS CANTIDAD, " & _
              " P.COSTOACTUAL AS COSTO, ( " & _
              " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
              " FROM PRODUCCIONPOLLODETALLE PD " & _
              " WHERE PD.CODCOMPRA IS NOT NULL " & _
              " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
              " + " & _
              " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
              " FROM PRODUCCIONPOLLODETALLE PD " & _
              " WHERE PD.CODTRANSFERENCIA IS NOT NULL " & _
              " AND PD.CODPRODUCTO <> " & CODPOLLO & _
              " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
              " - " & _
              " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
              " FROM PRODUCCIONPOLLODETALLE PD " & _
              " WHERE PD.CODAJUSTE IS NOT NULL " & _
              " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
              " ) AS COSTOTOTAL  " & _
              " FROM PRODUCCIONPOLLO P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
              " INNER JOIN SUCURSAL SP ON SP.CODSUCURSAL = S.CODSUCURSALPERTENECE " & _
              " WHERE P.FECHAFIN IS NOT NULL " & _
              " AND P.CODEMPRESA = " & codEmpresa & condiciones & _
              " ORDER BY NUMPRODUCCION "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProduccionActual

    End Function

    ''' <summary>
    ''' Returns the purchased, transferred and dead counts and the initial cost of one lot, in a new
    ''' table on each call. The local dtProduccionActual hides the field, so the listing methods
    ''' never clear this result. An unknown codProduccion gives a table with columns and no rows.
    ''' </summary>
    Public Function DsProduccionActual(ByVal codProduccion As Long) As DataTable
        ser.Abrir(sqlc)
        Dim dtProduccionActual As New DataTable("PRODUCCCIONACTUAL")

        sql = ""
        sql = " SELECT P.CANTIDADCOMPRADA, P.CANTIDADTRANSFERIDA, P.CANTIDADMUERTA, P.COSTOINICIAL " & _
              " FROM PRODUCCIONPOLLO P " & _
              " WHERE P.CODPRODUCCION = " & codProduccion
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProduccionActual

    End Function

    ''' <summary>
    ''' Builds the lot's movement history as a UNION ALL of five labelled branches over
    ''' PRODUCCIONPOLLODETALLE and returns it in a fresh table. Purchases split by product:
    ''' CODPOLLITO lines become 'COMPRA DE POLLITOS' and other products 'GASTOS VARIOS'. All
    ''' adjustments become 'AJUSTE POR MORTANDAD'. Transfers split on CODPOLLO into 'ENVIO DE
    ''' BALANCEADOS' and 'ENVIO AL MATADERO'. The inner joins to COMPRAS, AJUSTE and TRANFERENCIA
    ''' place each line only in the branch whose document key it carries.
    ''' </summary>
    Public Function DsProduccionActualDetalle(ByVal codProduccion As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As DataTable
        ser.Abrir(sqlc)
        Dim dtProduccionActual As New DataTable("PRODUCCCIONACTUAL")

        sql = ""
        ' The three document keys are turned from NULL into 0, so a caller can tell each line's
        ' kind, and which Eliminar method applies, from the one nonzero key. All five branches
        ' list the same columns in the same order, as UNION ALL requires. The final ORDER BY sorts
        ' the whole union by FECHAORDEN, then by LINEANUMERO for lines with the same time.
        sql = " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
              " 'COMPRA DE POLLITOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
              " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
              " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
              " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
              " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
              " INNER JOIN COMPRAS C ON PD.CODCOMPRA = C.CODCOMPRA " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
              " WHERE PD.CODPRODUCCION = " & codProduccion & _
              " AND PD.CODPRODUCTO = " & CODPOLLITO & _
              " UNION ALL " & _
              " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
              " 'GASTOS VARIOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
              " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
              " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
              " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
              " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
              " INNER JOIN COMPRAS C ON PD.CODCOMPRA = C.CODCOMPRA " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
              " WHERE PD.CODPRODUCCION = " & codProduccion & _
              " AND PD.CODPRODUCTO <> " & CODPOLLITO & _
              " UNION ALL " & _
              " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
              " 'AJUSTE POR MORTANDAD' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(A.NUMAJUSTE) AS NUMERO, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
              " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
              " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
              " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
              " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
              " INNER JOIN AJUSTE A ON PD.CODAJUSTE = A.CODAJUSTE " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = A.CODCOMPROBANTE " & _
              " WHERE PD.CODPRODUCCION = " & codProduccion & _
              " UNION ALL " & _
              " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
              " 'ENVIO DE BALANCEADOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
              " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
              " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
              " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
              " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
              " INNER JOIN TRANFERENCIA TR ON PD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
              " WHERE PD.CODPRODUCTO <> " & CODPOLLO & _
              " AND PD.CODPRODUCCION = " & codProduccion & _
              " UNION ALL " & _
              " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
              " 'ENVIO AL MATADERO' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
              " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
              " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
              " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
              " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
              " INNER JOIN TRANFERENCIA TR ON PD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
              " WHERE PD.CODPRODUCTO = " & CODPOLLO & _
              " AND PD.CODPRODUCCION = " & codProduccion & _
              " ORDER BY FECHAORDEN, LINEANUMERO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProduccionActual

    End Function

    ''' <summary>
    ''' Deletes a whole lot in one transaction and first undoes its stock effects: adjustments
    ''' through EliminarAjustes, CODPOLLO transfers through EliminarTransferencias and other
    ''' transfers through ActualizarTransferencias. Then the detail lines and the header are
    ''' deleted. Purchase and expense lines are only deleted, with no stock change here. A helper
    ''' returning False, or any exception, rolls everything back and returns False; True means the
    ''' commit went through.
    ''' </summary>
    Public Function Eliminar(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal codSucursal As Long, ByVal sucursal As String, ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        ' The transaction starts on sqlc right after ser.Abrir and is bound to cmd. Every later
        ' statement, including those run by the helpers and the audit call, therefore runs inside
        ' it. The name passed to Rollback matches the one given here.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProduccion")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' Local table that hides the field of the same name; it is cleared and refilled for
            ' each of the three queries below. Clear drops rows only, so columns from earlier
            ' queries stay on it, and the helpers read only the columns they name.
            Dim dtDetalle As New DataTable

            '//=== INICIO ELIMINA LOS DETALLES DE AJUSTES
            sql = ""
            sql = "SELECT CODAJUSTE, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE WHERE CODAJUSTE IS NOT NULL AND CODPRODUCCION = " & codProduccion
            dtDetalle.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
            ' Lots with no adjustment lines skip the helper entirely.
            If dtDetalle.Rows.Count > 0 Then
                If EliminarAjustes(codProduccion, codSucursal, dtDetalle) = False Then
                    myTrans.Rollback("EliminarProduccion")
                    ser.Cerrar(sqlc)
                    Return False
                End If
            End If


            '//=== TRANSFERENCIAS ENTRE SUCURSALES DEL POLLITO VS POLLITO 
            sql = ""
            sql = "SELECT CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE WHERE CODTRANSFERENCIA IS NOT NULL AND CODPRODUCTO = " & CODPOLLO & " AND CODPRODUCCION = " & codProduccion
            dtDetalle.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
            If dtDetalle.Rows.Count > 0 Then
                ' The destination branch is read from the first transfer row only and then used
                ' for every row in this group.
                Dim sucursalDestino As Long = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", dtDetalle.Rows.Item(0).Item("CODTRANSFERENCIA"), codEmpresa)
                If EliminarTransferencias(codProduccion, codSucursal, sucursalDestino, dtDetalle, CODPOLLITO) = False Then
                    myTrans.Rollback("EliminarProduccion")
                    ser.Cerrar(sqlc)
                    Return False
                End If
            End If

            '//=== PAQUETE VS POLLO / MATADERO Y OTROS 
            sql = ""
            ' Transfers of any product other than CODPOLLO. ActualizarTransferencias adds their
            ' quantities to the destination branch's stock and leaves the TRANFERENCIA documents
            ' in place.
            sql = "SELECT CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE WHERE CODTRANSFERENCIA IS NOT NULL AND CODPRODUCTO <> " & CODPOLLO & " AND CODPRODUCCION = " & codProduccion
            dtDetalle.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
            If dtDetalle.Rows.Count > 0 Then
                Dim sucursalDestino As Long = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", dtDetalle.Rows.Item(0).Item("CODTRANSFERENCIA"), codEmpresa)
                If ActualizarTransferencias(sucursalDestino, dtDetalle) = False Then
                    myTrans.Rollback("EliminarProduccion")
                    ser.Cerrar(sqlc)
                    Return False
                End If
            End If
            '//=== FIN ELIMINA LOS DETALLES DE AJUSTES


            '//=== INICIO ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE
            sql = ""
            ' Runs only after all three helpers succeed. Detail lines are removed before the
            ' header so that no line is left pointing at a deleted lot.
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLO WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.NO, BOOLEANO.SI, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The error is shown and a rollback is tried. If the rollback itself fails, for
            ' example because the connection has already dropped, that error is swallowed and the
            ' method still returns False.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarProduccion")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Removes one purchase line (by codCompra) from a lot and takes its share of cost back out of
    ''' the lot's COSTOACTUAL and the branch's COSTOPPALCIERRE for CODPOLLITO. The amount removed is
    ''' CANTIDAD*COSTO/CANTIDADFECHA of that line; for example, 10 sacks at 50 over 1000 birds gives
    ''' 0.5 per bird.
    ''' </summary>
    Public Function EliminarGasto(ByVal codProduccion As Long, ByVal codCompra As Long, ByVal numProduccion As String, ByVal codSucursal As Long, ByVal sucursal As String, _
                                  ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            '//=== ACTUALIZA EL PRECIO ACTUAL DE LOS POLLITOS 
            sql = ""
            ' Both cost updates read the detail line through a subquery, so they must run before
            ' the DELETE below. The subquery must match exactly one line, because a scalar
            ' subquery returning several rows raises an error and the whole removal rolls back.
            sql = "UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL - (SELECT (CANTIDAD * COSTO / CANTIDADFECHA) FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & " AND CODCOMPRA = " & codCompra & ")" & _
                  "WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA EL PRECIO MEDIO POLLITO 
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE - (SELECT (CANTIDAD * COSTO / CANTIDADFECHA) FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & " AND CODCOMPRA = " & codCompra & ")" & _
                  "WHERE CODPRODUCTO = " & CODPOLLITO & _
                  " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== INICIO ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE
            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                  " AND CODCOMPRA = " & codCompra
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.NO, BOOLEANO.SI, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Undoes one mortality adjustment. The dead count goes back into the branch's CODPOLLITO stock
    ''' and into the lot's CANTIDADACTUAL, CANTIDADMUERTA drops by the same amount, and the AJUSTE
    ''' document, its detail and the lot's line are deleted.
    ''' </summary>
    Public Function EliminarMortandad(ByVal codProduccion As Long, ByVal codAjuste As Long, ByVal cantidad As String, ByVal numProduccion As String, ByVal codSucursal As Long, ByVal sucursal As String, _
                                      ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            ' cantidad arrives as comma-decimal text with dot grouping. Removing the dots and then
            ' turning the comma into a dot gives invariant text: '1.234,5' becomes '1234,5' and
            ' then '1234.5', which parses as 1234.5. A value written with a dot as the decimal
            ' point loses it here, so '12.5' becomes 125.
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            ' Cleared first because cmd is shared and an earlier call that ended in an exception
            ' may have left @cantidad on it. Clearing ensures only one @cantidad is sent.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@cantidad", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))

            '//=== ACTUALIZA LA CANTIDAD ACTUAL DE LOS POLLITOS 
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @cantidad WHERE CODSUCURSAL = " & codSucursal & _
                  " AND CODPRODUCTO = " & CODPOLLITO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA LOS POLLITOS MUERTOS DEL LOTE 
            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADMUERTA = CANTIDADMUERTA - @cantidad, CANTIDADACTUAL = CANTIDADACTUAL + @cantidad " & _
                  " WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Cleared after the last parameterized statement, so the following DELETEs and the
            ' audit call get cmd without @cantidad.
            cmd.Parameters.Clear()

            '//=== INICIO ELIMINA EN LA TABLA AJUSTEDETALLE
            sql = ""
            ' The adjustment's detail rows go first, then its AJUSTE header, so no detail row
            ' remains for a removed document.
            sql = "DELETE FROM AJUSTEDETALLE WHERE CODAJUSTE = " & codAjuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA AJUSTEDETALLE

            '//=== INICIO ELIMINA EN LA TABLA AJUSTE
            sql = ""
            sql = "DELETE FROM AJUSTE WHERE CODAJUSTE = " & codAjuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA AJUSTE

            '//=== INICIO ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE
            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                  " AND CODAJUSTE = " & codAjuste
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.NO, BOOLEANO.SI, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Same cost reversal as EliminarGasto but keyed by codTransferencia: the line's
    ''' CANTIDAD*COSTO/CANTIDADFECHA is subtracted from the lot's COSTOACTUAL and the branch's
    ''' CODPOLLITO COSTOPPALCIERRE, and then the line is deleted. The stock moved by the transfer
    ''' and the TRANFERENCIA document are not changed here.
    ''' </summary>
    Public Function EliminarEnvioBalanceado(ByVal codProduccion As Long, ByVal codTransferencia As Long, ByVal numProduccion As String, ByVal codSucursal As Long, ByVal sucursal As String, _
                                            ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            '//=== ACTUALIZA EL PRECIO ACTUAL DE LOS POLLITOS 
            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL - (SELECT (CANTIDAD * COSTO / CANTIDADFECHA) FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & " AND CODTRANSFERENCIA = " & codTransferencia & ")" & _
                  "WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA EL PRECIO MEDIO POLLITO 
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE - (SELECT (CANTIDAD * COSTO / CANTIDADFECHA) FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & " AND CODTRANSFERENCIA = " & codTransferencia & ")" & _
                  "WHERE CODPRODUCTO = " & CODPOLLITO & _
                  " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== INICIO ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE
            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                  " AND CODTRANSFERENCIA = " & codTransferencia
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.NO, BOOLEANO.SI, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Undoes one shipment of CODPOLLO to another branch, all in one transaction. Stock returns to
    ''' codSucursal and leaves the destination, the lot's CANTIDADTRANSFERIDA drops, and the
    ''' transfer document, its detail and the lot's line are deleted.
    ''' </summary>
    Public Function EliminarEnvioMatadero(ByVal codProduccion As Long, ByVal codTransferencia As Long, ByVal cantidad As String, ByVal numProduccion As String, ByVal codSucursal As Long, ByVal sucursal As String, _
                                          ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            ' Same comma-decimal conversion as in EliminarMortandad, applied before @cantidad is
            ' added to the cleared collection.
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@cantidad", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))

            '//=== ACTUALIZA LA CANTIDAD ACTUAL DE LOS POLLOS 
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @cantidad WHERE CODSUCURSAL = " & codSucursal & _
                  " AND CODPRODUCTO = " & CODPOLLO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZO EN EL MATADERO
            Dim sucursalMatadero As Long = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)
            ' The destination branch is read from the TRANFERENCIA header by codTransferencia, so
            ' this lookup must come before that header is deleted further down.
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @cantidad WHERE CODSUCURSAL = " & sucursalMatadero & _
                  " AND CODPRODUCTO = " & CODPOLLO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZO EL COSTO PROMEDIO ACTUAL EN EL MATADERO
            sql = ""
            ' Runs after the subtraction so that the CANTIDAD = 0 test sees the new stock. The
            ' destination's average cost is reset to 0 only when it is left with none of the
            ' product; otherwise it is kept.
            sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = 0" & _
                  " WHERE CODSUCURSAL = " & sucursalMatadero & _
                  " AND CODPRODUCTO = " & CODPOLLO & _
                  " AND CANTIDAD = 0 "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            '//=== ACTUALIZA LA CANTIDAD TRANSFERIDA DEL LOTE 
            sql = ""
            ' Last statement that uses @cantidad, which is why the parameters are cleared right
            ' after it.
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADTRANSFERIDA = CANTIDADTRANSFERIDA - @cantidad WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            '//=== INICIO ELIMINA EN LA TABLA TRANSFERENCIASDETALLE
            sql = ""
            sql = "DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & codTransferencia & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA TRANSFERENCIASDETALLE

            '//=== INICIO ELIMINA EN LA TABLA TRANFERENCIA
            sql = ""
            sql = "DELETE FROM TRANFERENCIA WHERE CODTRANSFERENCIA = " & codTransferencia & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA TRANFERENCIA


            '//=== INICIO ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE
            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                  " AND CODTRANSFERENCIA = " & codTransferencia
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '//=== FIN ELIMINA EN LA TABLA PRODUCCIONPOLLODETALLE

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.NO, BOOLEANO.SI, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Moves cantidad birds from CODPOLLITO stock to CODPOLLO stock at codSucursal and takes them
    ''' out of the lot's CANTIDADACTUAL, in one transaction. A non-empty fecha also sets FECHAFIN,
    ''' which moves the lot from the DsRecorrerProduccionActual listing to the
    ''' DsRecorrerProduccionFinalizada one. ReestablecerProduccion performs the reverse.
    ''' </summary>
    Public Function Procesar(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal CODPOLLO As Long, ByVal CODPOLLITO As Long, ByVal cantidad As String, _
                             ByVal costoActual As String, ByVal fecha As String, ByVal codSucursal As Long, ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ProcesarProduccion")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            ' Both amounts use the comma-decimal convention: costoActual '1.250,75' becomes
            ' '1250.75', and cantidad '500' stays '500'.
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            costoActual = costoActual.Replace(".", "")
            costoActual = costoActual.Replace(",", ".")
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@cantidad", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@costoActual", Decimal.Parse(costoActual, CultureInfo.InvariantCulture))
            ' fecha is sent as text and converted to the column's type by SQL Server when FECHAFIN
            ' is set. It must not be Nothing, because fecha.Equals below would then throw and the
            ' method would end in the rollback path.
            cmd.Parameters.AddWithValue("@fecha", fecha)

            '//=== ACTUALIZA EL LOTE DE LA PRODUCCION
            sql = ""
            sql = " UPDATE PRODUCCIONPOLLO SET CANTIDADACTUAL = CANTIDADACTUAL - @cantidad" & _
                  "       WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA LA FECHA EN EL LOTE DE LA PRODUCCION
            If fecha.Equals("") = False Then
                ' Skipped when fecha is empty, so a partial processing run leaves the lot open and
                ' still listed as current.
                sql = ""
                sql = " UPDATE PRODUCCIONPOLLO SET FECHAFIN = @fecha" & _
                      "       WHERE CODPRODUCCION = " & codProduccion
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            '//=== ACTUALIZA LA CANTIDAD DE LOS POLLITOS 
            sql = ""
            sql = " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @cantidad" & _
                  "       WHERE CODPRODUCTO = " & CODPOLLITO & _
                  "       AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA LA CANTIDAD DE LOS POLLOS 
            sql = ""
            ' Upsert for the finished product. An existing branch row gains cantidad and has
            ' COSTOPPALCIERRE overwritten with @costoActual, not averaged; for example, 300 in
            ' stock plus 500 gives 800 at the new cost. A missing row is inserted with that stock,
            ' STOCKINICIAL 0 and the server time in FECGRA.
            sql = " IF EXISTS(SELECT CANTIDAD " & _
                  "       FROM PRODUCTOSUCURSAL " & _
                  "       WHERE CODPRODUCTO = " & CODPOLLO & _
                  "       AND CODSUCURSAL = " & codSucursal & ")" & _
                  "       BEGIN " & _
                  "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @cantidad, " & _
                  "           COSTOPPALCIERRE = @costoActual" & _
                  "           WHERE CODPRODUCTO = " & CODPOLLO & _
                  "           AND CODSUCURSAL = " & codSucursal & _
                  "       END " & _
                  "       ELSE " & _
                  "       BEGIN " & _
                  "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, COSTOPPALCIERRE, FECGRA ) " & _
                  "          VALUES(" & CODPOLLO & ", " & codSucursal & ", @cantidad, 0, @costoActual, GETDATE()) " & _
                  "       END "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()


            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.SI, BOOLEANO.NO, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ProcesarProduccion")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' For each adjustment row, adds CANTIDAD back to codigoSucursal's stock of that row's product
    ''' and deletes the AJUSTE document and its detail. It uses cmd as the caller left it, so cmd
    ''' must already be bound to an open connection and transaction, as Eliminar arranges. Any
    ''' exception becomes False so the caller can decide to roll back; statements already run are
    ''' undone only by that rollback.
    ''' </summary>
    Public Function EliminarAjustes(ByVal codigoProduccion As Long, ByVal codigoSucursal As Long, ByVal detalles As DataTable) As Boolean

        Try

            Dim cantidadFor As String
            Dim codigoAjuste As Long
            For i As Long = 0 To detalles.Rows.Count - 1

                ' The quantity is written into the SQL text, so it is formatted with the invariant
                ' culture, and the comma round trip gives back the same text. For example, 12.5
                ' becomes '12.5', then '12,5', then stays '12,5' because no dots are left, then
                ' becomes '12.5'.
                cantidadFor = Convert.ToDecimal(detalles.Rows(i).Item("CANTIDAD")).ToString(CultureInfo.InvariantCulture).Replace(".", ",")
                cantidadFor = cantidadFor.Replace(".", "")
                cantidadFor = cantidadFor.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidadFor & " " & _
                      "WHERE CODSUCURSAL = " & codigoSucursal & " AND CODPRODUCTO = " & detalles.Rows(i).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()


                '//===BUSCAR EL CODIGO DEL AJUSTE PARA LUEGO PODER ELIMINAR
                codigoAjuste = detalles.Rows(i).Item("CODAJUSTE")

                '//=== INICIO ELIMINA EN LA TABLA AJUSTEDETALLE
                sql = ""
                sql = "DELETE FROM AJUSTEDETALLE WHERE CODAJUSTE = " & codigoAjuste & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                '//=== FIN ELIMINA EN LA TABLA AJUSTEDETALLE

                '//=== INICIO ELIMINA EN LA TABLA AJUSTE
                sql = ""
                sql = "DELETE FROM AJUSTE WHERE CODAJUSTE = " & codigoAjuste & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                '//=== FIN ELIMINA EN LA TABLA AJUSTE

            Next


            Return True

        Catch ex As Exception
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' For each transfer row, adds the quantity back to CODPOLLITO at the origin branch and removes
    ''' it from the row's product at sucursalDestino, then deletes the transfer document and its
    ''' detail. One destination is used for every row. Like EliminarAjustes, it relies on cmd
    ''' already carrying the caller's transaction and turns any exception into False.
    ''' </summary>
    Public Function EliminarTransferencias(ByVal codigoProduccion As Long, ByVal sucursalOrigen As Long, ByVal sucursalDestino As Long, ByVal detalles As DataTable, ByVal CODPOLLITO As Long) As Boolean

        Try

            Dim cantidadFor As String
            Dim codigoTransferencia As Long
            For i As Int32 = 0 To detalles.Rows.Count - 1

                ' DataRow column lookup by name ignores case when only one column matches, so
                ' 'cantidad' finds the CANTIDAD column selected in Eliminar.
                cantidadFor = Convert.ToDecimal(detalles.Rows(i).Item("cantidad")).ToString(CultureInfo.InvariantCulture).Replace(".", ",")
                cantidadFor = cantidadFor.Replace(".", "")
                cantidadFor = cantidadFor.Replace(",", ".")

                '//=== ACTUALIZO EL PRODUCTO EN LA SUCURSAL VS CANTIDAD
                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidadFor & " " & _
                      "WHERE CODSUCURSAL = " & sucursalOrigen & " AND CODPRODUCTO = " & CODPOLLITO & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidadFor & " " & _
                      "WHERE CODSUCURSAL = " & sucursalDestino & " AND CODPRODUCTO = " & detalles.Rows(i).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                '//=== ACTUALIZO EL PRODUCTO EN LA SUCURSAL VS CANTIDAD

                '//===BUSCAR EL CODIGO DE LA TRANSFERENCIA PARA LUEGO PODER ELIMINAR
                codigoTransferencia = detalles.Rows(i).Item("CODTRANSFERENCIA")

                '//=== INICIO ELIMINA EN LA TABLA TRANSFERENCIASDETALLE
                sql = ""
                sql = "DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & codigoTransferencia & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                '//=== FIN ELIMINA EN LA TABLA TRANSFERENCIASDETALLE

                '//=== INICIO ELIMINA EN LA TABLA TRANFERENCIA
                sql = ""
                sql = "DELETE FROM TRANFERENCIA WHERE CODTRANSFERENCIA = " & codigoTransferencia & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                '//=== FIN ELIMINA EN LA TABLA TRANFERENCIA

            Next


            Return True

        Catch ex As Exception
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' For each row, adds the quantity to sucursalDestino's stock of that row's product and deletes
    ''' nothing, so the transfer documents remain. It follows the same shared-command and
    ''' False-on-exception rules as the other two helpers.
    ''' </summary>
    Public Function ActualizarTransferencias(ByVal sucursalDestino As Long, ByVal detalles As DataTable) As Boolean

        Try

            Dim cantidadFor As String
            For i As Int32 = 0 To detalles.Rows.Count - 1

                cantidadFor = Convert.ToDecimal(detalles.Rows(i).Item("cantidad")).ToString(CultureInfo.InvariantCulture).Replace(".", ",")
                cantidadFor = cantidadFor.Replace(".", "")
                cantidadFor = cantidadFor.Replace(",", ".")

                '//=== ACTUALIZO EL PRODUCTO EN LA SUCURSAL VS CANTIDAD
                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidadFor & " " & _
                      "WHERE CODSUCURSAL = " & sucursalDestino & " AND CODPRODUCTO = " & detalles.Rows(i).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                '//=== ACTUALIZO EL PRODUCTO EN LA SUCURSAL VS CANTIDAD

            Next

            Return True

        Catch ex As Exception
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reopens a finished lot: it clears FECHAFIN so the lot lists as current again, sets
    ''' CANTIDADACTUAL to cantidad, and moves cantidad from CODPOLLO back to CODPOLLITO stock at
    ''' codSucursal. This reverses Procesar when it was called with a date.
    ''' </summary>
    Public Function ReestablecerProduccion(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal codSucursal As Long, ByVal sucursal As String, ByVal codUsuario As Long, _
                                           ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long, ByVal cantidad As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ReestablecerProduccion")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            cmd.Parameters.Clear()
            ' cantidad is parsed directly with the invariant culture, without the comma conversion
            ' used elsewhere, so it must already use a dot as the decimal point, as in '1250.5'.
            ' In that culture the comma is the group separator, so '12,5' would be read as 125.
            cmd.Parameters.AddWithValue("@cantidad", Decimal.Parse(cantidad, CultureInfo.InvariantCulture))

            '//=== ACTUALIZO EL LOTE 
            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET FECHAFIN = NULL WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZO LA CANTIDAD ACTUAL DE LOS POLLOS 
            sql = ""
            ' Overwrites rather than adds, so the caller must pass the lot's full restored count.
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADACTUAL = @cantidad WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA LA CANTIDAD DE LOS POLLOS 
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @cantidad WHERE CODPRODUCTO = " & CODPOLLO & " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '//=== ACTUALIZA LA CANTIDAD DE LOS POLLITOS  
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @cantidad WHERE CODPRODUCTO = " & CODPOLLITO & " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, OPERACION.INSERCION, BOOLEANO.NO, BOOLEANO.SI, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ReestablecerProduccion")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

End Class
