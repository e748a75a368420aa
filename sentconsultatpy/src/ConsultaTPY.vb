' Looks up one stock item by its code and returns its history as one row: the date and number of
' its purchase, sale, adjustment and transfer, the client and supplier involved, and its branch.
' dsconsulta loads the row into a DataTable and hands sqlc to ser.Cerrar before returning.
' drconsulta, drSimcard and drequipos run the same kind of query over the TPY, SIM card and
' equipment stock tables and return an open SqlDataReader instead. All four methods share one
' SqlConnection, one SqlCommand and the sql field, so a reader returned by one call should be
' closed before the next call on the same instance.
Imports System.Data.SqlClient

Public Class ConsultaTPY

    Private funcion As New Funcion.Funcion
    ''' <summary>
    ''' Every method passes sqlc to ser.Abrir before running its query. dsconsulta always passes it
    ''' to ser.Cerrar afterwards. The reader methods pass it to ser.Cerrar only when an exception is
    ''' caught.
    ''' </summary>
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' One table serves the whole instance. dsconsulta clears it, refills it and returns this same
    ''' object, so a table a caller kept from an earlier call is emptied and refilled by the next
    ''' call.
    ''' </summary>
    Private dtconsultar As New DataTable("CONSULTAR")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' cmd and sqlc are created once and reused by every query of this instance; each method points
    ''' cmd at sqlc again before running.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub
    Public Function dsconsulta(ByVal codigo As Long) As DataTable
        ' Fill appends to rows already present, so without this a second call would return the
        ' previous item's row too. Columns are kept from the first Fill, and later fills with the
        ' same column names reuse them.
        dtconsultar.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Each ISNULL subquery is correlated on one foreign key of the TPYSTOCK row, so a movement
        ' the item never had comes back as '' instead of NULL. Style 103 in CONVERT gives
        ' dd/mm/yyyy text. TIPOAJUSTE 1 gives 'ENMAS', 0 gives 'ENMENOS', and any other value
        ' makes the CASE NULL, which ISNULL turns into ''. codigo is a Long, so it is written into
        ' the text as plain digits.
        sql = "SELECT TPY.NUMPTY, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C WHERE C.CODCOMPRA = TPY.CODCOMPRA),'') AS FECHACOMPRA, " & _
                    "ISNULL((SELECT C.NUMCOMPRA FROM COMPRAS C WHERE C.CODCOMPRA = TPY.CODCOMPRA),'') AS MUMCOMPRA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), V.FECHAVENTA,103) FROM VENTAS V WHERE V.CODVENTA = TPY.CODVENTA),'') AS FECHAVENTA, " & _
                    "ISNULL((SELECT V.NUMVENTA FROM VENTAS V WHERE V.CODVENTA = TPY.CODVENTA),'') AS NUMVENTA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = TPY.CODAJUSTE),'') AS FECHAAJUSTE, " & _
                    "ISNULL((SELECT A.NUMAJUSTE FROM AJUSTE A WHERE A.CODAJUSTE = TPY.CODAJUSTE),'') AS NUMAJUSTE, " & _
                    "ISNULL((SELECT 'TIPOAJUSTE' = CASE WHEN A.TIPOAJUSTE = 1 THEN 'ENMAS' WHEN A.TIPOAJUSTE = 0 THEN 'ENMENOS' END FROM AJUSTE A WHERE A.CODAJUSTE = TPY.CODAJUSTE),'') AS TIPOAJUSTE, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = TPY.CODTRANSFERENCIA),'') AS FECHATRANSFERECIA, " & _
                    "ISNULL((SELECT T.NUMTRANSFERENCIA FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = TPY.CODTRANSFERENCIA),'') AS NUMTRANSFERENCIA, " & _
                    "ISNULL((SELECT C.NUMCLIENTE FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = TPY.CODVENTA),'') AS NUMCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(C.APELLIDO) +' '+ RTRIM(C.NOMBRE) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = TPY.CODVENTA),'') AS DESCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(C.DIRENVIO) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = TPY.CODVENTA),'') AS DIRENVIO, " & _
                    "S.NUMSUCURSAL AS NUMSUCURSAL, " & _
                    "S.DESSUCURSAL AS DESSUCURSAL " & _
                    "FROM TPYSTOCK TPY " & _
                    "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = TPY.CODSUCURSAL " & _
                    "WHERE TPY.CODTPY = " & codigo & " "
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' A new adapter is built around the shared cmd on each call, so it always runs the sql
            ' just assigned.
            da = New SqlDataAdapter(cmd)
            ' If no TPYSTOCK row has this code, Fill adds nothing and an empty table is returned.
            ' The same happens if the row's CODSUCURSAL has no SUCURSAL row, because of the inner
            ' join.
            da.Fill(dtconsultar)
        Catch ex As Exception
            ' Execution continues to Finally and the return. The caller gets a table rather than
            ' an exception and cannot tell a failure from a code with no match.
            MsgBox(ex.ToString)
        Finally
            ' Runs on success and on failure alike; after an error it runs only once the message
            ' box has been dismissed.
            ser.Cerrar(sqlc)
        End Try
        Return dtconsultar
    End Function
    ''' <summary>
    ''' Returns an open reader over the history row of a TPY item. Unlike dsconsulta, it hands
    ''' ownership of sqlc to the caller on success.
    ''' </summary>
    Public Function drconsulta(ByVal codigo As Long) As SqlDataReader
        ser.Abrir(sqlc)
        sql = ""
        ' Differs from dsconsulta's query in three ways. NUMCLIENTE is trimmed. DIRENVIO is left
        ' out. NUMPROVEEDOR and DESPROVEEDOR are added by joining PROVEEDOR through the item's
        ' COMPRAS row. Names are built as APELLIDO, a space, then NOMBRE, with an outer RTRIM. For
        ' example, 'ABC  ' and 'XY ' give 'ABC XY', and a blank NOMBRE leaves no trailing space.
        sql = "SELECT TPY.NUMPTY, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C WHERE C.CODCOMPRA = TPY.CODCOMPRA),'') AS FECHACOMPRA, " & _
                    "ISNULL((SELECT C.NUMCOMPRA FROM COMPRAS C WHERE C.CODCOMPRA = TPY.CODCOMPRA),'') AS NUMCOMPRA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), V.FECHAVENTA,103) FROM VENTAS V WHERE V.CODVENTA = TPY.CODVENTA),'') AS FECHAVENTA, " & _
                    "ISNULL((SELECT V.NUMVENTA FROM VENTAS V WHERE V.CODVENTA = TPY.CODVENTA),'') AS NUMVENTA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = TPY.CODAJUSTE),'') AS FECHAAJUSTE, " & _
                    "ISNULL((SELECT A.NUMAJUSTE FROM AJUSTE A WHERE A.CODAJUSTE = TPY.CODAJUSTE),'') AS NUMAJUSTE, " & _
                    "ISNULL((SELECT 'TIPOAJUSTE' = CASE WHEN A.TIPOAJUSTE = 1 THEN 'ENMAS' WHEN A.TIPOAJUSTE = 0 THEN 'ENMENOS' END FROM AJUSTE A WHERE A.CODAJUSTE = TPY.CODAJUSTE),'') AS TIPOAJUSTE, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = TPY.CODTRANSFERENCIA),'') AS FECHATRANSFERECIA, " & _
                    "ISNULL((SELECT T.NUMTRANSFERENCIA FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = TPY.CODTRANSFERENCIA),'') AS NUMTRANSFERENCIA, " & _
                    "ISNULL((SELECT RTRIM(C.NUMCLIENTE) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = TPY.CODVENTA),'') AS NUMCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(RTRIM(C.APELLIDO) +' '+ RTRIM(C.NOMBRE)) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = TPY.CODVENTA),'') AS DESCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(NUMPROVEEDOR) FROM PROVEEDOR PRO, COMPRAS C WHERE C.CODPROVEEDOR = PRO.CODPROVEEDOR AND C.CODCOMPRA = TPY.CODCOMPRA),'') AS NUMPROVEEDOR, " & _
                    "ISNULL((SELECT RTRIM(RTRIM(APELLIDO)+' '+RTRIM(NOMBRE)) FROM PROVEEDOR PRO, COMPRAS C WHERE C.CODPROVEEDOR = PRO.CODPROVEEDOR AND C.CODCOMPRA = TPY.CODCOMPRA),'') AS DESPROVEEDOR, " & _
                    "S.NUMSUCURSAL AS NUMSUCURSAL, " & _
                    "S.DESSUCURSAL AS DESSUCURSAL " & _
                    "FROM TPYSTOCK TPY " & _
                    "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = TPY.CODSUCURSAL " & _
                    "WHERE TPY.CODTPY = " & codigo & " "
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' The Finally block leaves sqlc open because the returned reader still reads through
            ' it. Whoever gets the reader is left to close it, and closing it also closes sqlc.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            ' After an error the message box is shown, sqlc is closed and Nothing is returned.
            dr = Nothing
            ' Closing comes before MsgBox, so the connection is not held while the modal message
            ' box waits for the user.
            ser.Cerrar(sqlc)
            MsgBox(ex.ToString)
        Finally

        End Try
        ' The reader starts before its first row, so callers must call Read and must also check
        ' for Nothing. A code with no matching row yields a reader whose first Read returns False.
        Return dr
    End Function
    ''' <summary>
    ''' Same contract as drconsulta, for SIM card stock.
    ''' </summary>
    Public Function drSimcard(ByVal codigo As Long) As SqlDataReader
        ser.Abrir(sqlc)
        sql = ""
        ' Uses the same column list as drconsulta, except that the first column is NUMSINCARD.
        ' Rows come from SIMCCARDSTOCK, matched on CODSIMCARD.
        sql = "SELECT SIM.NUMSINCARD, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C WHERE C.CODCOMPRA = SIM.CODCOMPRA),'') AS FECHACOMPRA, " & _
                    "ISNULL((SELECT C.NUMCOMPRA FROM COMPRAS C WHERE C.CODCOMPRA = SIM.CODCOMPRA),'') AS NUMCOMPRA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), V.FECHAVENTA,103) FROM VENTAS V WHERE V.CODVENTA = SIM.CODVENTA),'') AS FECHAVENTA, " & _
                    "ISNULL((SELECT V.NUMVENTA FROM VENTAS V WHERE V.CODVENTA = SIM.CODVENTA),'') AS NUMVENTA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = SIM.CODAJUSTE),'') AS FECHAAJUSTE, " & _
                    "ISNULL((SELECT A.NUMAJUSTE FROM AJUSTE A WHERE A.CODAJUSTE = SIM.CODAJUSTE),'') AS NUMAJUSTE, " & _
                    "ISNULL((SELECT 'TIPOAJUSTE' = CASE WHEN A.TIPOAJUSTE = 1 THEN 'ENMAS' WHEN A.TIPOAJUSTE = 0 THEN 'ENMENOS' END FROM AJUSTE A WHERE A.CODAJUSTE = SIM.CODAJUSTE),'') AS TIPOAJUSTE, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = SIM.CODTRANSFERENCIA),'') AS FECHATRANSFERECIA, " & _
                    "ISNULL((SELECT T.NUMTRANSFERENCIA FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = SIM.CODTRANSFERENCIA),'') AS NUMTRANSFERENCIA, " & _
                    "ISNULL((SELECT RTRIM(C.NUMCLIENTE) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = SIM.CODVENTA),'') AS NUMCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(RTRIM(C.APELLIDO) +' '+ RTRIM(C.NOMBRE)) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = SIM.CODVENTA),'') AS DESCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(NUMPROVEEDOR) FROM PROVEEDOR PRO, COMPRAS C WHERE C.CODPROVEEDOR = PRO.CODPROVEEDOR AND C.CODCOMPRA = SIM.CODCOMPRA),'') AS NUMPROVEEDOR, " & _
                    "ISNULL((SELECT RTRIM(RTRIM(APELLIDO)+' '+RTRIM(NOMBRE)) FROM PROVEEDOR PRO, COMPRAS C WHERE C.CODPROVEEDOR = PRO.CODPROVEEDOR AND C.CODCOMPRA = SIM.CODCOMPRA),'') AS DESPROVEEDOR, " & _
                    "S.NUMSUCURSAL AS NUMSUCURSAL, " & _
                    "S.DESSUCURSAL AS DESSUCURSAL " & _
                    "FROM SIMCCARDSTOCK SIM " & _
                    "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = SIM.CODSUCURSAL " & _
                    "WHERE SIM.CODSIMCARD = " & codigo & " "
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' On success, sqlc is released only when the caller closes this reader.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            dr = Nothing
            ' As in drconsulta, sqlc is closed before the message box appears and Nothing is
            ' returned.
            ser.Cerrar(sqlc)
            MsgBox(ex.ToString)
        Finally

        End Try
        ' Either an open reader or Nothing; callers must test for Nothing before calling Read.
        Return dr
    End Function
    ''' <summary>
    ''' Same contract as drconsulta, for equipment stock.
    ''' </summary>
    Public Function drequipos(ByVal codigo As Long) As SqlDataReader
        ser.Abrir(sqlc)
        sql = ""
        ' Uses the same column list as drconsulta, except that the first column is ESN. Rows come
        ' from EQUIPOSSTOCK, matched on CODEQUIPO.
        sql = "SELECT ESN.ESN, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C WHERE C.CODCOMPRA = ESN.CODCOMPRA),'') AS FECHACOMPRA, " & _
                    "ISNULL((SELECT C.NUMCOMPRA FROM COMPRAS C WHERE C.CODCOMPRA = ESN.CODCOMPRA),'') AS NUMCOMPRA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), V.FECHAVENTA,103) FROM VENTAS V WHERE V.CODVENTA = ESN.CODVENTA),'') AS FECHAVENTA, " & _
                    "ISNULL((SELECT V.NUMVENTA FROM VENTAS V WHERE V.CODVENTA = ESN.CODVENTA),'') AS NUMVENTA, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10), A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = ESN.CODAJUSTE),'') AS FECHAAJUSTE, " & _
                    "ISNULL((SELECT A.NUMAJUSTE FROM AJUSTE A WHERE A.CODAJUSTE = ESN.CODAJUSTE),'') AS NUMAJUSTE, " & _
                    "ISNULL((SELECT 'TIPOAJUSTE' = CASE WHEN A.TIPOAJUSTE = 1 THEN 'ENMAS' WHEN A.TIPOAJUSTE = 0 THEN 'ENMENOS' END FROM AJUSTE A WHERE A.CODAJUSTE = ESN.CODAJUSTE),'') AS TIPOAJUSTE, " & _
                    "ISNULL((SELECT CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = ESN.CODTRANSFERENCIA),'') AS FECHATRANSFERECIA, " & _
                    "ISNULL((SELECT T.NUMTRANSFERENCIA FROM TRANFERENCIA T WHERE T.CODTRANSFERENCIA = ESN.CODTRANSFERENCIA),'') AS NUMTRANSFERENCIA, " & _
                    "ISNULL((SELECT RTRIM(C.NUMCLIENTE) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = ESN.CODVENTA),'') AS NUMCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(RTRIM(C.APELLIDO) +' '+ RTRIM(C.NOMBRE)) FROM CLIENTES C, VENTAS V WHERE C.CODCLIENTE = V.CODCLIENTE AND V.CODVENTA = ESN.CODVENTA),'') AS DESCLIENTE, " & _
                    "ISNULL((SELECT RTRIM(NUMPROVEEDOR) FROM PROVEEDOR PRO, COMPRAS C WHERE C.CODPROVEEDOR = PRO.CODPROVEEDOR AND C.CODCOMPRA = ESN.CODCOMPRA),'') AS NUMPROVEEDOR, " & _
                    "ISNULL((SELECT RTRIM(RTRIM(APELLIDO)+' '+RTRIM(NOMBRE)) FROM PROVEEDOR PRO, COMPRAS C WHERE C.CODPROVEEDOR = PRO.CODPROVEEDOR AND C.CODCOMPRA = ESN.CODCOMPRA),'') AS DESPROVEEDOR, " & _
                    "S.NUMSUCURSAL AS NUMSUCURSAL, " & _
                    "S.DESSUCURSAL AS DESSUCURSAL " & _
                    "FROM EQUIPOSSTOCK ESN " & _
                    "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = ESN.CODSUCURSAL " & _
                    "WHERE ESN.CODEQUIPO = " & codigo & " "
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' With CloseConnection, closing this reader is what releases sqlc, since no code in
            ' this method closes it on success.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            ' This method has no Finally, so on error sqlc is closed here and Nothing is returned.
            dr = Nothing
            ser.Cerrar(sqlc)
            MsgBox(ex.ToString)
        End Try
        ' Either an open reader or Nothing; callers must test for Nothing before calling Read.
        Return dr
    End Function
End Class
