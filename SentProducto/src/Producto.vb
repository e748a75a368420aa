' Adds, changes, deletes and reads product records in a SQL Server database, together with each
' product's prices by list and stock by branch. Each write method opens the shared connection
' through ser and starts a named transaction. It then builds its statement on the one shared
' command, placing numeric codes in the SQL text and binding the rest as parameters, and writes an
' audit entry through that same command before it commits or rolls back. Read methods fill reused
' DataTables, or a new DataSet, from joins over the lookup tables. All methods share the
' connection, command, SQL text and adapter fields, so calls on one instance must not overlap.
Imports System.Data.SqlClient
Imports BD.ABD
Imports SentAuditoria
Imports Funcion
Imports System.IO
Public Class Producto

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' Connection used by every method except DsRecorrerDescripcionDs and ExecuteScalar; it is
    ''' opened and closed through ser on each call rather than kept open between calls.
    ''' </summary>
    Private sqlc As SqlConnection
    ''' <summary>
    ''' Single command object reused by the write and read methods; each write clears its Parameters
    ''' in Finally so the next call does not find names already bound.
    ''' </summary>
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' These four tables are created once per instance and refilled in place, so a reference
    ''' returned by an earlier call has its rows replaced when the same method runs again.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtListaPrecio As New DataTable("LISTAPRECIO")
    Private dtExistencia As New DataTable("EXISTENCIA")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private file As FileStream
    Private datos() As Byte
    Private i As Integer
    Private ds As DataSet
    ''' <summary>
    ''' Separate connection, obtained from ser.Abrir(), used by DsRecorrerDescripcionDs and
    ''' ExecuteScalar instead of sqlc.
    ''' </summary>
    Private cnn As SqlConnection

    ''' <summary>
    ''' The constructor creates the command and connection only once; every method then rewires and
    ''' reuses these same objects.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand

        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Inserts one product and returns True on commit or False on any failure. The new CODPRODUCTO
    ''' is computed in the same batch, and the optional image, the image column and the audit row
    ''' are written in one transaction, so either all of them persist or none do.
    ''' </summary>
    Public Function Insertar( _
                            ByVal codigoBarra As String, _
                            ByVal codigoOriginal As String, _
                            ByVal codProveedor As Long, _
                            ByVal codFamilia As Long, _
                            ByVal codLinea As Long, _
                            ByVal codRubro As Long, _
                            ByVal codCategoria As Long, _
                            ByVal codSubCategoria As Long, _
                            ByVal codMarca As Long, _
                            ByVal numColor As String, _
                            ByVal co_codEmpresa As String, _
                            ByVal numtalle As String, _
                            ByVal ta_codempresa As String, _
                            ByVal codIva As Integer, _
                            ByVal codMedida As Integer, _
                            ByVal codEstadoProducto As String, _
                            ByVal codMoneda As Integer, _
                            ByVal codDescuento As Integer, _
                            ByVal cuentaMercaderia As String, _
                            ByVal cuentaVenta As String, _
                            ByVal cuentaCosto As String, _
                            ByVal desProducto As String, _
                            ByVal fechaIngreso As String, _
                            ByVal productoActivo As Integer, _
                            ByVal ultimoCosto As String, _
                            ByVal costoAnterior As String, _
                            ByVal porcenComi As String, _
                            ByVal stockMinimo As String, _
                            ByVal stockMaximo As String, _
                            ByVal pesoMinimo As String, _
                            ByVal pesoMaximo As String, _
                            ByVal cantidadMayorista As String, _
                            ByVal stockpaquete As String, _
                            ByVal cantidadunidad As String, _
                            ByVal descuentocantidad As String, _
                            ByVal actualizarStock As Integer, _
                            ByVal ordenListaPrecio As String, _
                            ByVal numFamilia As String, _
                            ByVal numLinea As String, _
                            ByVal numRubro As String, _
                            ByVal observacion As String, _
                            ByVal codUsuario As Long, _
                            ByVal codEmpresa As Long, _
                            ByVal garantia As Integer, _
                           ByVal opcionImprimir As Integer, _
                            Optional ByVal direccionImagen As String = "" _
                            ) _
                           As Boolean

        ' A value of -1, which is what VB gives when True is converted to Integer, is stored as 1;
        ' any other value passes through unchanged.
        If productoActivo = -1 Then
            productoActivo = 1
        End If
        ' An account equal to zero becomes the text "NULL", which AgregarValor later binds as a
        ' database null instead of the number 0.
        If cuentaMercaderia = 0 Then cuentaMercaderia = "NULL"
        If cuentaVenta = 0 Then cuentaVenta = "NULL"
        If cuentaCosto = 0 Then cuentaCosto = "NULL"
        If codigoOriginal = "" Then codigoOriginal = ""
        ' Color number and color company form a pair: if either one is empty, both become "NULL",
        ' so a color is never stored without its company or the reverse.
        If numColor = "" Then
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If
        ' A code of 0 is written into the SQL as the keyword NULL and any other code as its
        ' digits; for example codCategoria 0 gives "NULL" and 12 gives "12".
        Dim sCodCategoria As String = If(codCategoria = 0, "NULL", CStr(codCategoria))
        Dim sCodSubCategoria As String = If(codSubCategoria = 0, "NULL", CStr(codSubCategoria))
        Dim sCodMarca As String = If(codMarca = 0, "NULL", CStr(codMarca))
        ' Size number and size company are paired in the same way as color: one empty value clears
        ' both.
        If numtalle = "" Then
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If
        ' An empty price-list order is stored as 0 rather than null.
        If ordenListaPrecio = "" Then ordenListaPrecio = "0"
        ' The "NULL" marker decides below whether OBSERVACION is written as a literal NULL or as a
        ' bound parameter.
        If observacion = "" Then observacion = "NULL"

        ' Holds the key returned by the INSERT batch; the image UPDATE that follows uses it to
        ' find the new row.
        Dim codigo As Long

        ser.Abrir(sqlc)
        ' BeginTransaction needs an open connection, so ser.Abrir must have opened sqlc; the name
        ' given here is passed to Rollback in the Catch.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProducto")

        ' Everything executed on cmd from here on, including the audit insert that receives cmd,
        ' belongs to this transaction.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The batch reads MAX(CODPRODUCTO)+1 under UPDLOCK and HOLDLOCK inside the
            ' transaction, so two concurrent inserts wait on each other rather than both reading
            ' the same maximum. An empty table gives 0+1 = 1, and a maximum of 57 gives 58. The
            ' VALUES list must follow the column list exactly.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCTO), 0) + 1 " & _
                                "FROM PRODUCTOS WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO PRODUCTOS(CODPRODUCTO, CODRUBRO, CODFAMILIA, " & _
                                        "CODLINEA, NUMCOLOR, COL_CODEMPRESA, " & _
                                        "NUMTALLE, TAL_CODEMPRESA, CODIVA, CODMEDIDA, " & _
                                        "CODMONEDA, CODESTADOPRODUCTO, " & _
                                        "CUENTAMERCADERIA, CUENTAVENTA, CUENTACOSTO, " & _
                                        "CODDESCUENTO, CODUSUARIO, CODEMPRESA, " & _
                                        "DESPRODUCTO, CODIGOBARRA, COSTOANTERIOR, " & _
                                        "STOCKMINIMO, STOCKMAXIMO, " & _
                                        "FECHAINGRESO, CODIGOORIGINAL, PRODUCTOACTIVO, " & _
                                        "ULTIMOCOSTO, PORCENCOMI, FECGRA, CODPROVEEDOR, " & _
                                        "ORDPRE, PESOMINIMO, PESOMAXIMO, " & _
                                        "CANTIDADMAYORISTA, ACTUALIZARSTOCK, COSTOPP, " & _
                                        "CODCATEGORIA, CODSUBCATEGORIA, " & _
                                        "CODMARCA, STOCKPAQUETE, CANTIDAD, PORCENCANTIDAD, " & _
                                        "GARANTIA, OPCIONIMPRIMIR, OBSERVACION) VALUES " & _
                            "(@CODIGO, " & codRubro & ", " & codFamilia & ", " & codLinea & ", " & _
                             " "

            ' A missing color goes into the SQL as the keyword NULL; a present one is bound as
            ' @NUMCOLOR.
            If numColor = "NULL" Then
                sql = sql & numColor & ", "
            Else
                sql = sql & "@NUMCOLOR, "
                cmd.Parameters.AddWithValue("@NUMCOLOR", numColor)
            End If
            ' The color company is always a parameter; when it holds "NULL", AgregarValor binds
            ' DBNull.
            sql = sql & "@COL_CODEMPRESA, "
            AgregarValor("@COL_CODEMPRESA", co_codEmpresa)
            If numtalle = "NULL" Then
                sql = sql & numtalle & ", "
            Else
                sql = sql & "@NUMTALLE, "
                cmd.Parameters.AddWithValue("@NUMTALLE", numtalle)
            End If
            ' COSTOPP receives @ULTIMOCOSTO, so a new product's average cost starts equal to its
            ' last cost. FECGRA is set by the server with GETDATE().
            sql = sql & "@TAL_CODEMPRESA, " & _
                        "" & codIva & ", " & codMedida & ", " & _
                        "" & codMoneda & ", @CODESTADOPRODUCTO, " & _
                        "@CUENTAMERCADERIA, @CUENTAVENTA, @CUENTACOSTO, " & _
                        "" & codDescuento & ", " & codUsuario & ", " & codEmpresa & ", " & _
                        "@DESPRODUCTO, @CODIGOBARRA, @COSTOANTERIOR, " & _
                        "@STOCKMINIMO, @STOCKMAXIMO, " & _
                        "@FECHAINGRESO, @CODIGOORIGINAL, " & productoActivo & ", " & _
                        "@ULTIMOCOSTO, @PORCENCOMI, GETDATE(), " & _
                        "" & codProveedor & ", @ORDPRE, @PESOMINIMO, " & _
                        "@PESOMAXIMO, @CANTIDADMAYORISTA, " & actualizarStock & ", " & _
                        "@ULTIMOCOSTO, " & sCodCategoria & ", " & sCodSubCategoria & ", " & _
                        "" & sCodMarca & ", @STOCKPAQUETE, @CANTIDAD, " & _
                        " @PORCENCANTIDAD, " & garantia & ", " & opcionImprimir & ", "
            ' SqlClient binds parameters by name, so the order of these calls does not have to
            ' match their positions in the SQL text.
            AgregarValor("@TAL_CODEMPRESA", ta_codempresa)
            AgregarValor("@CODESTADOPRODUCTO", codEstadoProducto)
            AgregarValor("@CUENTAMERCADERIA", cuentaMercaderia)
            AgregarValor("@CUENTAVENTA", cuentaVenta)
            AgregarValor("@CUENTACOSTO", cuentaCosto)
            AgregarValor("@COSTOANTERIOR", costoAnterior)
            AgregarValor("@STOCKMINIMO", stockMinimo)
            AgregarValor("@STOCKMAXIMO", stockMaximo)
            AgregarValor("@ULTIMOCOSTO", ultimoCosto)
            AgregarValor("@PORCENCOMI", porcenComi)
            AgregarValor("@ORDPRE", ordenListaPrecio)
            AgregarValor("@PESOMINIMO", pesoMinimo)
            AgregarValor("@PESOMAXIMO", pesoMaximo)
            AgregarValor("@CANTIDADMAYORISTA", cantidadMayorista)
            AgregarValor("@STOCKPAQUETE", stockpaquete)
            AgregarValor("@CANTIDAD", cantidadunidad)
            AgregarValor("@PORCENCANTIDAD", descuentocantidad)
            ' If(x, "") turns Nothing into an empty string, so these three columns receive ""
            ' rather than a database null.
            cmd.Parameters.AddWithValue("@DESPRODUCTO", If(desProducto, ""))
            cmd.Parameters.AddWithValue("@CODIGOBARRA", If(codigoBarra, ""))
            cmd.Parameters.AddWithValue("@FECHAINGRESO", If(fechaIngreso, ""))
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", codigoOriginal)

            ' The observation closes the VALUES list, either as the keyword NULL or as
            ' @OBSERVACION.
            If observacion = "NULL" Then
                sql = sql & " " & observacion & ")"
            Else
                sql = sql & " @OBSERVACION)"
                cmd.Parameters.AddWithValue("@OBSERVACION", observacion)
            End If
            ' The trailing SELECT makes the batch return one row holding the code it just
            ' assigned.
            sql = sql & "SELECT @CODIGO AS CODIGO "
            cmd.CommandText = sql
            ' The reader is closed before the next statement runs on the same connection; a second
            ' command cannot execute while a reader is open on it, unless MARS is enabled.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                dr.Close()
            End If

            ' With a path, the whole file is stored in IMAGEN; without one, IMAGEN is set to NULL.
            If direccionImagen <> "" Then
                file = New IO.FileStream(direccionImagen, IO.FileMode.Open)
                ' The array is sized to the file length; a 2048-byte file gives indices 0 to 2047,
                ' and Read fills the whole array in one call.
                ReDim datos(file.Length() - 1)
                file.Read(datos, 0, file.Length)
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigo & " "

                cmd.CommandText = sql

                ' @IMAGEN is added to the parameters already on cmd, which are only cleared in
                ' Finally.
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()
                file.Close()
            Else
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The audit entry receives cmd, so it is written inside the same transaction. The
            ' three numeric flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            auditoria.InsertarTabla("Producto", _
            "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", _
            "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & " Codigo Rubro =  " & numRubro & _
            "  Descripcion =  " & desProducto & " ", 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' The commit is reached only after the insert, the image update and the audit all
            ' succeed.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarProducto")
            Catch er2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Clearing the parameters here, whether the call succeeded or failed, keeps names such
            ' as @NUMCOLOR from being found already bound on the next call.
            cmd.Parameters.Clear()
            ' file is a field, so it may still refer to a stream from an earlier call; closing a
            ' FileStream that is already closed has no effect.
            If file IsNot Nothing Then file.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites every editable column of the product identified by codigo, replaces or clears its
    ''' image, and writes an audit row, all in one transaction. If no row matches codigo, the UPDATE
    ''' affects nothing and the method still returns True. CODIGOBARRA is not in the SET list; the
    ''' barcode passed in goes only into the audit text.
    ''' </summary>
    Public Function Modificar( _
                                ByVal codigo As Long, _
                                ByVal codigoOriginal As String, _
                                ByVal codProveedor As Long, _
                                ByVal codFamilia As Long, _
                                ByVal codLinea As Long, _
                                ByVal codRubro As Long, _
                                ByVal codCategoria As Long, _
                                ByVal codSubCategoria As Long, _
                                ByVal codMarca As Long, _
                                ByVal numColor As String, _
                                ByVal co_codEmpresa As String, _
                                ByVal numtalle As String, _
                                ByVal ta_codempresa As String, _
                                ByVal codIva As Integer, _
                                ByVal codMedida As Integer, _
                                ByVal codEstadoProducto As String, _
                                ByVal codMoneda As Integer, _
                                ByVal codDescuento As Integer, _
                                ByVal cuentaMercaderia As String, _
                                ByVal cuentaVenta As String, _
                                ByVal cuentaCosto As String, _
                                ByVal desProducto As String, _
                                ByVal fechaIngreso As String, _
                                ByVal productoActivo As Integer, _
                                ByVal ultimoCosto As String, _
                                ByVal costoAnterior As String, _
                                ByVal costoPromedio As String, _
                                ByVal porcenComi As String, _
                                ByVal stockMinimo As String, _
                                ByVal stockMaximo As String, _
                                ByVal pesoMinimo As String, _
                                ByVal pesoMaximo As String, _
                                ByVal cantidadMayorista As String, _
                                ByVal stockpaquete As String, _
                                ByVal cantidadunidad As String, _
                                ByVal descuentocantidad As String, _
                                ByVal actualizarStock As Integer, _
                                ByVal codigoBarra As String, _
                                ByVal numFamilia As String, _
                                ByVal numLinea As String, _
                                ByVal numRubro As String, _
                                ByVal observacion As String, _
                                ByVal ordenListaPrecio As String, _
                                ByVal codUsuario As Long, _
                                ByVal codEmpresa As Long, _
                                ByVal UsuNivel As Integer, _
                                ByVal garantia As Integer, _
                               ByVal opcionImprimir As Integer, _
                                Optional ByVal direccionImagen As String = "" _
                                ) _
                               As Boolean

        ' The input rules match Insertar: -1 is stored as 1, zero accounts and zero codes become
        ' null, color and size pairs are cleared together, and an empty list order becomes 0.
        If productoActivo = -1 Then
            productoActivo = 1
        End If
        If cuentaMercaderia = 0 Then cuentaMercaderia = "NULL"
        If cuentaVenta = 0 Then cuentaVenta = "NULL"
        If cuentaCosto = 0 Then cuentaCosto = "NULL"
        If codigoOriginal = "" Then codigoOriginal = ""
        Dim sCodCategoria As String = If(codCategoria = 0, "NULL", CStr(codCategoria))
        Dim sCodSubCategoria As String = If(codSubCategoria = 0, "NULL", CStr(codSubCategoria))
        Dim sCodMarca As String = If(codMarca = 0, "NULL", CStr(codMarca))
        If numColor = "" Then
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If
        If numtalle = "" Then
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If
        If ordenListaPrecio = "" Then ordenListaPrecio = "0"
        If observacion = "" Then observacion = "NULL"

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Unlike the INSERT, the order of assignments in a SET list is free, so the
            ' conditional parts can sit before the fixed ones.
            sql = "UPDATE PRODUCTOS SET CODRUBRO = " & codRubro & ", " & _
                    "CODFAMILIA = " & codFamilia & ", CODLINEA = " & codLinea & ", "

            If numColor = "NULL" Then
                sql = sql & "NUMCOLOR = " & numColor & ", "
            Else
                sql = sql & "NUMCOLOR = @NUMCOLOR, "
                cmd.Parameters.AddWithValue("@NUMCOLOR", numColor)
            End If
            sql = sql & "COL_CODEMPRESA = @COL_CODEMPRESA, "
            AgregarValor("@COL_CODEMPRESA", co_codEmpresa)
            If numtalle = "NULL" Then
                sql = sql & "NUMTALLE = " & numtalle & ", "
            Else
                sql = sql & "NUMTALLE = @NUMTALLE, "
                cmd.Parameters.AddWithValue("@NUMTALLE", numtalle)
            End If
            ' An empty observation clears the stored one to NULL rather than keeping the earlier
            ' text.
            If observacion = "NULL" Then
                sql = sql & "OBSERVACION = " & observacion & ", "
            Else
                sql = sql & "OBSERVACION = @OBSERVACION, "
                cmd.Parameters.AddWithValue("@OBSERVACION", observacion)
            End If
            ' COSTOPP is taken from the caller's costoPromedio here, whereas Insertar copies the
            ' last cost into it.
            sql = sql & "TAL_CODEMPRESA = @TAL_CODEMPRESA, CODIVA = " & codIva & ", " & _
                     "CODMEDIDA = " & codMedida & ", CODMONEDA = " & codMoneda & ", " & _
                     "CODESTADOPRODUCTO = @CODESTADOPRODUCTO, CUENTAMERCADERIA = @CUENTAMERCADERIA," & _
                     " CUENTAVENTA = @CUENTAVENTA, CUENTACOSTO = @CUENTACOSTO, " & _
                     "CODDESCUENTO = " & codDescuento & ", CODUSUARIO = " & codUsuario & ", " & _
                     "CODEMPRESA = " & codEmpresa & ", DESPRODUCTO = @DESPRODUCTO, " & _
                     "COSTOANTERIOR = @COSTOANTERIOR, " & _
                     "ULTIMOCOSTO  = @ULTIMOCOSTO, " & _
                     "COSTOPP  = @COSTOPP, " & _
                     "STOCKMINIMO = @STOCKMINIMO, " & _
                     "STOCKMAXIMO = @STOCKMAXIMO, " & _
                     "FECHAINGRESO = @FECHAINGRESO, " & _
                     "CODIGOORIGINAL = @CODIGOORIGINAL, " & _
                     "CODPROVEEDOR = " & codProveedor & ", " & _
                     " PRODUCTOACTIVO = " & productoActivo & ", " & _
                     "ORDPRE = @ORDPRE, " & _
                     "PORCENCOMI = @PORCENCOMI, " & _
                     "PESOMINIMO = @PESOMINIMO, " & _
                     "PESOMAXIMO = @PESOMAXIMO, " & _
                     "CANTIDADMAYORISTA =  @CANTIDADMAYORISTA, " & _
                     "ACTUALIZARSTOCK =  " & actualizarStock & ", " & _
                     "CODCATEGORIA = " & sCodCategoria & ", " & _
                     "CODSUBCATEGORIA =  " & sCodSubCategoria & ", " & _
                     "CODMARCA = " & sCodMarca & ", " & _
                     "STOCKPAQUETE = @STOCKPAQUETE, " & _
                     "CANTIDAD = @CANTIDAD, " & _
                     "PORCENCANTIDAD = @PORCENCANTIDAD, " & _
                     " " & _
                     "GARANTIA = " & garantia & ", " & _
                     "OPCIONIMPRIMIR = " & opcionImprimir & ", " & _
                     "FECGRA = GETDATE() WHERE CODPRODUCTO = " & codigo & ""
            AgregarValor("@TAL_CODEMPRESA", ta_codempresa)
            AgregarValor("@CODESTADOPRODUCTO", codEstadoProducto)
            AgregarValor("@CUENTAMERCADERIA", cuentaMercaderia)
            AgregarValor("@CUENTAVENTA", cuentaVenta)
            AgregarValor("@CUENTACOSTO", cuentaCosto)
            AgregarValor("@COSTOANTERIOR", costoAnterior)
            AgregarValor("@ULTIMOCOSTO", ultimoCosto)
            AgregarValor("@COSTOPP", costoPromedio)
            AgregarValor("@STOCKMINIMO", stockMinimo)
            AgregarValor("@STOCKMAXIMO", stockMaximo)
            AgregarValor("@ORDPRE", ordenListaPrecio)
            AgregarValor("@PORCENCOMI", porcenComi)
            AgregarValor("@PESOMINIMO", pesoMinimo)
            AgregarValor("@PESOMAXIMO", pesoMaximo)
            AgregarValor("@CANTIDADMAYORISTA", cantidadMayorista)
            AgregarValor("@STOCKPAQUETE", stockpaquete)
            AgregarValor("@CANTIDAD", cantidadunidad)
            AgregarValor("@PORCENCANTIDAD", descuentocantidad)
            cmd.Parameters.AddWithValue("@DESPRODUCTO", If(desProducto, ""))
            cmd.Parameters.AddWithValue("@FECHAINGRESO", If(fechaIngreso, ""))
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", codigoOriginal)

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' When no path is given, the existing image is removed, so every caller that should
            ' keep the image must pass its file path again.
            If direccionImagen <> "" Then
                file = New IO.FileStream(direccionImagen, IO.FileMode.Open)
                ReDim datos(file.Length() - 1)
                file.Read(datos, 0, file.Length)
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigo & ""

                cmd.CommandText = sql

                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()
                file.Close()
            Else
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The audit entry again uses cmd, so a failed audit insert rolls back the product
            ' update as well.
            auditoria.InsertarTabla("Producto", _
            "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", _
            "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & "  Codigo Rubro =  " & numRubro & _
            "  Descripcion =  " & desProducto & " ", 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProducto")
            Catch er2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Clears this call's parameters, closes any leftover stream and releases the
            ' connection whatever the outcome.
            cmd.Parameters.Clear()
            If file IsNot Nothing Then file.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Deletes one product by code and writes an audit row in one transaction. The other arguments
    ''' are used only to compose the audit text.
    ''' </summary>
    Public Function Eliminar( _
                            ByVal codigo As Long, _
                            ByVal codigoBarra As String, _
                            ByVal codigoOriginal As String, _
                            ByVal desProducto As String, _
                            ByVal numFamilia As String, _
                            ByVal numLinea As String, _
                            ByVal numRubro As String, _
                            ByVal codUsuario As Long, _
                            ByVal codEmpresa As Long _
                            ) _
                           As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            ' No parameters are bound here, so the Finally below does not need to clear
            ' cmd.Parameters.
            sql = "DELETE FROM PRODUCTOS WHERE CODPRODUCTO = " & codigo & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The audit is written after the DELETE and on the same command, so a failed audit
            ' rolls back the delete too.
            auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & _
            " Codigo Original = " & codigoOriginal & " ", _
            "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & " Codigo Rubro =  " & numRubro & _
            "  Descripcion =  " & desProducto & " ", 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarProducto")
            Catch er2 As Exception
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
    ''' Returns the product codes of one company (codigo), optionally narrowed by a second code:
    ''' filtro 0 applies no extra filter, 1 filters by family, 2 by line and 3 by rubro.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long, _
                              ByVal filtro As Byte, _
                              ByVal codigo_Filtro As Long) _
                               As DataTable

        ' Rows are cleared before ser opens the connection, so a call that fails still returns an
        ' empty table rather than the previous call's rows.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        da = New SqlDataAdapter

        sql = ""
        ' Any filtro other than 0 to 3 leaves sql empty; the Fill then throws and the empty Catch
        ' returns the cleared table.
        Select Case filtro
            Case 0
                sql = "SELECT CODPRODUCTO FROM PRODUCTOS " & _
                       "WHERE CODEMPRESA = " & codigo & ""
            Case 1
                sql = "SELECT CODPRODUCTO FROM PRODUCTOS " & _
                      "WHERE CODEMPRESA = " & codigo & " AND CODFAMILIA = " & codigo_Filtro
            Case 2
                sql = "SELECT CODPRODUCTO FROM PRODUCTOS " & _
                       "WHERE CODEMPRESA = " & codigo & " AND CODLINEA = " & codigo_Filtro
            Case 3
                sql = "SELECT CODPRODUCTO FROM PRODUCTOS " & _
                      "WHERE CODEMPRESA = " & codigo & " AND CODRUBRO = " & codigo_Filtro
        End Select

        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception

        Finally
            ' The connection is closed whether or not the Fill succeeded.
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo

    End Function

    ''' <summary>
    ''' Returns the full record of one product by code, together with the codes, numbers and
    ''' descriptions from every lookup table it refers to; at most one row is expected.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable

        ' The same DataTable instance is cleared and refilled, so a caller's earlier reference
        ' shows the new product after this call.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Category, subcategory and brand are inner joins, so a product stored with NULL in any of
        ' them (the case when a zero code was saved) gives no row. Style 103 formats the date as
        ' dd/mm/yyyy. PRECIOIVA multiplies the last cost by the IVA coefficient; a cost of 100
        ' with a coefficient of 1.21 gives 121. Color and size must match the product's own
        ' company.
        sql = " SELECT P.CODPRODUCTO AS CODPRODUCTO, " & _
            " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
            "RTRIM(P.CODIGOORIGINAL) AS CODIGOORIGINAL, " & _
            " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
            " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
            "P.PRODUCTOACTIVO AS PRODUCTOACTIVO, " & _
            " ISNULL(P.COSTOANTERIOR, 0) AS COSTOANTERIOR, " & _
            " ISNULL(P.ULTIMOCOSTO, 0) AS ULTIMOCOSTO, " & _
            " ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, " & _
            " ISNULL(P.PORCENCOMI, 0) AS PORCENCOMI, " & _
            " ISNULL(P.ORDPRE, 0) AS ORDENPRECIO, " & _
            " ISNULL(P.STOCKMAXIMO, 0) AS STOCKMAXIMO," & _
            "ISNULL(P.STOCKMINIMO, 0) AS STOCKMINIMO, " & _
            " ISNULL(P.PESOMAXIMO, 0) AS PESOMAXIMO," & _
            "ISNULL(P.PESOMINIMO, 0) AS PESOMINIMO, " & _
            " ISNULL(P.CANTIDADMAYORISTA, 0) AS CANTIDADMAYORISTA, " & _
            " ISNULL(PRO.CODPROVEEDOR,0) AS CODPROVEEDOR, " & _
            " ISNULL(RTRIM(PRO.NUMPROVEEDOR),'') " & _
            " AS NUMPROVEEDOR, " & _
            " ISNULL(RTRIM(PRO.APELLIDO)+' '+ RTRIM(PRO.NOMBRE),'') AS DESPROVEEDOR, " & _
            " ISNULL(P.CUENTAMERCADERIA, 0) AS CUENTAMERCADERIA, " & _
            " ISNULL(RTRIM(CM.NUMPLANCUENTA),'') AS NUMPLANCUENTAMERCADERIA, " & _
            " ISNULL(RTRIM(CM.DESPLANCUENTA),'') AS DESPLANCUENTAMERCADERIA, " & _
            " ISNULL(P.CUENTAVENTA, 0) AS CUENTAVENTA, " & _
            " ISNULL(RTRIM(CV.NUMPLANCUENTA),'') AS NUMPLANCUENTAVENTA, " & _
            " ISNULL(RTRIM(CV.DESPLANCUENTA),'') AS DESPLANCUENTAVENTA, " & _
            " ISNULL(P.CUENTACOSTO, 0) AS CUENTACOSTO, " & _
            " ISNULL(RTRIM(CC.NUMPLANCUENTA),'') AS NUMPLANCUENTACOSTO, " & _
            " ISNULL(RTRIM(CC.DESPLANCUENTA),'') AS DESPLANCUENTACOSTO, " & _
            " R.CODRUBRO AS CODRUBRO, " & _
            " RTRIM(R.NUMRUBRO) AS NUMRUBRO, " & _
            " RTRIM(R.DESRUBRO) AS DESRUBRO, " & _
            " F.CODFAMILIA AS CODFAMILIA, " & _
            " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " & _
            " RTRIM(F.DESFAMILIA) AS DESFAMILIA, " & _
            " L.CODLINEA AS CODLINEA, " & _
            " RTRIM(L.NUMLINEA) AS NUMLINEA, " & _
            " RTRIM(L.DESLINEA) AS DESLINEA, " & _
            " ISNULL(RTRIM(CO.NUMCOLOR), '') AS NUMCOLOR, " & _
            " ISNULL(RTRIM(CO.DESCOLOR), '') AS DESCOLOR, " & _
            " ISNULL(CO.CODEMPRESA, 0) AS CO_CODEMPRESA, " & _
            " ISNULL(RTRIM(TA.NUMTALLE), '') AS NUMTALLE, " & _
            " ISNULL(RTRIM(TA.DESTALLE), '') AS DESTALLE, " & _
            " ISNULL(TA.CODEMPRESA, 0) AS TA_CODEMPRESA, " & _
            " I.CODIVA AS CODIVA," & _
            " ISNULL(P.ULTIMOCOSTO * I.COHEFICIENTE,0) AS PRECIOIVA, " & _
            " RTRIM(I.NUMIVA) AS NUMIVA, " & _
            " RTRIM(I.DESIVA) AS DESIVA, " & _
            " ME.CODMEDIDA AS CODMEDIDA, " & _
            " RTRIM(ME.NUMMEDIDA) AS NUMMEDIDA, " & _
            " RTRIM(ME.DESMEDIDA) AS DESMEDIDA, " & _
            " MO.CODMONEDA AS CODMONEDA, " & _
            " RTRIM(MO.NUMMONEDA) AS NUMMONEDA, " & _
            " RTRIM(MO.DESMONEDA) AS DESMONEDA, " & _
            " E.CODESTADOPRODUCTO AS CODESTADOPRODUCTO, " & _
            " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADOPRODUCTO, " & _
            " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADOPRODUCTO, " & _
            " D.CODDESCUENTO AS CODDESCUENTO, " & _
            " RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " & _
            " D.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO, " & _
            " P.ACTUALIZARSTOCK, P.GARANTIA, P.OPCIONIMPRIMIR, " & _
            " ISNULL(IMAGEN, '') AS IMAGEN, " & _
            " CP.CODCATEGORIA AS CODCATEGORIA, " & _
            " RTRIM(CP.NUMCATEGORIA) AS NUMCATEGORIA, " & _
            " RTRIM(CP.DESCATEGORIA) AS DESCATEGORIA, " & _
            " SC.CODSUBCATEGORIA AS CODSUBCATEGORIA, " & _
            " RTRIM(SC.NUMSUBCATEGORIA) AS NUMSUBCATEGORIA, " & _
            " RTRIM(SC.DESSUBCATEGORIA) AS DESSUBCATEGORIA, " & _
            " MM.CODMARCA AS CODMARCA, " & _
            " RTRIM(MM.NUMMARCA) AS NUMMARCA, " & _
            " RTRIM(MM.DESMARCA) AS DESMARCA, " & _
            " ISNULL(P.STOCKPAQUETE, 0 ) AS STOCKPAQUETE, " & _
            " ISNULL(P.CANTIDAD,0) AS CANTIDADUNIDAD, " & _
            " ISNULL(P.PORCENCANTIDAD,0) AS PORCENCANTIDAD, " & _
            " ISNULL(RTRIM(P.OBSERVACION),'') AS OBSERVACION " & _
            " FROM PRODUCTOS P INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
            " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
            " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
            " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
            " INNER JOIN UNIDADMEDIDA ME ON P.CODMEDIDA = ME.CODMEDIDA " & _
            " INNER JOIN MONEDA MO ON P.CODMONEDA = MO.CODMONEDA " & _
            " INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
            " INNER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
            " INNER JOIN CATEGORIAPRODUCTO CP ON P.CODCATEGORIA = CP.CODCATEGORIA " & _
            " INNER JOIN SUBCATEGORIAPRODUCTO SC ON P.CODSUBCATEGORIA = SC.CODSUBCATEGORIA " & _
            " INNER JOIN MARCA MM ON P.CODMARCA = MM.CODMARCA " & _
            " LEFT OUTER JOIN TALLE TA ON P.NUMTALLE = TA.NUMTALLE AND TA.CODEMPRESA = P.CODEMPRESA " & _
            " LEFT OUTER JOIN COLOR CO ON P.NUMCOLOR = CO.NUMCOLOR AND CO.CODEMPRESA = P.CODEMPRESA " & _
            " LEFT OUTER JOIN PROVEEDOR PRO ON P.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
            " LEFT OUTER JOIN PLANCUENTAS CM ON P.CUENTAMERCADERIA = CM.CODPLANCUENTA " & _
            " LEFT OUTER JOIN PLANCUENTAS CV ON P.CUENTAVENTA = CV.CODPLANCUENTA " & _
            " LEFT OUTER JOIN PLANCUENTAS CC ON P.CUENTACOSTO = CC.CODPLANCUENTA " & _
            " WHERE P.CODPRODUCTO = " & codigo & ""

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
    ''' Returns the sale prices of one product for one company. With opcion 0, each row includes
    ''' list, branch, currency, priority and product details; any other opcion gives a shorter row
    ''' per price with list, currency, decimals and prices.
    ''' </summary>
    Public Function CargarPrecio(ByVal codigo_de_busqueda As Long, _
                                    ByVal canDecimales As Integer, _
                                    ByVal empcodigo As Long, _
                                    Optional ByVal opcion As Integer = 0) _
                             As DataTable

        ' Only rows are cleared, not columns. Fill adds any columns it lacks, so filling this
        ' table with both opcion shapes leaves it holding the columns of both.
        dtListaPrecio.Rows.Clear()

        ser.Abrir(sqlc)
        'Carga los datos del Precio
        'A través de la Tabla Búsqueda de producto
        If opcion = 0 Then
            ' Expressions without an alias, such as RTRIM(TC.NUMLISTA), arrive under default names
            ' like Column1. PRECIOBRUTO is the net price times the IVA coefficient, and the list
            ' is a left join, so a price without a list still appears.
            sql = ""
            sql = "SELECT " & _
                   "PR.CODLISTA AS CODTIPOCLIENTE, " & _
                   " RTRIM(TC.NUMLISTA), RTRIM(TC.DESLISTA) AS LISTAPRECIO, " & _
                   " PR.CODSUCURSAL,RTRIM(S.NUMSUCURSAL) + '-' + RTRIM(S.DESSUCURSAL) AS NUMSUCURSAL, " & _
                   " PR.CODMONEDA, RTRIM(M.NUMMONEDA), RTRIM(M.DESMONEDA) AS MONEDA, " & _
                   " RTRIM(TC.NUMLISTA) + ' - ' + RTRIM(TC.DESLISTA) AS NUMTIPOCLIENTE, " & _
                   " RTRIM(M.NUMMONEDA) + ' - ' + RTRIM(M.DESMONEDA) AS NUMMONEDA, " & _
                   " PR.CODPRIORIDAD,RTRIM(PP.NUMPRIORIDAD), RTRIM(PP.DESPRIORIDAD) AS PRIORIDAD, " & _
                   " PR.CODPRODUCTO,RTRIM(PO.CODIGOBARRA) AS CODIGOBARRA,RTRIM(PO.DESPRODUCTO) AS DESPRODUCTO, " & _
                   " PR.CODUSUARIO, PR.CODEMPRESA, PR.PRECIOVENTA AS PRECIOVENTA, " & _
                   " RTRIM(PP.NUMPRIORIDAD) + ' - ' + RTRIM(PP.DESPRIORIDAD) AS NUMPRIORIDAD, " & _
                   " PR.PRECIOVENTA AS PRECIONETO, PR.PRECIOVENTA * I.COHEFICIENTE AS PRECIOBRUTO, " & _
                   " PR.FECGRA, PR.CODLISTA " & _
                   " FROM PRECIO PR " & _
                   " INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " & _
                   " INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA " & _
                   " INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD " & _
                   " INNER JOIN PRODUCTOS PO ON PR.CODPRODUCTO  = PO.CODPRODUCTO " & _
                   " INNER JOIN IVA I  ON PO.CODIVA = I.CODIVA  " & _
                   " LEFT OUTER JOIN TIPOLISTA TC ON PR.CODLISTA = TC.CODLISTA " & _
                   " WHERE PR.CODPRODUCTO = " & codigo_de_busqueda & " AND PR.CODEMPRESA = " & empcodigo & " "

        Else
            ' The ISNULLs make a price without a list show " - " as its LISTA. VENTACREDITO is the
            ' same product as PRECIOBRUTO, and PRECIOCUOTA is always 0.00.
            sql = ""
            sql = " SELECT ISNULL(RTRIM(TC.NUMLISTA),'') + ' - ' + ISNULL(RTRIM(TC.DESLISTA),'') AS LISTA, " & _
                        " PR.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, M.DECIMALES, " & _
                        " PR.PRECIOVENTA AS PRECIOVENTA, PR.PRECIOVENTA * I.COHEFICIENTE  AS PRECIOBRUTO, " & _
                        " PR.PRECIOVENTA * I.COHEFICIENTE AS VENTACREDITO, " & _
                        " 0.00 as PRECIOCUOTA " & _
                        " FROM PRECIO PR " & _
                        " INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA " & _
                        " INNER JOIN PRODUCTOS PO ON PR.CODPRODUCTO  = PO.CODPRODUCTO " & _
                        " INNER JOIN IVA I  ON PO.CODIVA = I.CODIVA  " & _
                        " LEFT OUTER JOIN TIPOLISTA TC ON PR.CODLISTA = TC.CODLISTA " & _
                        " WHERE PR.CODPRODUCTO = " & codigo_de_busqueda & " AND PR.CODEMPRESA = " & empcodigo & " "

        End If
        Try


            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            ' A failed Fill is reported in a message box, and the table is returned with whatever
            ' rows it holds.
            da.Fill(dtListaPrecio)

        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally

            ser.Cerrar(sqlc)

        End Try

        Return dtListaPrecio

    End Function

    ''' <summary>
    ''' Returns the stock of one product in each branch.
    ''' </summary>
    Public Function CargarExistencia(ByVal codigo_de_busqueda As Long, _
                                      ByVal canDecimales As Integer, _
                                      ByVal empcodigo As Long, _
                                      Optional ByVal opcion As Integer = 0) _
                               As DataTable

        ' The same table is reused and cleared on each call.
        dtExistencia.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Only branches whose quantity is non-zero are returned, ordered by branch number. The
        ' query filters by product alone; empcodigo, canDecimales and opcion do not change it.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) + '-' + " & _
              " RTRIM(S.DESSUCURSAL) AS SUCURSAL, ISNULL(PS.CANTIDAD,0) AS CANTIDAD " & _
              " FROM PRODUCTOSUCURSAL PS " & _
              " INNER JOIN SUCURSAL S ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
              " WHERE PS.CODPRODUCTO = " & codigo_de_busqueda & " AND PS.CANTIDAD <> 0 " & _
              " ORDER BY S.NUMSUCURSAL "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(dtExistencia)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtExistencia

    End Function

    ''' <summary>
    ''' Returns a new DataSet with one table holding the product's descriptive record, where color
    ''' and size are looked up for codigo_empresa instead of the product's own company. The discount
    ''' percentage is formatted with decimales digits.
    ''' </summary>
    Public Function DsRecorrerDescripcionDs(ByVal codigo_de_busqueda As Long, _
                                            ByVal decimales As Integer, _
                                            ByVal codigo_empresa As Long, _
                                            ByVal candecimales As Integer, _
                                            ByVal CodSucursal As Long _
                                            ) As DataSet

        cnn = New SqlConnection
        ' This method uses the cnn connection returned by ser.Abrir(), not the shared sqlc.
        cnn = ser.Abrir
        da = New SqlDataAdapter
        Dim fecha As String = Now.ToShortDateString
        sql = ""
        ' Category, subcategory and brand are not joined here, so unlike DsRecorrerDescripcion a
        ' product with those columns null still returns a row. The supplier number is cut to 10
        ' characters and the "surname, name" text to 40. STR gives a 5-character text; 12.5 with
        ' decimales 2 becomes "12.50".
        sql = "SELECT P.CODPRODUCTO AS CODPRODUCTO, " & _
            "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
            "RTRIM(P.CODIGOORIGINAL) AS CODIGOORIGINAL, " & _
            "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
            "ISNULL(P.COSTOANTERIOR, 0) AS COSTOANTERIOR, " & _
            "ISNULL(P.ULTIMOCOSTO, 0) AS ULTIMOCOSTO, " & _
            "ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, " & _
            "CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
            "ISNULL(P.ORDPRE, 0) AS ORDENPRECIO, " & _
            "ISNULL(P.PORCENCOMI, 0) AS PORCENCOMI, " & _
            "ISNULL(P.STOCKMAXIMO, 0) AS STOCKMAXIMO, " & _
            "ISNULL(P.STOCKMINIMO, 0) AS STOCKMINIMO, " & _
            "P.PRODUCTOACTIVO AS PRODUCTOACTIVO, " & _
            "ISNULL(RTRIM(CAST((SELECT RTRIM(PRO.NUMPROVEEDOR) AS NUMPROVEEDOR " & _
                "FROM PROVEEDOR PRO WHERE P.CODPROVEEDOR = PRO.CODPROVEEDOR) AS VARCHAR(10))),'') " & _
            " AS NUMPROVEEDOR, " & _
            "ISNULL(rtrim(cast((SELECT RTRIM(RTRIM(PRO.APELLIDO)+', '+ RTRIM(PRO.NOMBRE)) AS NOMBREPROVEEDOR " & _
                "FROM PROVEEDOR PRO " & _
                "WHERE P.CODPROVEEDOR = PRO.CODPROVEEDOR) AS VARCHAR(40))),'') AS NOMBREPROVEEDOR," & _
            "R.CODRUBRO AS CODRUBRO, " & _
            "RTRIM(R.NUMRUBRO) AS NUMRUBRO, " & _
            "RTRIM(R.DESRUBRO) AS DESRUBRO, " & _
            "F.CODFAMILIA AS CODFAMILIA, " & _
            "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " & _
            "RTRIM(F.DESFAMILIA) AS DESFAMILIA, " & _
            "L.CODLINEA AS CODLINEA, " & _
            "RTRIM(L.NUMLINEA) AS NUMLINEA, " & _
            "RTRIM(L.DESLINEA) AS DESLINEA, " & _
            "ISNULL(RTRIM(CO.NUMCOLOR), '') AS NUMCOLOR, " & _
            "ISNULL(RTRIM(CO.DESCOLOR), '') AS DESCOLOR, " & _
            "ISNULL(RTRIM(TA.NUMTALLE), '') AS NUMTALLE, " & _
            "ISNULL(RTRIM(TA.DESTALLE), '') AS DESTALLE, " & _
            "I.CODIVA AS CODIVA, " & _
            "RTRIM(I.NUMIVA) AS NUMIVA, " & _
            "RTRIM(I.DESIVA) AS DESIVA, " & _
            "ME.CODMEDIDA AS CODMEDIDA, " & _
            "RTRIM(ME.NUMMEDIDA) AS NUMMEDIDA, " & _
            "RTRIM(ME.DESMEDIDA) AS DESMEDIDA, " & _
            "MO.CODMONEDA AS CODMONEDA, " & _
            "RTRIM(MO.NUMMONEDA) AS NUMMONEDA, " & _
            "RTRIM(MO.DESMONEDA) AS DESMONEDA, " & _
            "E.CODESTADOPRODUCTO AS CODESTADOPRODUCTO, " & _
            "RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADOPRODUCTO, " & _
            "RTRIM(E.DESESTADOPRODUCTO) AS DESESTADOPRODUCTO, " & _
            "D.CODDESCUENTO AS CODDESCUENTO, " & _
            "RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " & _
            "STR(D.PORCENTAJEDESCUENTO, 5, " & decimales & ") AS PORCENTAJEDESCUENTO, " & _
            " ISNULL(IMAGEN, '') AS IMAGEN " & _
            "FROM PRODUCTOS P INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
            "INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
            "INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
            "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
            "INNER JOIN UNIDADMEDIDA ME ON P.CODMEDIDA = ME.CODMEDIDA " & _
            "INNER JOIN MONEDA MO ON P.CODMONEDA = MO.CODMONEDA " & _
            "INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
            "INNER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
            "LEFT OUTER JOIN TALLE TA ON P.NUMTALLE = TA.NUMTALLE AND TA.CODEMPRESA = " & codigo_empresa & " " & _
            "LEFT OUTER JOIN COLOR CO ON P.NUMCOLOR = CO.NUMCOLOR AND CO.CODEMPRESA = " & codigo_empresa & " " & _
            "WHERE P.CODPRODUCTO = " & codigo_de_busqueda & ""

        Try
            ' A new adapter built from the SQL text and cnn, and a new DataSet, so results from
            ' earlier calls are not altered.
            da = New SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally

            ser.Cerrar(cnn)

        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Binds a text parameter, or DBNull when the value is Nothing or reads "NULL" in any letter
    ''' case once trimmed; " null " becomes DBNull, while "0" stays the text "0". The value is bound
    ''' as text, and SQL Server converts it to the column's type.
    ''' </summary>
    Private Sub AgregarValor(ByVal nombre As String, ByVal valor As String)
        If valor Is Nothing OrElse String.Equals(valor.Trim(), "NULL", StringComparison.OrdinalIgnoreCase) Then
            cmd.Parameters.AddWithValue(nombre, DBNull.Value)
        Else
            cmd.Parameters.AddWithValue(nombre, valor)
        End If
    End Sub

    ''' <summary>
    ''' Runs any SQL text on a fresh connection and returns the first column of the first row as a
    ''' string; an empty result, a null or any error during execution gives "".
    ''' </summary>
    Function ExecuteScalar(ByVal _consulta As String) As String
        ' This replaces the shared ser field and, a few lines below, the shared cmd field; later
        ' calls from other methods use these new objects, and Insertar and Modificar set the
        ' connection and transaction again before use.
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = _consulta
        Try
            cmd = New SqlCommand(sql, cnn)
            Try
                ' CStr of Nothing is an empty string; a DBNull or a failed query ends in the Catch
                ' and also returns "".
                Return CStr(cmd.ExecuteScalar())
            Catch ex As System.Exception
                ' The inner Finally closes cnn on both the success and the error path.
                Return ""
            Finally
                ser.Cerrar(cnn)
            End Try
        Finally
        End Try


    End Function

End Class
