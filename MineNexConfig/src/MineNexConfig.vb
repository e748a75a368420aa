' Stores, changes, deletes and reads the sales configuration rows in VENTASCONFIG for a company,
' and writes an audit movement for each change. Every write method opens the shared connection
' through ser, starts a named ReadCommitted transaction, binds the shared command to it, runs one
' statement, then hands that same command to Auditoria.InsertarMovimiento before committing. Any
' failure rolls back and returns False, and the Finally block closes the connection through ser on
' every path. Because the connection, command, transaction, SQL text and adapter are class fields
' reused by every call, one instance should not run two of these methods at the same time. The two
' read methods refill and return tables held in fields.
Imports Funcion.Funcion
Public Class MineNexConfig

    Private ser As New BD.ABD
    Private sentFuncion As New Funcion.Funcion
    Private Auditoria As New SentAuditoria.Auditoria

    Private cmd As New SqlClient.SqlCommand
    Private sqlc As New SqlClient.SqlConnection
    Private myTrans As SqlClient.SqlTransaction

    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter
    Private sql As String

    ''' <summary>
    ''' The same two DataTable instances are cleared and refilled on each read, so a caller holding
    ''' an earlier result sees it change on the next call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtCargarCiudad As DataTable

    Private CodVentasConfig As String

    ''' <summary>
    ''' Turns Nothing or the literal text "NULL" into DBNull.Value and returns any other string
    ''' unchanged. The write methods rely on it to send NULL for the fields they mark "NULL" below.
    ''' </summary>
    Private Shared Function ValorParametro(ByVal valor As String) As Object
        If valor Is Nothing OrElse valor = "NULL" Then
            Return DBNull.Value
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Adds one configuration row. The flag arguments arrive as strings where "1" means yes; the
    ''' six lookup codes use "0" for no selection.
    ''' </summary>
    Public Function Insertar(ByVal vencimientoFactura As String, ByVal PorcientoDescuento As String, ByVal ControlDeLimite As String, ByVal modificaPrecio As String, ByVal stockNegativo As String, ByVal cliente As String, ByVal CodUsuario As Long, ByVal CodEmpresa As Long, ByVal Comprobante As String, ByVal Ticket As String, ByVal producto As String, ByVal mayorista As String, ByVal minorista As String, ByVal observacion As String, ByVal codSucursal As Long) As Boolean

        Dim CodVentasConfig As Long, ControlLimite As String, Modificar_Precio As String, Stock_Negativo As String

        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarVentasConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' The new key is one above the current highest CODCONFIG returned by Maximo: if the
        ' highest is 7, the new row gets 8.
        CodVentasConfig = sentFuncion.Maximo("CodConfig", "VentasConfig") + 1

        ' A code of "0" becomes "NULL", so ValorParametro binds DBNull and the column is left
        ' empty instead of pointing at code 0. For example, cliente "0" becomes "NULL" and is
        ' stored as NULL.
        If cliente = "0" Then
            cliente = "NULL"
        End If

        If Comprobante = "0" Then
            Comprobante = "NULL"
        End If

        If Ticket = "0" Then
            Ticket = "NULL"
        End If

        If producto = "0" Then
            producto = "NULL"
        End If

        If mayorista = "0" Then
            mayorista = "NULL"
        End If

        If minorista = "0" Then
            minorista = "NULL"
        End If

        ' The Si/No texts feed only the audit description. The table columns receive the raw flag
        ' strings through the parameters below.
        If ControlDeLimite = "1" Then
            ControlLimite = "Si"
        Else
            ControlLimite = "No"
        End If

        If modificaPrecio = "1" Then
            Modificar_Precio = "Si"
        Else
            Modificar_Precio = "No"
        End If

        If stockNegativo = "1" Then
            Stock_Negativo = "Si"
        Else
            Stock_Negativo = "No"
        End If

        Try

            sql = ""
            ' The user, company and new key are Long values joined directly into the text, while
            ' the other fields go through parameters. FECGRA takes the database server's clock
            ' through GETDATE().
            sql = "INSERT INTO VENTASCONFIG(CODUSUARIO, CODEMPRESA, CODCONFIG, VENCIMIENTOFACTURA, PORCIENTODESCUENTO, CONTROLLIMITE, MODIFICAPRECIO, " & _
                  "STOCKNEGATIVO, CLIENTE, RANGOCOMPROBANTE, RANGOTICKET, FECGRA, PRODUCTODESCUENTO, MAYORISTA, MINORISTA, OBSERVACION) " & _
                  "VALUES (" & CodUsuario & ", " & CodEmpresa & ", " & CodVentasConfig & ", @VENCIMIENTOFACTURA, @PORCIENTODESCUENTO, " & _
                  "@CONTROLLIMITE, @MODIFICAPRECIO, @STOCKNEGATIVO, @CLIENTE,@RANGOCOMPROBANTE,@RANGOTICKET,GETDATE(), " & _
                  "@PRODUCTODESCUENTO, @MAYORISTA, @MINORISTA, @OBSERVACION)"


            cmd.CommandText = sql
            ' Parameters are cleared before and after because the command object is shared by
            ' every method in the class.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@VENCIMIENTOFACTURA", ValorParametro(vencimientoFactura))
            cmd.Parameters.AddWithValue("@PORCIENTODESCUENTO", ValorParametro(PorcientoDescuento))
            cmd.Parameters.AddWithValue("@CONTROLLIMITE", ValorParametro(ControlDeLimite))
            cmd.Parameters.AddWithValue("@MODIFICAPRECIO", ValorParametro(modificaPrecio))
            cmd.Parameters.AddWithValue("@STOCKNEGATIVO", ValorParametro(stockNegativo))
            cmd.Parameters.AddWithValue("@CLIENTE", ValorParametro(cliente))
            cmd.Parameters.AddWithValue("@RANGOCOMPROBANTE", ValorParametro(Comprobante))
            cmd.Parameters.AddWithValue("@RANGOTICKET", ValorParametro(Ticket))
            cmd.Parameters.AddWithValue("@PRODUCTODESCUENTO", ValorParametro(producto))
            cmd.Parameters.AddWithValue("@MAYORISTA", ValorParametro(mayorista))
            cmd.Parameters.AddWithValue("@MINORISTA", ValorParametro(minorista))
            ' A missing observation is stored as an empty string, not as NULL as the other
            ' parameters would be.
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The audit call gets the command that is bound to the open transaction. The branch,
            ' voucher and client codes are turned into display text through Descripcion_Tabla.
            ' This method passes 1 in the first of the three flag arguments after the observation;
            ' Modificar uses the second and Eliminar the third.
            Auditoria.InsertarMovimiento("Configuración de Stock", sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, CodEmpresa), "Factura = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Comprobante, CodEmpresa) & " - Boleta = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Ticket, CodEmpresa), "Vencimiento Factura = " & vencimientoFactura & " - % Desc. = " & PorcientoDescuento & " - Clientes Generales = " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", cliente, CodEmpresa), "Control Limite = " & ControlLimite & " - Modificar Precio = " & Modificar_Precio & " - Stock Negativo = " & Stock_Negativo, 0, 0, Now.ToShortDateString, Now.ToShortDateString, observacion, 0, 0, 1, 0, 0, CodUsuario, CodEmpresa, cmd)

            ' The commit comes only after both the insert and the audit call have returned, so a
            ' failure in either one reaches the rollback.
            myTrans.Commit()

            Return True

        Catch ex As Exception

            Try

                ' Rolls back by the name given to BeginTransaction. If the rollback itself raises
                ' a SqlException while the transaction still has a connection, the method returns
                ' False at once with no message. Otherwise the error is shown and False is
                ' returned.
                myTrans.Rollback("InsertarVentasConfig")

            Catch ex2 As SqlClient.SqlException

                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try

            MsgBox(ex.ToString)

            Return False

        Finally

            ' Runs after the Return True as well, so the connection is closed on success and on
            ' failure.
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Overwrites an existing row found by key and company with the given values, applying the same
    ''' "0" to NULL and Si/No handling as Insertar.
    ''' </summary>
    Public Function Modificar(ByVal Codigo_de_VentasConfig As Long, ByVal vencimientoFactura As String, ByVal PorcientoDescuento As String, ByVal ControlDeLimite As String, ByVal modificaPrecio As String, ByVal stockNegativo As String, ByVal cliente As String, ByVal CodUsuario As Long, ByVal CodEmpresa As Long, ByVal Comprobante As String, ByVal Ticket As String, ByVal producto As String, ByVal mayorista As String, ByVal minorista As String, ByVal observacion As String, ByVal codSucursal As Long) As Boolean


        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarVentasConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Dim ControlLimite As String, Modificar_Precio As String, Stock_Negativo As String

        If cliente = "0" Then
            cliente = "NULL"
        End If

        If Comprobante = "0" Then
            Comprobante = "NULL"
        End If

        If Ticket = "0" Then
            Ticket = "NULL"
        End If

        If producto = "0" Then
            producto = "NULL"
        End If

        If mayorista = "0" Then
            mayorista = "NULL"
        End If

        If minorista = "0" Then
            minorista = "NULL"
        End If

        If ControlDeLimite = "1" Then
            ControlLimite = "Si"
        Else
            ControlLimite = "No"
        End If

        If modificaPrecio = "1" Then
            Modificar_Precio = "Si"
        Else
            Modificar_Precio = "No"
        End If

        If stockNegativo = "1" Then
            Stock_Negativo = "Si"
        Else
            Stock_Negativo = "No"
        End If

        Try

            sql = ""
            ' CODUSUARIO is replaced by the caller, and FECGRA is reset to the server time on each
            ' change. The WHERE clause matches both CODCONFIG and CODEMPRESA, so a key that
            ' belongs to another company updates nothing.
            sql = "UPDATE VENTASCONFIG SET VENCIMIENTOFACTURA = @VENCIMIENTOFACTURA, " & "PORCIENTODESCUENTO = @PORCIENTODESCUENTO, " & _
                  "CONTROLLIMITE = @CONTROLLIMITE, MODIFICAPRECIO = @MODIFICAPRECIO, STOCKNEGATIVO = " & _
                  "@STOCKNEGATIVO, CODUSUARIO = " & CodUsuario & ", CLIENTE = @CLIENTE , " & _
                  "RANGOCOMPROBANTE = @RANGOCOMPROBANTE,RANGOTICKET = @RANGOTICKET,FECGRA = GETDATE(), " & _
                  "PRODUCTODESCUENTO = @PRODUCTODESCUENTO, MAYORISTA = @MAYORISTA, MINORISTA = @MINORISTA, " & _
                  "OBSERVACION = @OBSERVACION WHERE CODCONFIG = " & Codigo_de_VentasConfig & " AND " & _
                  "CODEMPRESA = " & CodEmpresa & " "


            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@VENCIMIENTOFACTURA", ValorParametro(vencimientoFactura))
            cmd.Parameters.AddWithValue("@PORCIENTODESCUENTO", ValorParametro(PorcientoDescuento))
            cmd.Parameters.AddWithValue("@CONTROLLIMITE", ValorParametro(ControlDeLimite))
            cmd.Parameters.AddWithValue("@MODIFICAPRECIO", ValorParametro(modificaPrecio))
            cmd.Parameters.AddWithValue("@STOCKNEGATIVO", ValorParametro(stockNegativo))
            cmd.Parameters.AddWithValue("@CLIENTE", ValorParametro(cliente))
            cmd.Parameters.AddWithValue("@RANGOCOMPROBANTE", ValorParametro(Comprobante))
            cmd.Parameters.AddWithValue("@RANGOTICKET", ValorParametro(Ticket))
            cmd.Parameters.AddWithValue("@PRODUCTODESCUENTO", ValorParametro(producto))
            cmd.Parameters.AddWithValue("@MAYORISTA", ValorParametro(mayorista))
            cmd.Parameters.AddWithValue("@MINORISTA", ValorParametro(minorista))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The audit flags here are 0, 1, 0, the same pattern that ActualizarPorcInteres uses.
            Auditoria.InsertarMovimiento("Configuración de Stock", sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, CodEmpresa), "Factura = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Comprobante, CodEmpresa) & " - Boleta = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Ticket, CodEmpresa), "Vencimiento Factura = " & vencimientoFactura & " - % Desc. = " & PorcientoDescuento & " - Clientes Generales = " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", cliente, CodEmpresa), "Control Limite = " & ControlLimite & " - Modificar Precio = " & Modificar_Precio & " - Stock Negativo = " & Stock_Negativo, 0, 0, Now.ToShortDateString, Now.ToShortDateString, observacion, 0, 0, 0, 1, 0, CodUsuario, CodEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            ' Unlike Insertar, the error is shown before the rollback is tried.
            MsgBox(ex.ToString)

            Try

                myTrans.Rollback("ModificarVentasConfig")

            Catch ex2 As SqlClient.SqlException

                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try

            Return False

        Finally

            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Deletes a row by key only. Every other argument is used only to build the audit text, and
    ''' the key is a String passed as a parameter.
    ''' </summary>
    Public Function Eliminar(ByVal Codigo_De_VentasConfig As String, ByVal vencimientoFactura As String, ByVal PorcientoDescuento As String, ByVal ControlDeLimite As String, ByVal modificaPrecio As String, ByVal stockNegativo As String, ByVal cliente As String, ByVal CodUsuario As Long, ByVal CodEmpresa As Long, ByVal Comprobante As String, ByVal Ticket As String, ByVal producto As String, ByVal mayorista As String, ByVal minorista As String, ByVal observacion As String, ByVal codSucursal As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarVentasConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Dim ControlLimite As String, Modificar_Precio As String, Stock_Negativo As String

        ' This method has no "0" to "NULL" step, so the codes reach the audit lookups exactly as
        ' the caller gave them.
        If ControlDeLimite = "1" Then
            ControlLimite = "Si"
        Else
            ControlLimite = "No"
        End If

        If modificaPrecio = "1" Then
            Modificar_Precio = "Si"
        Else
            Modificar_Precio = "No"
        End If

        If stockNegativo = "1" Then
            Stock_Negativo = "Si"
        Else
            Stock_Negativo = "No"
        End If

        Try

            sql = ""
            ' The delete filters on CODCONFIG alone and does not check the company.
            sql = "DELETE FROM VENTASCONFIG WHERE CODCONFIG = @CODCONFIG "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODCONFIG", ValorParametro(Codigo_De_VentasConfig))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The audit flags here are 0, 0, 1.
            Auditoria.InsertarMovimiento("Configuración de Stock", sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, CodEmpresa), "Factura = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Comprobante, CodEmpresa) & " - Boleta = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", Ticket, CodEmpresa), "Vencimiento Factura = " & vencimientoFactura & " - % Desc. = " & PorcientoDescuento & " - Clientes Generales = " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", cliente, CodEmpresa), "Control Limite = " & ControlLimite & " - Modificar Precio = " & Modificar_Precio & " - Stock Negativo = " & Stock_Negativo, 0, 0, Now.ToShortDateString, Now.ToShortDateString, observacion, 0, 0, 0, 0, 1, CodUsuario, CodEmpresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            ' This failure path shows no message. The caller only receives False.
            Try

                myTrans.Rollback("EliminarVentasConfig")

            Catch ex2 As SqlClient.SqlException

                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try

            Return False

        Finally

            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Lists the configuration keys of one company in ascending order. The argument is the company
    ''' code.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable

        ' Existing rows are cleared first so that Fill does not append to the previous result.
        dtCodigo.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODCONFIG FROM VENTASCONFIG WHERE " & _
              "CODEMPRESA = " & codigo & " ORDER BY CODCONFIG"

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlClient.SqlDataAdapter(cmd)

            ' A failed query shows the error and returns an empty table.
            da.Fill(dtCodigo)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo

    End Function

    ''' <summary>
    ''' Reads one configuration row by key and company, together with the linked client and product
    ''' data. ActualizarPorcInteres reads the columns of this result by name.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigoVentasConfig As Long, ByVal codEmpresa As Long) As DataTable

        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        ' The LEFT OUTER JOINs keep the row when no client or product is set. ISNULL then gives 0
        ' for the missing codes and empty text for the missing names, so callers never receive
        ' DBNull in those columns. DESCRIPCIONCLIENTE is built as NOMBRE then APELLIDO, while the
        ' audit lookups build APELLIDO then NOMBRE.
        sql = " SELECT RTRIM(V.VENCIMIENTOFACTURA) AS VENCIMIENTOFACTURA, " & _
               " V.PORCIENTODESCUENTO AS PORCIENTODESCUENTO, " & _
               " V.CONTROLLIMITE AS CONTROLLIMITE , " & _
               " V.MODIFICAPRECIO AS MODIFICAPRECIO, " & _
               " V.STOCKNEGATIVO AS STOCKNEGATIVO, " & _
               " ISNULL(V.CLIENTE,0) AS CODCLIENTE, " & _
               " RTRIM(ISNULL(NUMCLIENTE, '')) AS NUMCLIENTE, " & _
               " RTRIM(ISNULL(NOMBRE, '')) + ' '+ RTRIM(ISNULL(APELLIDO,'')) AS DESCRIPCIONCLIENTE, " & _
               " ISNULL(V.RANGOCOMPROBANTE, 0) AS CODCOMPROBANTE, " & _
               " ISNULL(V.RANGOTICKET, 0) AS TICKET, " & _
               " ISNULL(V.PRODUCTODESCUENTO, 0) AS CODPRODUCTO, " & _
               " RTRIM(ISNULL(P.CODIGOBARRA, '')) AS CODIGOBARRA, " & _
               " RTRIM(ISNULL(P.DESPRODUCTO, '')) AS PRODUCTO, " & _
               " ISNULL(V.MAYORISTA, 0) AS MAYORISTA, " & _
               " ISNULL(V.MINORISTA, 0) AS MINORISTA, " & _
               " RTRIM(ISNULL(V.OBSERVACION, '')) AS OBSERVACION, " & _
               " ISNULL(V.PORCINTERESCRED, 0) AS PORCINTERESCRED " & _
               " FROM VENTASCONFIG V " & _
               " LEFT OUTER JOIN CLIENTES C ON V.CLIENTE = C.CODCLIENTE " & _
               " LEFT OUTER JOIN PRODUCTOS P ON V.PRODUCTODESCUENTO = P.CODPRODUCTO " & _
               " WHERE V.CODCONFIG = " & codigoVentasConfig & _
               "  AND V.CODEMPRESA = " & codEmpresa & ""
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlClient.SqlDataAdapter(cmd)

            da.Fill(dtDescripcion)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion

    End Function

    ''' <summary>
    ''' Sets only the credit interest percentage of a row. The audit text is rebuilt from
    ''' dtDescripcion, which must already hold at least one row with the columns returned by
    ''' DsRecorrerDescripcion, because row 0 is read before the Try block.
    ''' </summary>
    Function ActualizarPorcInteres(ByVal codigoVentasConfig As Long, ByVal porcInteres As String, ByVal codEmpresa As Long, ByVal sucCodigo As Long, ByVal codUsuario As Long, ByVal dtDescripcion As DataTable) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizarVentasConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' Converts a number written with dot thousands separators and a decimal comma into
        ' dot-decimal text. For example, "1.234,5" becomes "1234,5" after the first step and
        ' "1234.5" after the second.
        Dim porcInt As String = porcInteres.Replace(".", "")
        porcInt = porcInt.Replace(",", ".")

        ' The discount read from the row goes through the same conversion, and the result is used
        ' only in the audit text.
        Dim porcDesc As String = dtDescripcion.Rows(0).Item("PORCIENTODESCUENTO")
        porcDesc = porcDesc.Replace(".", "")
        porcDesc = porcDesc.Replace(",", ".")
        
        Dim controlLimite As String, modificaPrecio As String, stockNegativo As String

        ' Each flag column is compared with 0 through late binding: 0 gives "No", and any other
        ' value gives "Si".
        If dtDescripcion.Rows(0).Item("CONTROLLIMITE") = 0 Then
            controlLimite = "No"
        Else
            controlLimite = "Si"
        End If

        If dtDescripcion.Rows(0).Item("MODIFICAPRECIO") = 0 Then
            modificaPrecio = "No"
        Else
            modificaPrecio = "Si"
        End If

        If dtDescripcion.Rows(0).Item("STOCKNEGATIVO") = 0 Then
            stockNegativo = "No"
        Else
            stockNegativo = "Si"
        End If

        Try

            sql = ""
            ' The update filters by CODCONFIG only, and the value bound as @PORCINTERESCRED is the
            ' converted text.
            sql = " UPDATE VENTASCONFIG SET PORCINTERESCRED = @PORCINTERESCRED" & _
                  " WHERE CODCONFIG = " & codigoVentasConfig & " "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PORCINTERESCRED", ValorParametro(porcInt))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' Every voucher, client and observation value in the audit comes from row 0 of
            ' dtDescripcion rather than from arguments. The flags passed are 0, 1, 0, as in
            ' Modificar.
            Auditoria.InsertarMovimiento("Porcentaje de Interés", sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", sucCodigo, codEmpresa), "Factura = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", dtDescripcion.Rows(0).Item("CODCOMPROBANTE"), codEmpresa) & " - Boleta = " & sentFuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", dtDescripcion.Rows(0).Item("TICKET"), codEmpresa), "Vencimiento Factura = " & dtDescripcion.Rows(0).Item("VENCIMIENTOFACTURA") & " - % Desc. = " & porcDesc & " - Clientes Generales = " & sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "CLIENTES", "CODCLIENTE", dtDescripcion.Rows(0).Item("CODCLIENTE"), codEmpresa), "Control Limite = " & controlLimite & " - Modificar Precio = " & modificaPrecio & " - Stock Negativo = " & stockNegativo, 0, 0, Now.ToShortDateString, Now.ToShortDateString, dtDescripcion.Rows(0).Item("OBSERVACION"), 0, 0, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()

            Return True

        Catch ex As Exception

            ' The rollback handling matches Eliminar: no message is shown, and False is returned.
            Try

                myTrans.Rollback("ActualizarVentasConfig")

            Catch ex2 As SqlClient.SqlException

                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try

            Return False

        Finally

            ser.Cerrar(sqlc)
        End Try

    End Function


End Class
