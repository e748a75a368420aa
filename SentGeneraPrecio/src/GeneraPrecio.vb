' Builds sale price lists in SQL Server by reading a base list's PRECIO rows and writing prices
' raised by a percentage into a target list. Each write method opens the instance's connection,
' starts a named transaction, runs T-SQL cursor batches through the shared command, writes an
' audit entry through that same command, and then commits. ActualizarPrecio also walks TIPOLISTA
' links two levels down, so lists based on the updated list, and lists based on those, are
' recomputed from their stored percentages in the same transaction. Insertar fills a list from its
' base and converts between currencies when they differ. Two read methods refill DataTables held
' in fields. The connection, command, transaction and tables are all instance fields, so calls on
' one instance must not overlap.
Imports System.Data.sqlclient


Public Class GeneraPrecio


    Private funcion As New Funcion.Funcion
    Private Auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD

    ''' <summary>
    ''' One connection, command and transaction per instance are shared by every method. Each method
    ''' opens sqlc through ser.Abrir and closes it through ser.Cerrar in its own Finally block.
    ''' </summary>
    Private sqlc As New SqlClient.SqlConnection
    Private cmd As New SqlClient.SqlCommand
    ''' <summary>
    ''' Set by BeginTransaction in each write method. It must be assigned to cmd.Transaction before
    ''' any command runs on the connection, because SqlClient refuses to run a command that lacks
    ''' the pending local transaction.
    ''' </summary>
    Private myTrans As System.Data.SqlClient.SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' Both tables live as long as the instance and are returned by reference. A later call to the
    ''' same read method clears and refills the table a caller already holds.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    Dim ds As DataSet
    Dim dt As DataTable

    ''' <summary>
    ''' Returns True only after Commit. On any exception it shows the error, rolls back every price
    ''' written so far and returns False. The cotizacion and codmoneda arguments reach the database
    ''' only through the audit text.
    ''' </summary>
    Public Function ActualizarPrecio(ByVal Codigo_Usuario As Long, _
                                     ByVal Codigo_Empresa As Long, _
                                     ByVal codlista As Integer, _
                                     ByVal codsucursal As Integer, _
                                     ByVal cotizacion As String, _
                                     ByVal codlistabase As Integer, _
                                     ByVal codmoneda As String, _
                                     ByVal porcentaje As String, _
                                     ByVal redondeo As String) As Boolean

        Dim i As Integer

        ' The connection must be open before BeginTransaction, so this call has to come first.
        ser.Abrir(sqlc)

        ' Dt1 receives the lists whose base is codlista. Dt2 receives the lists whose base is one
        ' of those.
        Dim Dt1 As New DataTable
        Dim Dt2 As New DataTable

        ' The name given here is the one passed to Rollback in the Catch block.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizarPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            '******************GENERANDO NUEVOS PRECIOS DE LA LISTA SELECCIONADA
            sql = ""
            ' For every PRECIO row of the base list that has matching PRODUCTOS and TIPOLISTA
            ' rows, this batch updates the product's row in the target list, or inserts one if it
            ' is missing. Example: a base price of 100000 with a 10 percent rise gives 100000 +
            ' 10000 = 110000. Updated rows get ESTADO 2 and inserted rows get ESTADO 0. A STATIC
            ' cursor reads from a snapshot, so the inserts made inside the loop do not change
            ' which rows it visits.
            sql = " DECLARE @LISTAPRECIO NUMERIC(9), @LISTAPRECIOBASE NUMERIC(9), @PORCENTAJEAUMENTO NUMERIC(18,5), " & _
                  " @CODMONEDALISTA NUMERIC(9), @COTIZACION AS NUMERIC(18,5), @CODSUCURSALLISTA NUMERIC(9), " & _
                  " @CODUSUARIO NUMERIC(9), @CODEMPRESA NUMERIC(9), @CODLISTA NUMERIC(9), @CODLISTABASE NUMERIC(9) " & _
                  " DECLARE  @CODMONEDA NUMERIC(9), @CODPRODUCTO NUMERIC(9), " & _
                  " @PRECIO NUMERIC(18,5), @PRECIONETO NUMERIC(18,5), " & _
                  " @PORCENTAJE NUMERIC(9), @REDONDEO NUMERIC(5) " & _
                  " SET @LISTAPRECIO = " & codlista & " " & _
                  " SET @LISTAPRECIOBASE = " & codlistabase & " " & _
                  " SET @PORCENTAJEAUMENTO = @PORCENTAJEPARAM " & _
                  " SET @REDONDEO = @REDONDEOPARAM " & _
                  " SET @CODEMPRESA = " & Codigo_Empresa & " " & _
                  " SET @CODUSUARIO = " & Codigo_Usuario & " " & _
                  " SET @CODSUCURSALLISTA = " & codsucursal & " " & _
                  " DECLARE CURSORPRECIO CURSOR STATIC FOR " & _
                  " SELECT PR.CODMONEDA, PR.CODPRODUCTO, PR.CODLISTA, PR.CODLISTABASE, PR.PRECIOVENTA " & _
                  " FROM PRECIO PR " & _
                  " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PR.CODPRODUCTO " & _
                  " INNER JOIN TIPOLISTA TL ON TL.CODLISTA = PR.CODLISTA " & _
                  " WHERE PR.CODLISTA = @LISTAPRECIOBASE " & _
                  " ORDER BY PR.CODLISTA, PR.CODMONEDA, P.CODIGOBARRA " & _
                  " OPEN CURSORPRECIO " & _
                  " FETCH NEXT FROM CURSORPRECIO INTO @CODMONEDA, @CODPRODUCTO, @CODLISTA, @CODLISTABASE, @PRECIO " & _
                  " WHILE @@FETCH_STATUS = 0 " & _
                  " BEGIN " & _
                  " IF EXISTS(SELECT PRECIOVENTA  FROM PRECIO WHERE CODLISTA = @LISTAPRECIO AND CODPRODUCTO = @CODPRODUCTO) " & _
                  " BEGIN " & _
                  " SET @PRECIONETO = ROUND(@PRECIO + (@PRECIO * @PORCENTAJEAUMENTO / 100),5) " & _
                  "  " & _
                  " UPDATE PRECIO SET PRECIOVENTA = @PRECIONETO, CODLISTABASE = @LISTAPRECIOBASE, " & _
                  " REDONDEO = @REDONDEO, ESTADO = 2, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
                  " WHERE CODPRODUCTO = @CODPRODUCTO AND CODLISTA = @LISTAPRECIO " & _
                  " END " & _
                  " ELSE " & _
                  " BEGIN " & _
                  " SET @PRECIONETO = ROUND(@PRECIO + (@PRECIO * @PORCENTAJEAUMENTO / 100),5) " & _
                  "  " & _
                  " INSERT INTO PRECIO(CODTIPOCLIENTE, CODSUCURSAL, CODPRIORIDAD, CODPRODUCTO, CODMONEDA, " & _
                  " CODUSUARIO, CODEMPRESA, PRECIOVENTA, CODLISTA, PORCENTAJE, CODLISTABASE, REDONDEO, ESTADO, FECGRA) " & _
                  " VALUES(1,@CODSUCURSALLISTA,1, @CODPRODUCTO, @CODMONEDA, @CODUSUARIO, @CODEMPRESA, @PRECIONETO, @LISTAPRECIO, " & _
                  " @PORCENTAJEAUMENTO, @LISTAPRECIOBASE, @REDONDEO, 0, GETDATE()) " & _
                  " END " & _
                  " FETCH NEXT FROM CURSORPRECIO INTO @CODMONEDA, @CODPRODUCTO, @CODLISTA, @CODLISTABASE, @PRECIO " & _
                  " END " & _
                  " CLOSE CURSORPRECIO " & _
                  " DEALLOCATE CURSORPRECIO "

            ' cmd is a field, so parameters left over from an earlier call are removed before this
            ' batch adds its own two.
            cmd.Parameters.Clear()
            ' Decimal.Parse with the invariant culture treats a comma as a group separator, so
            ' "12.5" gives 12.5 while "12,5" gives 125. Because @PORCENTAJEAUMENTO is
            ' NUMERIC(18,5), any digits past the fifth decimal are rounded on assignment.
            cmd.Parameters.AddWithValue("@PORCENTAJEPARAM", Decimal.Parse(porcentaje, Globalization.CultureInfo.InvariantCulture))
            ' Integer.Parse accepts only whole numbers here. Text such as "2.0" throws
            ' FormatException, which rolls back the whole run.
            cmd.Parameters.AddWithValue("@REDONDEOPARAM", Integer.Parse(redondeo, Globalization.CultureInfo.InvariantCulture))
            cmd.CommandText = sql
            ' Applies to every later command run through cmd on this instance, including the
            ' command used by Insertar.
            cmd.CommandTimeout = 5000
            cmd.ExecuteNonQuery()
            ' Cleared so the SELECTs and the child batches below run without parameters. Those
            ' batches write their percentage into the SQL text instead.
            cmd.Parameters.Clear()
            '****************************************************************

            '********LEE DATA DE TIPOLISTA
            sql = ""
            ' Finds the lists whose base is the list just regenerated. These are recomputed next,
            ' each from its own stored PORCENTAJE.
            sql = "SELECT CODLISTA, CODLISTABASE, PORCENTAJE FROM TIPOLISTA WHERE CODLISTABASE = " & codlista & " "
            Try
                cmd.Connection = sqlc
                cmd.CommandText = sql
                cmd.CommandTimeout = 5000
                ' The adapter uses cmd as its select command, so the SELECT runs inside the open
                ' transaction and sees the prices just written.
                da = New SqlClient.SqlDataAdapter(cmd)
                da.Fill(Dt1)
            Catch ex As Exception
                Throw
            Finally
            End Try

            '******************GENERANDO EL RESTO DE LAS LISTAS ASOCIADAS TIPOLISTA
            'CALCULA EL % CORRECTO MODIFICADO EN LA LISTA AUMENTADA
            sql = ""
            Dim porcentajesublista As String
            Dim k As Integer
            ' No rows means no dependent lists, and the method goes straight to the audit entry.
            For i = 0 To Dt1.Rows.Count - 1
                ' A null PORCENTAJE cannot be converted to Decimal, so the whole run is rolled
                ' back.
                porcentajesublista = CDec(Dt1.Rows(i)("PORCENTAJE")).ToString(New Globalization.CultureInfo("es-PY"))
                ' PORCENTAJE is rendered as es-PY does, with a comma as the decimal mark, whatever
                ' the machine's culture. Dropping any dots and turning the comma into a dot gives a
                ' SQL literal, so "12,5" becomes "12.5".
                porcentajesublista = porcentajesublista.Replace(".", "")
                porcentajesublista = porcentajesublista.Replace(",", ".")

                ' Same cursor logic as the first batch, but the target is the dependent list and
                ' its base is the list that was just updated. The rise comes from
                ' TIPOLISTA.PORCENTAJE for that list, and the REDONDEO value stored in PRECIO is
                ' read from the list's own TIPOLISTA row, not from the caller.
                sql = " DECLARE @LISTAPRECIO NUMERIC(9), @LISTAPRECIOBASE NUMERIC(9), @PORCENTAJEAUMENTO NUMERIC(18,5), " & _
                    " @CODMONEDALISTA NUMERIC(9), @COTIZACION AS NUMERIC(18,5), @CODSUCURSALLISTA NUMERIC(9), " & _
                    " @CODUSUARIO NUMERIC(9), @CODEMPRESA NUMERIC(9), @CODLISTA NUMERIC(9), @CODLISTABASE NUMERIC(9) " & _
                    " DECLARE  @CODMONEDA NUMERIC(9), @CODPRODUCTO NUMERIC(9), " & _
                    " @PRECIO NUMERIC(18,5), @PRECIONETO NUMERIC(18,5), " & _
                    " @PORCENTAJE NUMERIC(9), @REDONDEO NUMERIC(5) " & _
                    " SET @LISTAPRECIO = " & Dt1.Rows(i)("CODLISTA") & " " & _
                    " SET @LISTAPRECIOBASE = " & Dt1.Rows(i)("CODLISTABASE") & " " & _
                    " SET @PORCENTAJEAUMENTO = " & porcentajesublista & " " & _
                    " SET @REDONDEO = (SELECT REDONDEO FROM TIPOLISTA WHERE CODLISTA = @LISTAPRECIO) " & _
                    " SET @CODEMPRESA = " & Codigo_Empresa & " " & _
                    " SET @CODUSUARIO = " & Codigo_Usuario & " " & _
                    " SET @CODSUCURSALLISTA = " & codsucursal & " " & _
                    " DECLARE CURSORPRECIO CURSOR STATIC FOR " & _
                    " SELECT PR.CODMONEDA, PR.CODPRODUCTO, PR.CODLISTA, PR.CODLISTABASE, PR.PRECIOVENTA " & _
                    " FROM PRECIO PR " & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PR.CODPRODUCTO " & _
                    " INNER JOIN TIPOLISTA TL ON TL.CODLISTA = PR.CODLISTA " & _
                    " WHERE PR.CODLISTA = @LISTAPRECIOBASE " & _
                    " ORDER BY PR.CODLISTA, PR.CODMONEDA, P.CODIGOBARRA " & _
                    " OPEN CURSORPRECIO " & _
                    " FETCH NEXT FROM CURSORPRECIO INTO @CODMONEDA, @CODPRODUCTO, @CODLISTA, @CODLISTABASE, @PRECIO " & _
                    " WHILE @@FETCH_STATUS = 0 " & _
                    " BEGIN " & _
                    " IF EXISTS(SELECT PRECIOVENTA  FROM PRECIO WHERE CODLISTA = @LISTAPRECIO AND CODPRODUCTO = @CODPRODUCTO) " & _
                    " BEGIN " & _
                    " SET @PRECIONETO = ROUND(@PRECIO + (@PRECIO * @PORCENTAJEAUMENTO / 100),5) " & _
                    "  " & _
                    " UPDATE PRECIO SET PRECIOVENTA = @PRECIONETO, CODLISTABASE = @LISTAPRECIOBASE, " & _
                    " REDONDEO = @REDONDEO, ESTADO = 2, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
                    " WHERE CODPRODUCTO = @CODPRODUCTO AND CODLISTA = @LISTAPRECIO " & _
                    " END " & _
                    " ELSE " & _
                    " BEGIN " & _
                    " SET @PRECIONETO = ROUND(@PRECIO + (@PRECIO * @PORCENTAJEAUMENTO / 100),5) " & _
                    "  " & _
                    " INSERT INTO PRECIO(CODTIPOCLIENTE, CODSUCURSAL, CODPRIORIDAD, CODPRODUCTO, CODMONEDA, " & _
                    " CODUSUARIO, CODEMPRESA, PRECIOVENTA, CODLISTA, PORCENTAJE, CODLISTABASE, REDONDEO, ESTADO, FECGRA) " & _
                    " VALUES(1,@CODSUCURSALLISTA,1, @CODPRODUCTO, @CODMONEDA, @CODUSUARIO, @CODEMPRESA, @PRECIONETO, @LISTAPRECIO, " & _
                    " @PORCENTAJEAUMENTO, @LISTAPRECIOBASE, @REDONDEO, 0, GETDATE()) " & _
                    " END " & _
                    " FETCH NEXT FROM CURSORPRECIO INTO @CODMONEDA, @CODPRODUCTO, @CODLISTA, @CODLISTABASE, @PRECIO " & _
                    " END " & _
                    " CLOSE CURSORPRECIO " & _
                    " DEALLOCATE CURSORPRECIO "

                cmd.CommandText = sql
                cmd.CommandTimeout = 5000
                ' Runs before this list's own dependents are read and rebuilt, so those batches
                ' compute from the prices this batch has just produced.
                cmd.ExecuteNonQuery()

                sql = ""
                ' Second level: the lists whose base is the dependent list that was just
                ' recomputed. Lists any further down are not followed.
                sql = "SELECT CODLISTA, CODLISTABASE, PORCENTAJE FROM TIPOLISTA WHERE CODLISTABASE = " & Dt1.Rows(i)("CODLISTA") & " "
                Try
                    cmd.Connection = sqlc
                    cmd.CommandText = sql
                    cmd.CommandTimeout = 5000
                    da = New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(Dt2)
                Catch ex As Exception
                    Throw
                Finally
                End Try

                sql = ""
                ' Each list at this level is rebuilt from its base list's new prices with its own
                ' stored percentage. Example: 110000 raised by 5 percent gives 115500.
                For k = 0 To Dt2.Rows.Count - 1
                    porcentajesublista = CDec(Dt2.Rows(k)("PORCENTAJE")).ToString(New Globalization.CultureInfo("es-PY"))
                    porcentajesublista = porcentajesublista.Replace(".", "")
                    porcentajesublista = porcentajesublista.Replace(",", ".")

                    sql = " DECLARE @LISTAPRECIO NUMERIC(9), @LISTAPRECIOBASE NUMERIC(9), @PORCENTAJEAUMENTO NUMERIC(18,5), " & _
                            " @CODMONEDALISTA NUMERIC(9), @COTIZACION AS NUMERIC(18,5), @CODSUCURSALLISTA NUMERIC(9), " & _
                            " @CODUSUARIO NUMERIC(9), @CODEMPRESA NUMERIC(9), @CODLISTA NUMERIC(9), @CODLISTABASE NUMERIC(9) " & _
                            " DECLARE  @CODMONEDA NUMERIC(9), @CODPRODUCTO NUMERIC(9), " & _
                            " @PRECIO NUMERIC(18,5), @PRECIONETO NUMERIC(18,5), " & _
                            " @PORCENTAJE NUMERIC(9), @REDONDEO NUMERIC(5) " & _
                            " SET @LISTAPRECIO = " & Dt2.Rows(k)("CODLISTA") & " " & _
                            " SET @LISTAPRECIOBASE = " & Dt2.Rows(k)("CODLISTABASE") & " " & _
                            " SET @PORCENTAJEAUMENTO = " & porcentajesublista & " " & _
                            " SET @REDONDEO = (SELECT REDONDEO FROM TIPOLISTA WHERE CODLISTA = @LISTAPRECIO) " & _
                            " SET @CODEMPRESA = " & Codigo_Empresa & " " & _
                            " SET @CODUSUARIO = " & Codigo_Usuario & " " & _
                            " SET @CODSUCURSALLISTA = " & codsucursal & " " & _
                            " DECLARE CURSORPRECIO CURSOR STATIC FOR " & _
                            " SELECT PR.CODMONEDA, PR.CODPRODUCTO, PR.CODLISTA, PR.CODLISTABASE, PR.PRECIOVENTA " & _
                            " FROM PRECIO PR " & _
                            " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PR.CODPRODUCTO " & _
                            " INNER JOIN TIPOLISTA TL ON TL.CODLISTA = PR.CODLISTA " & _
                            " WHERE PR.CODLISTA = @LISTAPRECIOBASE " & _
                            " ORDER BY PR.CODLISTA, PR.CODMONEDA, P.CODIGOBARRA " & _
                            " OPEN CURSORPRECIO " & _
                            " FETCH NEXT FROM CURSORPRECIO INTO @CODMONEDA, @CODPRODUCTO, @CODLISTA, @CODLISTABASE, @PRECIO " & _
                            " WHILE @@FETCH_STATUS = 0 " & _
                            " BEGIN " & _
                            " IF EXISTS(SELECT PRECIOVENTA  FROM PRECIO WHERE CODLISTA = @LISTAPRECIO AND CODPRODUCTO = @CODPRODUCTO) " & _
                            " BEGIN " & _
                            " SET @PRECIONETO = ROUND(@PRECIO + (@PRECIO * @PORCENTAJEAUMENTO / 100),5) " & _
                            "  " & _
                            " UPDATE PRECIO SET PRECIOVENTA = @PRECIONETO, CODLISTABASE = @LISTAPRECIOBASE, " & _
                            " REDONDEO = @REDONDEO, ESTADO = 2, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
                            " WHERE CODPRODUCTO = @CODPRODUCTO AND CODLISTA = @LISTAPRECIO " & _
                            " END " & _
                            " ELSE " & _
                            " BEGIN " & _
                            " SET @PRECIONETO = ROUND(@PRECIO + (@PRECIO * @PORCENTAJEAUMENTO / 100),5) " & _
                            "  " & _
                            " INSERT INTO PRECIO(CODTIPOCLIENTE, CODSUCURSAL, CODPRIORIDAD, CODPRODUCTO, CODMONEDA, " & _
                            " CODUSUARIO, CODEMPRESA, PRECIOVENTA, CODLISTA, PORCENTAJE, CODLISTABASE, REDONDEO, ESTADO, FECGRA) " & _
                            " VALUES(1,@CODSUCURSALLISTA,1, @CODPRODUCTO, @CODMONEDA, @CODUSUARIO, @CODEMPRESA, @PRECIONETO, @LISTAPRECIO, " & _
                            " @PORCENTAJEAUMENTO, @LISTAPRECIOBASE, @REDONDEO, 0, GETDATE()) " & _
                            " END " & _
                            " FETCH NEXT FROM CURSORPRECIO INTO @CODMONEDA, @CODPRODUCTO, @CODLISTA, @CODLISTABASE, @PRECIO " & _
                            " END " & _
                            " CLOSE CURSORPRECIO " & _
                            " DEALLOCATE CURSORPRECIO "

                    ' The SQL text holds all of its values, so no parameters are needed on cmd.
                    cmd.CommandText = sql
                    cmd.CommandTimeout = 5000
                    cmd.ExecuteNonQuery()
                Next
            Next

            ' The description uses the caller's raw porcentaje text, not the parsed value. cmd is
            ' passed while it is still bound to the open transaction, before Commit.
            Auditoria.InsertarTabla("Generación de Precios", _
                                    "Lista Precio: " & funcion.Descripcion_Tabla("DESLISTA", _
                                                                                 "TIPOLISTA", _
                                                                                 "CODLISTA", _
                                                                                 codlista, _
                                                                                 Codigo_Empresa), _
                                    "Lista Precio Base: " & funcion.Descripcion_Tabla("DESLISTA", _
                                                                                 "TIPOLISTA", _
                                                                                 "CODLISTA", _
                                                                                 codlistabase, _
                                                                                 Codigo_Empresa) & _
                                                                                 " Moneda: " & funcion.Descripcion_Tabla("NUMMONEDA", _
                                                                                 "MONEDA", _
                                                                                 "CODMONEDA", _
                                                                                 codmoneda, _
                                                                                 Codigo_Empresa) & _
                                                                                 " Porcentaje: " & porcentaje, _
                                     0, 1, 0, Codigo_Usuario, Codigo_Empresa, cmd)

            ' Commit is reached only after every batch and the audit call succeed, so the price
            ' lists change as one unit.
            myTrans.Commit()

        Catch ex As Exception
            ' A modal message box with the full exception text blocks the calling thread until it
            ' is dismissed.
            MsgBox(ex.ToString)
            Try
                ' If Rollback itself throws, both branches below end in Return False, so the
                ' outcome is the same either way.
                myTrans.Rollback("ActualizarPrecio")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on every path, including the Return statements in the Catch block, so the
            ' connection is always handed back to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
        ' Reached only when no exception occurred.
        Return True
    End Function

    ''' <summary>
    ''' Creates prices in list codlista for products of codlistabase that have no row there yet.
    ''' Products that already have a row are left untouched. Returns True after Commit, or False
    ''' after showing the error and rolling back.
    ''' </summary>
    Public Function Insertar(ByVal Codigo_Usuario As Long, _
                             ByVal Codigo_Empresa As Long, _
                             ByVal codprioridad As Long, _
                             ByVal codlista As Long, _
                             ByVal codsucursal As Long, _
                             ByVal cotizacion As Long, _
                             ByVal codlistabase As Long, _
                             ByVal codmoneda As String, _
                             ByVal porcentaje As String, _
                             ByVal redondeo As String) As Boolean

        ser.Abrir(sqlc)

        ' The name given here matches the one passed to Rollback in the Catch block.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertaPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = " "
            ' For each product in the base list, the batch re-reads its currency and price and
            ' raises the price by @PORCENTAJEPARAM. If that currency differs from @MONEDAPARAM,
            ' the price is converted and rounded to @REDONDEOPARAM decimals. Example: source
            ' currency 1, 100000 raised by 10 percent gives 110000, and dividing by a cotizacion
            ' of 5000 gives 22. Cursor rows with @@FETCH_STATUS -2 (deleted since the cursor
            ' opened) are skipped, and -1 ends the loop.
            sql = "DECLARE cr_precio cursor FOR SELECT codproducto, codlista,codlistabase  FROM precio where codlista= " & codlistabase & "  DECLARE @codproducto numeric(9), " & _
                  "@codlista numeric(9), @codlistabase numeric(9), @codmoneda numeric(9),@precio numeric(18,5), @PRECIOCONVERTIDO NUMERIC(18,5),@factorventa numeric (18,5), @Porcentaje numeric(9), @redondeo numeric(5), @nummoneda char(5) OPEN cr_precio FETCH NEXT FROM cr_precio  INTO @codproducto ,@codlista,@codlistabase " & _
                  "WHILE (@@fetch_status <> -1) BEGIN IF (@@fetch_status <> -2) BEGIN select @codmoneda=codmoneda,@PRECIO=precioventa from precio where codlista= " & codlistabase & " and codproducto=@CODPRODUCTO " & _
                  "if not exists (select codlista from precio where codlista= " & codlista & "  and codproducto=@CODPRODUCTO) begin  if @codmoneda <>  @MONEDAPARAM begin " & _
                  " set @precio = @precio + ((@precio * @PORCENTAJEPARAM ) / 100) if @codmoneda=1  " & _
                  " Begin  set @precioconvertido=round(@precio/ " & cotizacion & ",@REDONDEOPARAM ) end " & _
                  " else  Begin   select @factorventa=factorventa  from cotizacion where codmoneda=@codmoneda "

            ' This VB branch chooses the SQL text for a source currency other than 1. factorventa
            ' comes from COTIZACION for the source currency. If the target currency is 1, the
            ' price is multiplied by factorventa: 22 at a factor of 5000 gives 110000. Otherwise
            ' it is multiplied by factorventa and then divided by cotizacion. Comparing the string
            ' to 1 converts it to a number, and non-numeric text throws inside the Try.
            If codmoneda = 1 Then
                sql = sql & " set  @precioconvertido=round((@precio* @factorventa),@REDONDEOPARAM )  "
            Else
                sql = sql & " set  @precioconvertido=round((@precio*  @factorventa )/ " & cotizacion & " ,@REDONDEOPARAM ) "
            End If

            ' Inserted rows get ESTADO 1 and the caller's sucursal and priority. When currencies
            ' match, the raised price is stored without the extra rounding. Each insert also
            ' rewrites the TIPOLISTA row of codlista with the same percentage, base, rounding and
            ' currency, so after the loop that row matches what was generated.
            sql = sql & _
            " end INSERT INTO PRECIO (CODTIPOCLIENTE,CODSUCURSAL,CODPRIORIDAD,CODPRODUCTO,CODMONEDA, CODUSUARIO,CODEMPRESA,PRECIOVENTA,CODLISTA,PORCENTAJE,CODLISTABASE, " & _
            " REDONDEO,FECGRA,ESTADO) " & _
            " VALUES(1,  " & codsucursal & " , " & codprioridad & " ,@CODPRODUCTO,@MONEDAPARAM , " & _
            " " & Codigo_Usuario & "  , " & Codigo_Empresa & "  ,@precioconvertido,  " & codlista & "  ,@PORCENTAJEPARAM, " & codlistabase & " ,  " & _
            " @REDONDEOPARAM  ,getdate(),1) UPDATE TIPOLISTA SET PORCENTAJE=@PORCENTAJEPARAM,CODLISTABASE=" & codlistabase & ",REDONDEO=@REDONDEOPARAM, " & _
            " CODMONEDA=@MONEDAPARAM WHERE CODLISTA= " & codlista & "  End  " & _
            " else   begin   set @precio = @precio + ((@precio * @PORCENTAJEPARAM ) / 100)  INSERT INTO PRECIO (CODTIPOCLIENTE,CODSUCURSAL,CODPRIORIDAD," & _
            "CODPRODUCTO,CODMONEDA,   CODUSUARIO,CODEMPRESA,PRECIOVENTA,CODLISTA,PORCENTAJE,CODLISTABASE, REDONDEO,FECGRA,ESTADO) " & _
            "VALUES(1, " & codsucursal & " , " & codprioridad & " ,@CODPRODUCTO,@MONEDAPARAM ,    " & Codigo_Usuario & " , " & Codigo_Empresa & " ,@precio,   " & codlista & " ,@PORCENTAJEPARAM ," & _
            " " & codlistabase & "  ,   @REDONDEOPARAM,getdate(),1)  UPDATE TIPOLISTA SET PORCENTAJE=@PORCENTAJEPARAM,CODLISTABASE=" & codlistabase & ",REDONDEO=@REDONDEOPARAM ,CODMONEDA=@MONEDAPARAM " & _
            "WHERE CODLISTA= " & codlista & "  End  End  END FETCH NEXT FROM cr_precio INTO @codproducto ,  @codlista,@codlistabase  " & _
            " END  CLOSE cr_precio  " & _
            " DEALLOCATE cr_precio "


            cmd.Parameters.Clear()
            ' Parsed with the invariant culture, so a comma in porcentaje is read as a group
            ' separator rather than a decimal mark.
            cmd.Parameters.AddWithValue("@MONEDAPARAM", Decimal.Parse(codmoneda, Globalization.CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@PORCENTAJEPARAM", Decimal.Parse(porcentaje, Globalization.CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@REDONDEOPARAM", Integer.Parse(redondeo, Globalization.CultureInfo.InvariantCulture))
            cmd.CommandText = sql
            ' No CommandTimeout is set here. The command uses whatever value cmd last held: 5000
            ' if ActualizarPrecio ran earlier on this instance, otherwise the default.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' The audit entry is written through cmd while it is still bound to the open
            ' transaction, so a failure here also undoes the inserts.
            Auditoria.InsertarTabla("Generación de Precios", _
                            "Lista Precio: " & funcion.Descripcion_Tabla("DESLISTA", _
                                                                         "TIPOLISTA", _
                                                                         "CODLISTA", _
                                                                         codlista, _
                                                                         Codigo_Empresa), _
                            "Prioridad:" & funcion.Descripcion_Tabla("DESPRIORIDAD", _
                                                                         "PRECIOPRIORIDAD", _
                                                                         "CODPRIORIDAD", _
                                                                         codprioridad, _
                                                                         Codigo_Empresa) & _
                            "Lista Precio Base: " & funcion.Descripcion_Tabla("DESLISTA", _
                                                                         "TIPOLISTA", _
                                                                         "CODLISTA", _
                                                                         codlistabase, _
                                                                         Codigo_Empresa) & _
                            "Moneda: " & funcion.Descripcion_Tabla("NUMMONEDA", _
                                                                         "MONEDA", _
                                                                         "CODMONEDA", _
                                                                         codmoneda, _
                                                                         Codigo_Empresa) & _
                                         " Porcentaje: " & porcentaje, _
             1, 0, 0, Codigo_Usuario, Codigo_Empresa, cmd)

            ' Commit comes only after the batch and the audit entry both succeed.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertaPrecio")
            Catch ex1 As Exception
                ' Both branches return False, so a failed rollback gives the same result as a
                ' successful one.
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
    ''' Returns the CODLISTA of every TIPOLISTA row for the given company. Any exception is
    ''' swallowed, so a failed query returns an empty or partly filled table and not an error.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Only rows are cleared, so the columns created by the first Fill are reused and matched
        ' on later calls.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODLISTA FROM TIPOLISTA WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' No transaction is started here, so the query reads committed data under the
            ' connection's default isolation.
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' This is the same instance every time, so the result of a previous call changes when this
        ' method runs again.
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns one row per PRECIO row of the given list, with its branch, currency, priority, base
    ''' list, percentage and rounding. Errors are swallowed in the same way as in DsRecorrerCodigo.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The LEFT OUTER JOINs keep PRECIO rows that have no matching branch, currency, priority
        ' or base list, and fill those columns with nulls. A currency with several COTIZACION rows
        ' yields one output row for each of them.
        sql = "SELECT S.CODSUCURSAL, S.NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA AS MONEDA, " & _
              " PR.CODPRIORIDAD, PR.NUMPRIORIDAD, PR.DESPRIORIDAD, P.CODLISTABASE AS CODLISTABASE, TL.NUMLISTA, TL.DESLISTA, " & _
              " C.FACTORVENTA AS COTIZACION, P.PORCENTAJE, P.REDONDEO  " & _
              " FROM PRECIO P LEFT OUTER JOIN SUCURSAL S ON P.CODSUCURSAL = S.CODSUCURSAL " & _
              " LEFT OUTER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
              " LEFT OUTER JOIN COTIZACION C ON M.CODMONEDA = C.CODMONEDA " & _
              " LEFT OUTER JOIN PRECIOPRIORIDAD PR ON P.CODPRIORIDAD = PR.CODPRIORIDAD " & _
              " LEFT OUTER JOIN TIPOLISTA TL ON P.CODLISTABASE = TL.CODLISTA " & _
              " WHERE P.CODLISTA = " & codigo & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            ' Fills the shared dtDescripcion, which was emptied above, so the table holds only
            ' this list's rows.
            da.Fill(dtDescripcion)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

End Class
