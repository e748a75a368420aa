' Maintains the PRECIO rows of a product: it adds, changes and deletes prices and serves the
' lookups behind them. Adding or changing a price also recomputes each list whose TIPOLISTA row
' names the edited list as its base, and the lists based on those in turn, by adding each list's
' percentage to its base price. All statements for one change are joined into a single batch that
' runs once inside a transaction on sqlc. An audit entry is then written through the same command
' before the commit. The lookups that choose between UPDATE and INSERT run on their own
' connections, sqlc1 and sqlc2, so they neither overwrite the batch being built nor join its
' transaction.
Imports System.Data.SqlClient

Public Class sentMantenimientoPrecio
    ''' <summary>
    ''' Helpers used by every writing method: ser opens and closes the connections, and funcion
    ''' supplies the product bar code and list description for the text passed to
    ''' Auditoria.InsertarTabla.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    Dim Auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD

    ''' <summary>
    ''' Three connection and command pairs. sqlc with cmd carries the main work and its transaction,
    ''' while sqlc1/cmd1 and sqlc2/cmd2 serve the lookups made while a batch is being built. These
    ''' and the fields below are shared, so calls on one instance must not overlap.
    ''' </summary>
    Dim sqlc As New SqlConnection
    Dim sqlc1 As New SqlConnection
    Dim sqlc2 As New SqlConnection

    Dim cmd As New SqlCommand
    Dim cmd1 As New SqlCommand
    Dim cmd2 As New SqlCommand

    ''' <summary>
    ''' Each writing method assigns this anew; it is only meaningful between that method's
    ''' BeginTransaction and its Commit or Rollback.
    ''' </summary>
    Dim myTrans As SqlTransaction

    ''' <summary>
    ''' sql accumulates the batch for the main connection, while sql1 and sql2 belong to the two
    ''' lookups, so building a lookup never replaces the batch text halfway through.
    ''' </summary>
    Dim sql As String
    Dim sql1 As String
    Dim sql2 As String

    ''' <summary>
    ''' Result tables kept as fields and handed back to callers. Each is cleared and refilled by its
    ''' own method, so a table a caller still holds changes on the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim ds As DataSet
    Dim dt As New DataTable("RESULTADO")

    ''' <summary>
    ''' Adds the price row for CodLista and cascades new prices to the lists based on it. Returns
    ''' True only after the commit; any failure rolls everything back, shows the exception in a
    ''' message and returns False.
    ''' </summary>
    Public Function Insertar(ByVal CodProducto As Long, ByVal CodLista As Long,
                             ByVal CodMoneda As Long, _
                             ByVal CodPrioridad As Long, _
                             ByVal Codigo_Sucursal As Long, _
                             ByVal PrecioVenta As String, _
                             ByVal CodListabase As String, _
                             ByVal porcentaje As String, _
                             ByVal redondeo As String, _
                             ByVal Codigo_Usuario As Long, _
                             ByVal Codigo_Empresa As Long, _
                             ByVal estado As Integer) _
                             As Boolean
        Dim v_PrecioVenta As String
        v_PrecioVenta = PrecioVenta
        ' The text must use dots for thousands and a comma for decimals. For example, "1.234,50"
        ' loses its dots and becomes "1234,50", and the comma then becomes a dot, giving "1234.50"
        ' for SQL.
        v_PrecioVenta = v_PrecioVenta.Replace(".", "")
        v_PrecioVenta = v_PrecioVenta.Replace(",", ".")
        ' A base list code of "0" means there is no base list; the "NULL" marker is turned into
        ' DBNull when the parameters are bound.
        If (CodListabase = "0") Then
            CodListabase = "NULL"
        End If
        If (porcentaje = "0") Then
            porcentaje = "0"
        End If
        If (redondeo = "0") Then
            redondeo = "0"
        End If
        ser.Abrir(sqlc)
        ' The transaction is named so that Rollback can target it by name. cmd is bound to it, so
        ' the whole batch and the audit call share it.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only this first INSERT uses parameters. Every later statement is appended to the
            ' same text with its values written in directly, so the batch runs in one
            ' ExecuteNonQuery. CODTIPOCLIENTE is written as 1 here and throughout the cascade.
            sql = " INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODLISTA, CODTIPOCLIENTE, CODMONEDA," + _
                            "CODEMPRESA, PRECIOVENTA,CODPRIORIDAD,CODLISTABASE,PORCENTAJE,REDONDEO,CODUSUARIO, FECGRA,ESTADO) " + vbCrLf + _
                            " VALUES (" & CodProducto & ", " & Codigo_Sucursal & " , " & CodLista & ",1,  " & CodMoneda & ", " _
                                 & Codigo_Empresa & ", @PrecioVenta, " & CodPrioridad & ", @CodListaBase,@Porcentaje,@Redondeo," & Codigo_Usuario & ", GETDATE ()," & estado & ") " & vbCrLf

            Dim PreciobaseNeto As Decimal = Nothing
            Dim PreciobaseBruto As String = ""
            Dim porcentajeListaBase As String = ""
            Dim precio As String = ""
            Dim dtListas As New DataTable
            Dim dtDependientes As New DataTable

            ' Direct dependents are the TIPOLISTA rows whose CODLISTABASE is CodLista. An empty
            ' table skips the cascade, and only the INSERT above runs.
            dtListas = RetornaCodListaDependientes(CodLista, Codigo_Empresa)
            For f As Integer = 0 To dtListas.Rows.Count - 1
                ' Gets the stored price for this dependent list in the same branch, currency and
                ' product. It is 0 when there is no row, so a stored price of zero or NULL also
                ' leads to the INSERT branch.
                PreciobaseNeto = VerificaExistencia(dtListas.Rows(f).Item("CODLISTA"), CodMoneda, Codigo_Sucursal, CodProducto, Codigo_Empresa)
                porcentajeListaBase = dtListas.Rows(f).Item("PORCENTAJE")
                ' The dependent price is base + base × percent / 100, rounded to five decimals and
                ' parsed from the caller's PrecioVenta text with the current culture. For example,
                ' 100 at 10 percent gives 110, and at -5 percent gives 95.
                PreciobaseBruto = Math.Round(CDec(PrecioVenta) + ((CDec(PrecioVenta) * CDec(porcentajeListaBase)) / 100), 5)
                ' precio keeps the culture-formatted result from before the separator swap,
                ' because CDec in the inner loop must parse it the same way PrecioVenta was
                ' parsed.
                precio = PreciobaseBruto
                ' Applies the same swap as for v_PrecioVenta, so a comma-culture "110,5" becomes
                ' "110.5" in the SQL text. The percentage read from TIPOLISTA gets the same
                ' treatment below.
                PreciobaseBruto = PreciobaseBruto.Replace(".", "")
                PreciobaseBruto = PreciobaseBruto.Replace(",", ".")
                porcentajeListaBase = porcentajeListaBase.Replace(".", "")
                porcentajeListaBase = porcentajeListaBase.Replace(",", ".")
                ' For an existing row, the price is overwritten, its base is pointed at CodLista
                ' and ESTADO is reset to 0. The caller's estado applies only to the edited list
                ' itself.
                If (PreciobaseNeto > 0) Then
                    sql = sql & "UPDATE PRECIO SET PRECIOVENTA = " & PreciobaseBruto & ", " _
                                 & " ESTADO= 0, CODPRIORIDAD = " & CodPrioridad & ", CODTIPOCLIENTE = 1, " _
                                 & " CODLISTABASE = " & CodLista & ", PORCENTAJE = " & porcentajeListaBase & ", " _
                                 & " REDONDEO = " & dtListas.Rows(f).Item("REDONDEO") & " " _
                                 & " WHERE CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL = " & Codigo_Sucursal _
                                 & " AND CODPRODUCTO = " & CodProducto & " AND CODLISTA = " & dtListas.Rows(f).Item("CODLISTA") _
                                 & " " & " AND CODMONEDA = " & CodMoneda & " " & vbCrLf
                Else
                    ' The new row takes the caller's CodMoneda, the same currency the
                    ' existence check and the UPDATE branch filter on.
                    sql = sql & "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODLISTA, CODTIPOCLIENTE, " _
                            & " CODMONEDA,CODEMPRESA, PRECIOVENTA,CODPRIORIDAD,CODLISTABASE,PORCENTAJE,REDONDEO, " _
                            & " CODUSUARIO, FECGRA,ESTADO) " _
                            & vbCrLf _
                            & " VALUES(" & CodProducto & ", " & Codigo_Sucursal & " ," _
                            & dtListas.Rows(f).Item("CODLISTA") & ", 1, " & CodMoneda & ", " _
                            & " " & Codigo_Empresa & ", " _
                            & PreciobaseBruto & ",  " & CodPrioridad & ", " & CodLista & ", " & porcentajeListaBase & ", " _
                            & " " & dtListas.Rows(f).Item("REDONDEO") & ", " & Codigo_Usuario _
                            & ", GETDATE(), 0 )" & vbCrLf
                End If

                ' Second level: the lists based on the current dependent. The cascade stops here,
                ' so lists three or more steps below CodLista are not recalculated.
                dtDependientes = RetornaCodListaDependientes(dtListas.Rows(f).Item("CODLISTA"), Codigo_Empresa)
                If (dtDependientes.Rows.Count > 0) Then
                    ' Second-level prices build on the first-level result, not on PrecioVenta. For
                    ' example, base 100 with a first level at 10 percent gives 110, and a 5
                    ' percent list on that gives 110 + 5.5 = 115.5.
                    Dim v_precio As String = precio
                    For h As Integer = 0 To dtDependientes.Rows.Count - 1
                        ' Reset for each row so that a value from the previous dependent cannot
                        ' decide this one's choice between UPDATE and INSERT.
                        PreciobaseNeto = 0
                        Dim NuevoPrecio As String = ""
                        porcentajeListaBase = ""
                        PreciobaseNeto = VerificaExistencia(dtDependientes.Rows(h).Item("CODLISTA"), CodMoneda, Codigo_Sucursal, CodProducto, Codigo_Empresa)
                        porcentajeListaBase = dtDependientes.Rows(h).Item("PORCENTAJE")
                        NuevoPrecio = Math.Round(CDec(v_precio) + ((CDec(v_precio) * CDec(porcentajeListaBase)) / 100), 5)
                        NuevoPrecio = NuevoPrecio.Replace(".", "")
                        NuevoPrecio = NuevoPrecio.Replace(",", ".")
                        porcentajeListaBase = porcentajeListaBase.Replace(".", "")
                        porcentajeListaBase = porcentajeListaBase.Replace(",", ".")
                        If (PreciobaseNeto > 0) Then
                            ' For second-level rows, CODLISTABASE is the first-level list rather
                            ' than CodLista, so each row points at its immediate base.
                            sql = sql & "UPDATE PRECIO SET PRECIOVENTA = " & NuevoPrecio & ", " _
                                             & " ESTADO= 0, CODPRIORIDAD = " & CodPrioridad & ", CODTIPOCLIENTE = 1, " _
                                             & " CODLISTABASE = " & dtListas.Rows(f).Item("CODLISTA") & ", PORCENTAJE = " & porcentajeListaBase & ", " _
                                             & " REDONDEO = " & dtDependientes.Rows(h).Item("REDONDEO") & " " _
                                             & " WHERE CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL =  " & Codigo_Sucursal _
                                             & " AND CODPRODUCTO = " & CodProducto & " AND CODLISTA = " & dtDependientes.Rows(h).Item("CODLISTA") _
                                             & " " & " AND CODMONEDA = " & CodMoneda & " " & vbCrLf
                        Else
                            sql = sql & "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODLISTA, CODTIPOCLIENTE, " _
                                    & " CODMONEDA,CODEMPRESA, PRECIOVENTA,CODPRIORIDAD,CODLISTABASE,PORCENTAJE,REDONDEO, " _
                                    & " CODUSUARIO, FECGRA,ESTADO) " _
                                    & vbCrLf _
                                    & " VALUES(" & CodProducto & "," & Codigo_Sucursal & "," _
                                    & dtDependientes.Rows(h).Item("CODLISTA") & ", 1, " & CodMoneda & ", " _
                                    & " " & Codigo_Empresa & ", " _
                                    & NuevoPrecio & ",  " & CodPrioridad & ", " & dtListas.Rows(f).Item("CODLISTA") & ", " & porcentajeListaBase & ", " _
                                    & " " & dtDependientes.Rows(h).Item("REDONDEO") & ", " & Codigo_Usuario _
                                    & ", GETDATE(), 0 )" & vbCrLf
                        End If
                    Next
                End If
            Next
            ' All the statements run together. If any of them fails, the Catch rolls back the
            ' whole batch, including the first INSERT.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PrecioVenta", v_PrecioVenta)
            ' CObj gives both branches of If the Object type, so DBNull can be bound in one branch
            ' and the text code in the other.
            cmd.Parameters.AddWithValue("@CodListaBase", If(CodListabase = "NULL", CObj(DBNull.Value), CodListabase))
            cmd.Parameters.AddWithValue("@Porcentaje", porcentaje)
            cmd.Parameters.AddWithValue("@Redondeo", redondeo)
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before the audit call, so that call receives cmd without the
            ' batch's parameters.
            cmd.Parameters.Clear()
            ' The audit call gets cmd, still bound to myTrans, and runs before Commit, so if it
            ' throws, the Catch rolls back the price changes too. The product appears by its bar
            ' code and the list by its description.
            Auditoria.InsertarTabla("Precios", _
                                    "Producto: " & funcion.Descripcion_Tabla("CODIGOBARRA", "PRODUCTOS", "CODPRODUCTO", CodProducto, Codigo_Empresa), _
                                    "Lista: " & funcion.Descripcion_Tabla("DESLISTA", "TIPOLISTA", "CODLISTA", CodLista, Codigo_Empresa) & " Precio:" & _
                                      v_PrecioVenta & " Actualiza todas las Listas Bases que correpondan", 1, 0, 0, Codigo_Usuario, Codigo_Empresa, cmd)
            myTrans.Commit()
            Insertar = True
        Catch ex As Exception
            ' A failed rollback is swallowed here; the method returns False either way.
            Try
                myTrans.Rollback("InsertarPrecio")
            Catch exp As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Insertar = False
                End If
            End Try
            ' The message box is modal and comes after the rollback, so the transaction and
            ' its locks are released before it is shown.
            MsgBox(ex.ToString)
            Insertar = False
        Finally
            ' Clearing again on every path leaves the shared cmd without leftover parameters for
            ' the next method that uses it.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the one price row identified by branch, product, list, priority, currency and
    ''' company, then writes an audit entry. Lists based on this one are left as they are.
    ''' PrecioVenta only feeds the audit text. Unlike Insertar, a failure shows no message; it only
    ''' rolls back and returns False.
    ''' </summary>
    Public Function Eliminar(ByVal CodProducto As Long, ByVal codlista As Long, _
                             ByVal CodMoneda As Long, ByVal CodPrioridad As Long, _
                             ByVal Codigo_Sucursal As Long, _
                             ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, _
                             ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPrecios")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRECIO WHERE CODSUCURSAL = " & Codigo_Sucursal & " AND CODPRODUCTO=" & CodProducto & " AND CODLISTA = " & codlista & " AND CODPRIORIDAD = " & CodPrioridad & " AND CODMONEDA = " & CodMoneda & " AND CODEMPRESA=" & Codigo_Empresa & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            Auditoria.InsertarTabla("Precios", _
                                    "Producto: " & funcion.Descripcion_Tabla("CODIGOBARRA", "PRODUCTOS", "CODPRODUCTO", CodProducto, Codigo_Empresa), _
                                    "Lista: " & funcion.Descripcion_Tabla("DESLISTA", "TIPOLISTA", "CODLISTA", codlista, Codigo_Empresa) & " Precio: " & _
                                    PrecioVenta, 0, 0, 1, Codigo_Usuario, Codigo_Empresa, cmd)
            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarPrecios")
            Catch exp As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Eliminar = False
                End If
            End Try
            Eliminar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes every price of the product in the company, across all branches, lists and
    ''' currencies, with a single audit entry. Finding no matching rows is not an error: the audit
    ''' is still written and True is returned.
    ''' </summary>
    Public Function EliminarTodo(ByVal CodProducto As Long, ByVal codigo_usuario As Long, ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTodosPrecios")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRECIO WHERE CODPRODUCTO=" & CodProducto & " AND CODEMPRESA=" & Codigo_Empresa & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            Auditoria.InsertarTabla("Precios", "Producto: " & funcion.Descripcion_Tabla("CODIGOBARRA", "PRODUCTOS", "CODPRODUCTO", CodProducto, Codigo_Empresa), "Todas las listas que tiene el producto", 0, 0, 1, codigo_usuario, Codigo_Empresa, cmd)
            myTrans.Commit()
            EliminarTodo = True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarTodosPrecios")
            Catch exp As SqlException
                If Not myTrans.Connection Is Nothing Then
                    EliminarTodo = False
                End If
            End Try
            EliminarTodo = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Updates the edited list's price and reruns the same two-level cascade as Insertar. A failure
    ''' rolls back and returns False without showing a message.
    ''' </summary>
    Public Function Modificar(ByVal CodProducto As Long, ByVal CodLista As Long, _
                              ByVal CodMoneda As Long, ByVal CodPrioridad As Long, _
                              ByVal Codigo_Sucursal As Long, ByVal PrecioVenta As String, ByVal codlistabase As String, _
                              ByVal porcentaje As String, ByVal redondeo As String,
                              ByVal Codigo_Usuario As Long, _
                              ByVal Codigo_Empresa As Long, ByVal estado As Integer) As Boolean
        Dim v_PrecioVenta As String
        v_PrecioVenta = PrecioVenta
        v_PrecioVenta = v_PrecioVenta.Replace(".", "")
        v_PrecioVenta = v_PrecioVenta.Replace(",", ".")
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            ' This statement changes only price, state, priority and client type, so the row's
            ' stored base list, percentage and rounding are kept. If no row matches, the edited
            ' list itself is unchanged while its dependents are still written.
            sql = "UPDATE PRECIO SET PRECIOVENTA = @PrecioVenta, ESTADO=" & estado & _
                    " ,codprioridad = " & CodPrioridad & ", CODTIPOCLIENTE = 1 WHERE codempresa = " & Codigo_Empresa & " and codsucursal =  " & Codigo_Sucursal & _
                    "and codproducto = " & CodProducto & " and codlista = " & CodLista & "  and codmoneda = " & CodMoneda & "  "

            Dim PreciobaseNeto As Decimal = Nothing
            Dim PreciobaseBruto As String = ""
            Dim porcentajeListaBase As String = ""
            Dim precio As String = ""
            Dim dtListas As New DataTable
            Dim dtDependientes As New DataTable

            ' The cascade matches Insertar's: first-level prices come from PrecioVenta, and
            ' second-level prices from the first-level result.
            dtListas = RetornaCodListaDependientes(CodLista, Codigo_Empresa)
            For f As Integer = 0 To dtListas.Rows.Count - 1
                PreciobaseNeto = VerificaExistencia(dtListas.Rows(f).Item("CODLISTA"), CodMoneda, Codigo_Sucursal, CodProducto, Codigo_Empresa)
                porcentajeListaBase = dtListas.Rows(f).Item("PORCENTAJE")
                PreciobaseBruto = Math.Round(CDec(PrecioVenta) + ((CDec(PrecioVenta) * CDec(porcentajeListaBase)) / 100), 5)
                precio = PreciobaseBruto
                PreciobaseBruto = PreciobaseBruto.Replace(".", "")
                PreciobaseBruto = PreciobaseBruto.Replace(",", ".")
                porcentajeListaBase = porcentajeListaBase.Replace(".", "")
                porcentajeListaBase = porcentajeListaBase.Replace(",", ".")
                If (PreciobaseNeto > 0) Then
                    sql = sql & "UPDATE PRECIO SET PRECIOVENTA = " & PreciobaseBruto & ", " _
                                 & " ESTADO= 0, CODPRIORIDAD = " & CodPrioridad & ", CODTIPOCLIENTE = 1, " _
                                 & " CODLISTABASE = " & CodLista & ", PORCENTAJE = " & porcentajeListaBase & ", " _
                                 & " REDONDEO = " & dtListas.Rows(f).Item("REDONDEO") & " " _
                                 & " WHERE CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL =  " & Codigo_Sucursal _
                                 & " AND CODPRODUCTO = " & CodProducto & " AND CODLISTA = " & dtListas.Rows(f).Item("CODLISTA") _
                                 & " " & " AND CODMONEDA = " & CodMoneda & " " & vbCrLf
                Else
                    sql = sql & "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODLISTA, CODTIPOCLIENTE, " _
                            & " CODMONEDA,CODEMPRESA, PRECIOVENTA,CODPRIORIDAD,CODLISTABASE,PORCENTAJE,REDONDEO, " _
                            & " CODUSUARIO, FECGRA,ESTADO) " _
                            & vbCrLf _
                            & " VALUES(" & CodProducto & "," & Codigo_Sucursal & "," _
                            & dtListas.Rows(f).Item("CODLISTA") & ", 1, " & CodMoneda & ", " _
                            & " " & Codigo_Empresa & ", " _
                            & PreciobaseBruto & ",  " & CodPrioridad & ", " & CodLista & ", " & porcentajeListaBase & ", " _
                            & " " & dtListas.Rows(f).Item("REDONDEO") & ", " & Codigo_Usuario _
                            & ", GETDATE(), 0 )" & vbCrLf
                End If

                dtDependientes = RetornaCodListaDependientes(dtListas.Rows(f).Item("CODLISTA"), Codigo_Empresa)
                If (dtDependientes.Rows.Count > 0) Then
                    Dim v_precio As String = precio
                    For h As Integer = 0 To dtDependientes.Rows.Count - 1
                        PreciobaseNeto = 0
                        Dim NuevoPrecio As String = ""
                        porcentajeListaBase = ""
                        PreciobaseNeto = VerificaExistencia(dtDependientes.Rows(h).Item("CODLISTA"), CodMoneda, Codigo_Sucursal, CodProducto, Codigo_Empresa)
                        porcentajeListaBase = dtDependientes.Rows(h).Item("PORCENTAJE")
                        NuevoPrecio = Math.Round(CDec(v_precio) + ((CDec(v_precio) * CDec(porcentajeListaBase)) / 100), 5)
                        NuevoPrecio = NuevoPrecio.Replace(".", "")
                        NuevoPrecio = NuevoPrecio.Replace(",", ".")
                        porcentajeListaBase = porcentajeListaBase.Replace(".", "")
                        porcentajeListaBase = porcentajeListaBase.Replace(",", ".")
                        If (PreciobaseNeto > 0) Then
                            sql = sql & "UPDATE PRECIO SET PRECIOVENTA = " & NuevoPrecio & ", " _
                                             & " ESTADO= 0, CODPRIORIDAD = " & CodPrioridad & ", CODTIPOCLIENTE = 1, " _
                                             & " CODLISTABASE = " & dtListas.Rows(f).Item("CODLISTA") & ", PORCENTAJE = " & porcentajeListaBase & ", " _
                                             & " REDONDEO = " & dtDependientes.Rows(h).Item("REDONDEO") & " " _
                                             & " WHERE CODEMPRESA = " & Codigo_Empresa & " AND CODSUCURSAL =  " & Codigo_Sucursal _
                                             & " AND CODPRODUCTO = " & CodProducto & " AND CODLISTA = " & dtDependientes.Rows(h).Item("CODLISTA") _
                                             & " " & " AND CODMONEDA = " & CodMoneda & " " & vbCrLf
                        Else
                            sql = sql & "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODLISTA, CODTIPOCLIENTE, " _
                                    & " CODMONEDA,CODEMPRESA, PRECIOVENTA,CODPRIORIDAD,CODLISTABASE,PORCENTAJE,REDONDEO, " _
                                    & " CODUSUARIO, FECGRA,ESTADO) " _
                                    & vbCrLf _
                                    & " VALUES(" & CodProducto & ", " & Codigo_Sucursal & " ," _
                                    & dtDependientes.Rows(h).Item("CODLISTA") & ", 1, " & CodMoneda & ", " _
                                    & " " & Codigo_Empresa & ", " _
                                    & NuevoPrecio & ",  " & CodPrioridad & ", " & dtListas.Rows(f).Item("CODLISTA") & ", " & porcentajeListaBase & ", " _
                                    & " " & dtDependientes.Rows(h).Item("REDONDEO") & ", " & Codigo_Usuario _
                                    & ", GETDATE(), 0 )" & vbCrLf
                        End If
                    Next
                End If
            Next
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Only the edited row's price is a parameter; the cascade's values are already written
            ' into the text.
            cmd.Parameters.AddWithValue("@PrecioVenta", v_PrecioVenta)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' As in Insertar, the audit uses cmd inside the open transaction and runs before
            ' Commit, so if it throws, the price changes roll back.
            Auditoria.InsertarTabla("Precios", _
                                    "Producto: " & funcion.Descripcion_Tabla("CODIGOBARRA", "PRODUCTOS", "CODPRODUCTO", CodProducto, Codigo_Empresa), _
                                    "Lista: " & funcion.Descripcion_Tabla("DESLISTA", "TIPOLISTA", "CODLISTA", CodLista, Codigo_Empresa) & " Precio:" & _
                                      v_PrecioVenta & " Modifica todas las Listas Bases que correpondan", 0, 1, 0, Codigo_Usuario, Codigo_Empresa, cmd)
            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarPrecio")
            Catch exp As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Modificar = False
                End If
            End Try
            Modificar = False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal Codigo_Empresa As Long) As DataTable
        ' The table is a field reused on every call, so a table returned earlier is emptied
        ' and refilled. Any error is shown in a message and the table comes back empty.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Only active products of the company (PRODUCTOACTIVO = 1) are listed.
        sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & Codigo_Empresa & " AND PRODUCTOACTIVO = 1"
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
    ''' Fills the reused dtDescripcion with one product's code, trimmed bar code and trimmed
    ''' description. A table returned earlier is emptied by the next call, and an error leaves the
    ''' table empty after a message.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal empcodigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODPRODUCTO, RTRIM(CODIGOBARRA) AS CODIGOBARRA, RTRIM(DESPRODUCTO) AS DESPRODUCTO FROM  PRODUCTOS WHERE CODPRODUCTO = " & codigo_de_busqueda & " AND CODEMPRESA = " & _
                empcodigo & ""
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
    ''' Returns True when the company has at least one price row for the product. The SQL CASE turns
    ''' the count into the text 'True' or 'False', which is compared here as a string. The product
    ''' code travels as a parameter, and Nothing is sent as an empty string.
    ''' </summary>
    Public Function ExistePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and codproducto = @CodProducto) <= 0  then 'False' " _
                + "when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and codproducto = @CodProducto) > 0  then 'True' end as Existe "
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CodProducto", If(Codigo_Producto, ""))
            ' ExecuteReader sits outside any Catch, so a query failure reaches the caller; the
            ' outer Finally still closes the connection in that case.
            dr = cmd.ExecuteReader
            cmd.Parameters.Clear()
            Try
                ' If reading fails, the empty Catch hides the error and the function keeps its
                ' default result, False.
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    ExistePrecio = True
                Else
                    ExistePrecio = False
                End If
            Catch
            Finally
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally
            ' On normal paths the inner Finally has already closed the connection; this check
            ' covers failures that happen before that block runs.
            If sqlc.State <> ConnectionState.Closed Then ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Performs the same CASE-and-count check as ExistePrecio, narrowed to one branch, list and
    ''' currency.
    ''' </summary>
    Public Function ExisteDetallePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long, ByVal CodLista As Long, ByVal Codigo_Moneda As Long, ByVal CodTipoListaBase As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""
        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & "  and codlista = " & CodLista & " and codmoneda = " & Codigo_Moneda & ") <= 0  then 'False' " _
                + "when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & " and codlista = " & CodLista & "  and codmoneda = " & Codigo_Moneda & ") > 0  then 'True' end as Existe "
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CodProducto", If(Codigo_Producto, ""))
            dr = cmd.ExecuteReader
            cmd.Parameters.Clear()
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    ExisteDetallePrecio = True
                Else
                    ExisteDetallePrecio = False
                End If
            Catch
            Finally
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally
            If sqlc.State <> ConnectionState.Closed Then ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Fills the shared dt with every price of a product in the company, joined to the names of its
    ''' list, branch, currency, priority, product, VAT coefficient and base list. The INNER JOIN
    ''' drops price rows whose branch has no SUCURSAL row, while the outer joins keep rows with NULL
    ''' names. PRECIOVENTABRUTO is a constant zero column that nothing here fills.
    ''' </summary>
    Public Function CargarPrecio(ByVal codigo_de_busqueda As Long, ByVal canDecimales As Integer, ByVal empcodigo As Long) As DataTable
        ' Because dt is reused, a table returned by an earlier call is emptied here.
        dt.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' A NULL REDONDEO comes back as 0, and DESLISTA1 comes back as an empty string when no
        ' base list matches.
        sql = "SELECT PR.CODLISTA, RTRIM(TC.NUMLISTA) AS NUMLISTA, RTRIM(TC.DESLISTA) AS DESLISTA, " + _
                 "PR.CODSUCURSAL,RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL,RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " + _
                           "PR.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " + _
                           " RTRIM(M.DESMONEDA) AS DESMONEDA, PR.CODPRIORIDAD,RTRIM(PP.NUMPRIORIDAD) AS NUMPRIORIDAD,RTRIM(PP.DESPRIORIDAD) AS DESPRIORIDAD, " + _
                           "PR.CODPRODUCTO,RTRIM(PO.CODIGOBARRA) AS CODIGOBARRA,RTRIM(PO.DESPRODUCTO) AS DESPRODUCTO, PR.CODUSUARIO, PR.CODEMPRESA, " + _
                           "PR.PRECIOVENTA AS PRECIOVENTANETO, 0.00000 AS PRECIOVENTABRUTO, I.COHEFICIENTE AS COHEFICIENTE, PR.FECGRA, M.DECIMALES,RTRIM(LB.NUMLISTA) AS NUMLISTA1,ISNULL(RTRIM(LB.DESLISTA),'') AS DESLISTA1,PR.PORCENTAJE, ISNULL(PR.REDONDEO,0) AS REDONDEO " + _
                            "FROM PRECIO PR INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " + _
                            "LEFT OUTER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA " + _
                            "LEFT OUTER JOIN TIPOLISTA TC ON PR.CODLISTA = TC.CODLISTA " + _
                            "LEFT OUTER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD " + _
                            "LEFT OUTER JOIN PRODUCTOS PO ON PR.CODPRODUCTO = PO.CODPRODUCTO " + _
                            "LEFT OUTER JOIN IVA I ON PO.CODIVA = I.CODIVA " + _
                            "LEFT OUTER JOIN TIPOLISTA LB ON PR.CODLISTABASE = LB.CODLISTA " + _
                            "WHERE PR.CODPRODUCTO = " & codigo_de_busqueda & " AND PR.CODEMPRESA = " & empcodigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns the lists whose base is codlista, each with its percentage, currency and rounding,
    ''' with NULLs read as 0. It uses sqlc1, cmd1 and sql1 because Insertar and Modificar call it
    ''' while sql still holds their unfinished batch. A new table is made on each call, so earlier
    ''' results stay intact. An error shows a message and returns an empty table, which skips that
    ''' branch of the cascade.
    ''' </summary>
    Public Function RetornaCodListaDependientes(codlista As Long, empCodigo As Long) As DataTable
        Dim dtTablaLista = New DataTable
        sql1 = ""
        sql1 = "SELECT ISNULL(TL.CODLISTA,0) AS CODLISTA, ISNULL(TL.PORCENTAJE,0) AS PORCENTAJE, ISNULL(TL.CODMONEDA,0) AS CODMONEDA, ISNULL(TL.REDONDEO,0) AS REDONDEO " & _
                " FROM TIPOLISTA TL " & _
                "WHERE TL.CODEMPRESA = " & empCodigo & " AND TL.CODLISTABASE = " & codlista & " "
        Try
            ser.Abrir(sqlc1)
            cmd1.Connection = sqlc1
            cmd1.CommandText = sql1
            da = New SqlDataAdapter(cmd1)
            da.Fill(dtTablaLista)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc1)
        End Try
        Return dtTablaLista
    End Function

    ''' <summary>
    ''' Returns the stored price for one product, list, currency and branch as text, or 0 when there
    ''' is no row or an error occurs (an error also shows a message). If several rows match, only
    ''' the first is read. It uses sqlc2, cmd2 and sql2 for the same reason as
    ''' RetornaCodListaDependientes. Its local dt hides the field of that name, so CargarPrecio's
    ''' table is not touched.
    ''' </summary>
    Public Function VerificaExistencia(codlista As Long, codmoneda As Long, codsucursal As Long, codproducto As Long, codempresa As Long) As String
        Dim dt As New DataTable
        sql2 = ""
        sql2 = "SELECT ISNULL(PRECIOVENTA,0) AS PRECIOVENTA " & _
                " FROM PRECIO WHERE CODEMPRESA = " & codempresa & " AND CODMONEDA = " & codmoneda & " AND " & _
                "CODLISTA = " & codlista & " " & _
                " AND CODPRODUCTO = " & codproducto & " " & _
                "AND CODSUCURSAL = " & codsucursal & " "
        Try
            ser.Abrir(sqlc2)
            cmd2.Connection = sqlc2
            cmd2.CommandText = sql2
            da = New SqlDataAdapter(cmd2)
            da.Fill(dt)
            Try
                If dt.Rows.Count = 0 Then
                    Return 0
                Else
                    ' The Object value becomes the String return type here; callers store it in a
                    ' Decimal and compare it with 0.
                    Return dt.Rows(0).Item("PRECIOVENTA")
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
                Return 0
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' This Finally also runs after the Return statements above, so sqlc2 is closed on
            ' every path.
            ser.Cerrar(sqlc2)
        End Try
        Return 0
    End Function
End Class
