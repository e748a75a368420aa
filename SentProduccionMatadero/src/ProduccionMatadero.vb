' Records a slaughterhouse production run and its stock effects in one database transaction.
' Insertar writes a header row, then input lines from dtOrigenCosto, then output lines from
' dtDetalle, adjusting branch stock and product costs as it goes; Eliminar reverses those stock
' changes and then deletes the rows. The DsRecorrer functions read data back into class-level
' DataTables. Every method shares one connection, one command, the sql string and the scratch
' fields, so calls on one instance must not overlap. Numbers arrive as comma-decimal text and are
' normalised before ANumero parses them.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Globalization
Public Class ProduccionMatadero
    ''' <summary>
    ''' Its Validar_Tabla return value is used as the branch whose stock a source purchase or
    ''' transfer line affects.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    ''' <summary>
    ''' InsertarTabla receives cmd, so the audit row is written inside the caller's transaction and
    ''' is rolled back with it.
    ''' </summary>
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' The connection, command and transaction are shared by every method; each method rebinds
    ''' cmd.Connection before use.
    ''' </summary>
    Dim sqlc As New SqlConnection
    Dim cmd As New SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' The DsRecorrer functions clear and refill these tables on each call and return the same
    ''' object, so an earlier result changes when the function is called again. Insertar and
    ''' Eliminar take parameters with the same names, which hide the dtDetalle and dtOrigenCosto
    ''' fields there.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtOrigenCosto As New DataTable("ORIGENCOSTO")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    Dim i As Integer
    ''' <summary>
    ''' Set by Insertar from the header insert and written into every input and output row that
    ''' follows.
    ''' </summary>
    Dim codProduccion As Long
    Dim codCompra As String
    Dim codTransferencia As String
    Dim cantidad As String
    Dim peso As String
    Dim costo As String
    Dim precio As String

    ''' <summary>
    ''' Parses with invariant culture, so "." is the decimal separator: "1234.50" gives 1234.50.
    ''' Empty or non-numeric text throws, and inside Insertar or Eliminar that exception causes a
    ''' rollback.
    ''' </summary>
    Private Function ANumero(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

#Region "Nuevo"
    ''' <summary>
    ''' Saves a new production and returns True only if every statement and the audit row succeed
    ''' and the transaction commits; any exception rolls everything back and returns False.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, _
      ByVal codSucursal As Long, ByVal codMoneda As Long, _
      ByVal numProduccion As Long, ByVal fechaProduccion As String, _
      ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
      ByVal dtOrigenCosto As DataTable, ByVal dtDetalle As DataTable) As Boolean
        ser.Abrir(sqlc)
        ' BeginTransaction needs an open connection, so ser.Abrir must come first; the same name
        ' is passed to Rollback below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProduccionMatadero")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim codSucursal_Cabecera As Long
            sql = ""

            ' One batch computes the next CODPRODUCCION and NUMPRODUCCION as the current maximum
            ' plus 1 (1 on an empty table), inserts the header and selects the new code back. The
            ' stored number comes from @NUMERO; the numProduccion argument only reaches the audit
            ' row.
            sql = " DECLARE @CODIGO AS NUMERIC(18), " & vbCrLf & _
                  "               @NUMERO AS NUMERIC(18) " & vbCrLf & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCCION), 0) + 1 FROM PRODUCCIONMATADERO) " & vbCrLf & _
                  "       SET @NUMERO = (SELECT ISNULL(MAX(NUMPRODUCCION), 0) + 1 FROM PRODUCCIONMATADERO) " & vbCrLf & _
                  " INSERT INTO PRODUCCIONMATADERO(CODPRODUCCION, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
                  " CODSUCURSAL, CODMONEDA, NUMPRODUCCION, FECHAPRODUCCION, COTIZACION1, COTIZACION2, FECGRA) " & vbCrLf & _
                  " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & vbCrLf & _
                  codMoneda & ", @NUMERO, @FECHAPRODUCCION, @COTIZACION1, @COTIZACION2, " & vbCrLf & _
                  " GETDATE()) " & vbCrLf & _
                  " SELECT @CODIGO AS CODIGO "

            cmd.Parameters.Clear()
            ' The date goes to the server as text, so the server's conversion rules decide how it
            ' is read.
            cmd.Parameters.Add("@FECHAPRODUCCION", SqlDbType.VarChar).Value = fechaProduccion
            cmd.Parameters.AddWithValue("@COTIZACION1", ANumero(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", ANumero(cotizacion2))
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' The reader is closed before the loops run because the shared connection executes
            ' further commands.
            If dr.HasRows Then
                dr.Read()
                codProduccion = dr("CODIGO")
                dr.Close()
            End If

            For i = 0 To dtOrigenCosto.Rows.Count - 1
                ' "0" in either code column means the line has no source document, matching the 0
                ' placeholders that DsRecorrerOrigenCosto returns. A line with both codes at 0 is
                ' stored with both as NULL.
                If dtOrigenCosto.Rows(i).Item("CODCOMPRA") = "0" Then
                    codCompra = "NULL"
                Else
                    codCompra = dtOrigenCosto.Rows(i).Item("CODCOMPRA")
                End If
                If dtOrigenCosto.Rows(i).Item("CODTRANSFERENCIA") = "0" Then
                    codTransferencia = "NULL"
                Else
                    codTransferencia = dtOrigenCosto.Rows(i).Item("CODTRANSFERENCIA")
                End If
                cantidad = dtOrigenCosto.Rows(i).Item("CANTIDAD")
                ' Dots are removed as thousands separators, then the comma becomes the decimal
                ' point: "1.234,50" becomes "1234.50" and then 1234.50. Input must therefore be
                ' comma-decimal text, because "1234.50" would turn into 123450.
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                peso = dtOrigenCosto.Rows(i).Item("PESO")
                peso = peso.Replace(".", "")
                peso = peso.Replace(",", ".")
                costo = dtOrigenCosto.Rows(i).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' LINEANUMERO is i + 1, so lines are numbered from 1 in the table's row order, and
                ' DsRecorrerOrigenCosto sorts by this value.
                sql = " INSERT INTO PRODUCCIONMATADEROINGRESO(CODPRODUCCION, LINEANUMERO, " & vbCrLf & _
                  " CODCOMPRA, CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD, PESO, COSTO, FECGRA) " & vbCrLf & _
                  " VALUES(" & codProduccion & ", " & (i + 1) & ", @CODCOMPRA, @CODTRANSFERENCIA, " & vbCrLf & _
                  "@CODPRODUCTO, @CANTIDAD, @PESO, @COSTO, GETDATE()) " & _
                 vbCrLf

                '/*****PARA ACTUALIZAR STOCK*******/
                If (codCompra <> "NULL") Or (codTransferencia <> "NULL") Then 'Si es Ingreso por Compra
                    ' When a line has both codes, the transfer lookup runs second and its branch
                    ' is the one used.
                    If (codCompra <> "NULL") Then
                        codSucursal_Cabecera = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", "CODCOMPRA", codCompra, codEmpresa)
                    End If
                    If (codTransferencia <> "NULL") Then
                        codSucursal_Cabecera = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                    End If

                    ' This decrement is appended to the insert batch, so both statements run in
                    ' one ExecuteNonQuery and share @CANTIDAD and @CODPRODUCTO. A line with no
                    ' source document only inserts its row.
                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                    "WHERE CODSUCURSAL = " & codSucursal_Cabecera & " " & _
                    "AND CODPRODUCTO = @CODPRODUCTO " & _
                    vbCrLf
                End If
                '/********************************************/

                cmd.Parameters.Clear()
                ' The "NULL" text marker becomes DBNull.Value, so the column is written as a real
                ' NULL.
                cmd.Parameters.AddWithValue("@CODCOMPRA", If(codCompra = "NULL", CObj(DBNull.Value), CObj(codCompra)))
                cmd.Parameters.AddWithValue("@CODTRANSFERENCIA", If(codTransferencia = "NULL", CObj(DBNull.Value), CObj(codTransferencia)))
                ' AddWithValue infers the SQL type from the cell's .NET type.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtOrigenCosto.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ANumero(cantidad))
                cmd.Parameters.AddWithValue("@PESO", ANumero(peso))
                cmd.Parameters.AddWithValue("@COSTO", ANumero(costo))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            '/********DETALLE*******/

            For i = 0 To dtDetalle.Rows.Count - 1
                ' Only output rows with a positive quantity are saved. CDec converts with the
                ' current culture, unlike ANumero.
                If CDec(dtDetalle.Rows(i).Item("CANTIDAD")) > 0 Then
                    cantidad = dtDetalle.Rows(i).Item("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")
                    costo = dtDetalle.Rows(i).Item("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")
                    precio = dtDetalle.Rows(i).Item("PRECIO")
                    precio = precio.Replace(".", "")
                    precio = precio.Replace(",", ".")

                    sql = ""
                    '/********************************************/
                    '/**ACTUALIZACION DEL STOCK/
                    sql = " INSERT INTO PRODUCCIONMATADEROSALIDA(CODPRODUCCION, CODPRODUCTO, CANTIDAD, COSTO, PRECIO) " & vbCrLf & _
                        " VALUES(" & codProduccion & ", @CODPRODUCTO, @CANTIDAD, " & _
                        vbCrLf & "@COSTO, @PRECIO) " & _
                        "IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & _
                                    "WHERE CODPRODUCTO = @CODPRODUCTO " & _
                                    "AND CODSUCURSAL = " & codSucursal & ") " & _
                                    vbCrLf & _
                        "BEGIN " & _
                        "   UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                        "   WHERE CODPRODUCTO = @CODPRODUCTO " & _
                        "   AND CODSUCURSAL = " & codSucursal & " " & _
                        "END " & _
                        vbCrLf & _
                        "ELSE " & _
                        "BEGIN " & _
                        "   INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, " & _
                        "   STOCKINICIAL, ULTIMOINVENTARIO,FECGRA) " & _
                        "   VALUES( @CODPRODUCTO, " & codSucursal & ", " & _
                        "@CANTIDAD, 0, '01/01/1900', GETDATE()) " & _
                        "END " & _
                        vbCrLf & _
                        "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @COSTO, COSTOPP = @COSTO " & _
                        "WHERE CODPRODUCTO = @CODPRODUCTO" & _
                        vbCrLf
                    '/*********************************************/

                    cmd.Parameters.Clear()
                    ' @CODPRODUCTO appears several times in the batch but is bound once.
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtDetalle.Rows(i).Item("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CANTIDAD", ANumero(cantidad))
                    cmd.Parameters.AddWithValue("@COSTO", ANumero(costo))
                    cmd.Parameters.AddWithValue("@PRECIO", ANumero(precio))
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next


            ' Clearing the parameters leaves a clean command for the audit insert; Eliminar passes
            ' 0, 0, 1 in the positions where this call passes 1, 0, 0.
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Producción de Mataderos", numProduccion, fechaProduccion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            ' Commit happens only after every line and the audit row succeed, so a partial
            ' production is never kept.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' Rolling back by the transaction's name undoes the whole transaction. If the
                ' rollback itself throws, the method still returns False.
                myTrans.Rollback("InsertarProduccionMatadero")
            Catch
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Finally runs on every return path, so the shared connection is released after both
            ' success and failure.
            ser.Cerrar(sqlc)
        End Try
    End Function
#End Region

#Region "Eliminar"
    ''' <summary>
    ''' Undoes a production in one transaction and returns True on commit. The tables are expected
    ''' to have the columns produced by DsRecorrerDetalle and DsRecorrerOrigenCosto, with 0
    ''' placeholders for missing codes.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numCodigo As String, ByVal descripcion As String, _
   ByVal CodUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, _
   ByVal dtDetalle As DataTable, ByVal dtOrigenCosto As DataTable) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProduccionMatadero")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim codSucursal_Cabecera As Long
            sql = ""

            '/************DETALLE*************/
            '/***ACTUALIZAR STOCK***/
            For i = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                ' Each row runs on its own with fresh parameters, unlike the batched origin
                ' updates below.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                "WHERE CODSUCURSAL = " & codSucursal & " " & _
                "AND CODPRODUCTO = @CODPRODUCTO " & _
                vbCrLf
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", ANumero(cantidad))
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtDetalle.Rows(i).Item("CODPRODUCTO"))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            '/*******************************************/

            '/***********ORIGEN DE COSTO**************/
            '/******ACTUALIZAR STOCK*****/
            sql = ""
            For i = 0 To dtOrigenCosto.Rows.Count - 1

                ' Codes are compared as text against "0", the placeholder DsRecorrerOrigenCosto
                ' returns for a missing source.
                codCompra = dtOrigenCosto.Rows(i).Item("CODCOMPRA")
                codTransferencia = dtOrigenCosto.Rows(i).Item("CODTRANSFERENCIA")
                cantidad = CStr(dtOrigenCosto.Rows(i).Item("CANTIDAD")).Replace(".", "").Replace(",", ".")
                If (codCompra <> "0") Or (codTransferencia <> "0") Then 'Si es Ingreso por Compra
                    If codCompra <> "0" Then
                        codSucursal_Cabecera = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", "CODCOMPRA", codCompra, codEmpresa)
                    End If
                    If codTransferencia <> "0" Then
                        codSucursal_Cabecera = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                    End If

                    ' The quantity text is placed directly into the statement, so it must already
                    ' use a dot decimal after normalisation. Statements build up in sql and run
                    ' once after the loop, and indirect-cost lines add nothing.
                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & " " & _
                    "WHERE CODSUCURSAL = " & codSucursal_Cabecera & " " & _
                    "AND CODPRODUCTO = " & dtOrigenCosto.Rows(i).Item("CODPRODUCTO") & " " & _
                    vbCrLf
                End If
            Next
            '/***************************/

            If sql <> "" Then cmd.CommandText = sql : cmd.ExecuteNonQuery()
            ' Rows are deleted child tables first and the header last, all keyed by the production
            ' code.
            sql = "DELETE FROM PRODUCCIONMATADEROSALIDA WHERE CODPRODUCCION = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM PRODUCCIONMATADEROINGRESO WHERE CODPRODUCCION = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM PRODUCCIONMATADERO WHERE CODPRODUCCION = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()
            ' The audit row goes through the same cmd, so it is rolled back with the rest.
            auditoria.InsertarTabla("Producción de Mataderos", numCodigo, descripcion, 0, 0, 1, CodUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' Any failure, including in stock updates, undoes every change and returns False.
                myTrans.Rollback("EliminarProduccionMatadero")
            Catch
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

#Region "Combos"
    ''' <summary>
    ''' The codigo argument filters by CODEMPRESA, so this returns every production code of one
    ''' company. Errors are swallowed and the table is returned as filled so far, possibly empty.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODPRODUCCION FROM PRODUCCIONMATADERO WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""

        ' Returns the header joined with its branch and currency; style 103 formats FECHA as
        ' dd/mm/yyyy text. Productions whose branch or currency row is missing are excluded by the
        ' inner joins.
        sql = " SELECT S.CODSUCURSAL AS CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
    " M.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
    " P.NUMPRODUCCION, CONVERT(VARCHAR(10), P.FECHAPRODUCCION, 103) AS FECHA, P.COTIZACION1, P.COTIZACION2 " & _
    " FROM PRODUCCIONMATADERO P INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
    " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
    " WHERE CODPRODUCCION = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    Public Function DsRecorrerProductos(ByVal codFamilia As Long, ByVal codEmpresa As Long, ByVal codTipoCliente As Long, ByVal codMoneda As Long) As DataTable
        dtProducto.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Lists a family's products that have a priority-1 price for the given client type and
        ' currency, keeping only prices above zero.
        sql = "SELECT P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, PR.PRECIOVENTA AS PRECIO " & _
              "FROM PRODUCTOS P INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE P.CODEMPRESA = " & codEmpresa & " AND P.CODFAMILIA = " & codFamilia & " AND PR.CODTIPOCLIENTE = " & codTipoCliente & " " & _
              "AND PR.CODPRIORIDAD = 1 AND PR.CODMONEDA = " & codMoneda & " " & _
              "AND PR.PRECIOVENTA > 0 " & _
              "ORDER BY CODIGOBARRA"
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

    Public Function DsRecorrerOrigenCosto(ByVal codigo As Long) As DataTable
        dtOrigenCosto.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Three unions rebuild the input lines: lines from purchases, lines from transfers, and
        ' lines with neither, labelled 'Costo indirecto'. Missing codes are emitted as 0, which is
        ' the form Insertar and Eliminar read as "no source". The final ORDER BY sorts the
        ' combined result by line number.
        sql = " SELECT P.LINEANUMERO AS LINEANUMERO, P.CODCOMPRA AS CODCOMPRA, 0 AS CODTRANSFERENCIA, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " 'Compra' AS TIPO, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
              " FROM PRODUCCIONMATADEROINGRESO P INNER JOIN COMPRAS C ON C.CODCOMPRA = P.CODCOMPRA " & _
              " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
              " WHERE P.CODPRODUCCION = " & codigo & _
              " UNION ALL " & _
              " SELECT P.LINEANUMERO AS LINEANUMERO, 0 AS CODCOMPRA, P.CODTRANSFERENCIA AS CODTRANSFERENCIA, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
              " 'Transferencia' AS TIPO, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
              " FROM PRODUCCIONMATADEROINGRESO P INNER JOIN TRANFERENCIA TR ON TR.CODTRANSFERENCIA = P.CODTRANSFERENCIA " & _
              " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
              " WHERE P.CODPRODUCCION = " & codigo & _
              " UNION ALL " & _
              " SELECT P.LINEANUMERO AS LINEANUMERO, 0 AS CODCOMPRA, 0 AS CODTRANSFERENCIA, " & _
              " '' AS COMPROBANTE, '' AS NUMERO, " & _
              " 'Costo indirecto' AS TIPO, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
              " FROM PRODUCCIONMATADEROINGRESO P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " WHERE CODCOMPRA IS NULL " & _
              " AND CODTRANSFERENCIA IS NULL " & _
              " AND P.CODPRODUCCION = " & codigo & _
              " ORDER BY LINEANUMERO "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors here are shown to the user and an empty or partial table is returned.
            da.Fill(dtOrigenCosto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtOrigenCosto
    End Function

    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' TOTAL is computed per row, so quantity 3 at cost 10.5 gives 31.5. Rows are sorted by
        ' barcode rather than by entry order.
        sql = " SELECT P.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD, P.COSTO, P.PRECIO, (P.CANTIDAD * P.COSTO) AS TOTAL " & _
              " FROM PRODUCCIONMATADEROSALIDA P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " WHERE P.CODPRODUCCION = " & codigo & "  ORDER BY CODIGOBARRA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are swallowed, so a failed read returns an empty table.
            da.Fill(dtDetalle)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function
#End Region

End Class
