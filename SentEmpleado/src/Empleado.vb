' Stores employee records and their children in SQL Server and reads them back as DataTables.
' Insertar and Modificar turn "0" lookup codes into database nulls and write the main row. They
' then set or clear the photo and rebuild the HIJOS rows, all inside one named transaction. Every
' method shares one connection, one SqlCommand, the transaction field and the sql buffer, so one
' instance must not run two methods at the same time. The three DsRecorrer readers clear and
' refill class-level tables, so a table returned earlier changes when the same reader runs again.
Imports System.Data.SqlClient

Public Class Empleado


#Region "ATRIBUTOS"
    Private objFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Every public method calls Abrir before using sqlc and calls Cerrar in its Finally block.
    ''' </summary>
    Private ser As New BD.ABD
    ''' <summary>
    ''' Created once in the constructor and reused by every call, together with cmd.
    ''' </summary>
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' Replaced by each write method. It must be attached to cmd, because SqlClient refuses to run
    ''' a command on a connection with a pending local transaction unless the command carries that
    ''' transaction.
    ''' </summary>
    Private myTrans As SqlTransaction
    ''' <summary>
    ''' Buffer for the SQL batch being built. Each step resets it before writing new text.
    ''' </summary>
    Private sql As String
    ''' <summary>
    ''' The readers below return these same instances. Their columns stay after the first fill, and
    ''' only the rows are cleared on later calls.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtHijo As New DataTable("HIJO")
    ''' <summary>
    ''' Used only by Insertar to read back the generated employee code.
    ''' </summary>
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private file As System.IO.FileStream
    ''' <summary>
    ''' Holds the whole photo file before it is sent as an image parameter.
    ''' </summary>
    Private datos() As Byte
    ''' <summary>
    ''' Class-level loop counter that also supplies the numeric suffix of each child's parameter
    ''' names.
    ''' </summary>
    Private i As Integer

#End Region

#Region "METODOS"

    ''' <summary>
    ''' Builds the single command and connection that every method reuses, each with its own
    ''' connection, transaction and text.
    ''' </summary>
    Public Sub New()

        cmd = New SqlCommand
        sqlc = New SqlConnection

    End Sub

#Region "Metodo Insertar"
    ''' <summary>
    ''' Inserts a new employee and its children in one transaction. Returns True after commit, or
    ''' False after a rollback or when the rollback itself fails. Lookup codes use "0" to mean no
    ''' selection, and dates arrive as strings. An empty fechaSalida, fechaIPS or direccionImagen
    ''' leaves that column NULL.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal nombre As String, ByVal apellido As String, ByVal observacion As String,
                             ByVal dni As String, ByVal telefono As String, ByVal celular As String, ByVal fechaNacimiento As String,
                             ByVal fechaIngreso As String, ByVal fechaSalida As String, ByVal estadoCivil As String,
                             ByVal nacionalidad As String, ByVal sexo As String, ByVal nivel As String, ByVal profesion As String,
                             ByVal departamento As String, ByVal division As String, ByVal cargo As String, ByVal categoria As String,
                             ByVal tipoSalario As String, ByVal tipoLiquidacion As String,
                             ByVal fechaIPS As String, ByVal numeroIPS As String, ByVal bonificacion As Integer, ByVal cliente As String,
                             ByVal cobrador As String, ByVal vendedor As String, ByVal direccion As String, ByVal dtHijos As DataTable, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional ByVal direccionImagen As String = "") As Boolean

        ' "0" becomes the marker "NULL", which the parameter step later turns into DBNull.Value.
        ' Example: sexo "0" becomes "NULL", so @CODSEXO gets DBNull.Value. A caller passing the
        ' literal text "NULL" gets the same result.
        If estadoCivil = "0" Then
            estadoCivil = "NULL"
        End If

        If nacionalidad = "0" Then
            nacionalidad = "NULL"
        End If

        If sexo = "0" Then
            sexo = "NULL"
        End If

        If nivel = "0" Then
            nivel = "NULL"
        End If

        If profesion = "0" Then
            profesion = "NULL"
        End If

        If departamento = "0" Then
            departamento = "NULL"
        End If

        If division = "0" Then
            division = "NULL"
        End If

        If cargo = "0" Then
            cargo = "NULL"
        End If

        If categoria = "0" Then
            categoria = "NULL"
        End If

        If tipoSalario = "0" Then
            tipoSalario = "NULL"
        End If

        If tipoLiquidacion = "0" Then
            tipoLiquidacion = "NULL"
        End If

        If cliente = "0" Then
            cliente = "NULL"
        End If

        If cobrador = "0" Then
            cobrador = "NULL"
        End If

        If vendedor = "0" Then
            vendedor = "NULL"
        End If

        ' Only -1 is remapped, to 1. Any other value, 0 included, is written unchanged straight
        ' into the SQL text as an integer.
        If bonificacion = -1 Then
            bonificacion = 1
        End If

        Dim codigoEmpleado As Long
        ' BeginTransaction needs an open connection, so Abrir runs first. The name given here is
        ' the one Rollback uses in the Catch block.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(Data.IsolationLevel.ReadCommitted, "InsertarEmpleado")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' The batch computes the next code as MAX+1, so an empty table starts at 1 and a
            ' maximum of 41 gives 42. @CODIGO is a T-SQL variable declared inside the batch, not a
            ' command parameter. The exit date, the IPS date and CANTIDADHIJOS start as NULL, NULL
            ' and 0, and later statements fill them in.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODEMPLEADO), 0) + 1 FROM EMPLEADO) " & _
                  "INSERT INTO EMPLEADO(CODEMPLEADO, NUMEMPLEADO, NOMBRE, APELLIDO, OBSERVACION, " & _
                                "DOCUMENTOIDENTIDAD, TELEFONO, CELULAR, FECHANACIMIENTO, FECHAINGRESO, " & _
                                "FECHASALIDA, CODCIVIL, CODNACIONALIDAD, CODSEXO, CODNIVEL, CODPROFESION, " & _
                                "CODDEPARTAMENTO, CODDIVISION, CODCARGO, CODCATEGORIA, CODTIPOSALARIO, " & _
                                "CODLIQUIDACION, FECHAINGRESOIPS, NUMEROIPS, BONIFICACION, CODCLIENTE, " & _
                                "CODCOBRADOR, CODVENDEDOR, DIRECCION, CANTIDADHIJOS, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                  "VALUES(@CODIGO, @NUMEMPLEADO, @NOMBRE, @APELLIDO, @OBSERVACION, " & _
                        "@DNI, @TELEFONO, @CELULAR, @FECHANACIMIENTO, @FECHAINGRESO, " & _
                        "NULL, @CODCIVIL, @CODNACIONALIDAD, @CODSEXO, @CODNIVEL, @CODPROFESION, " & _
                        "@CODDEPARTAMENTO, @CODDIVISION, @CODCARGO, @CODCATEGORIA, @CODTIPOSALARIO, @CODLIQUIDACION, " & _
                        "NULL, @NUMEROIPS, " & bonificacion & ", @CODCLIENTE, @CODCOBRADOR,  @CODVENDEDOR, @DIRECCION, " & _
                        "0, " & codUsuario & ", " & codEmpresa & ", GETDATE()) "

            ' If(x, "") turns Nothing into an empty string. A parameter whose value is Nothing
            ' would make SqlClient report the parameter as not supplied.
            cmd.Parameters.AddWithValue("@NUMEMPLEADO", If(codigo, ""))
            cmd.Parameters.AddWithValue("@NOMBRE", If(nombre, ""))
            cmd.Parameters.AddWithValue("@APELLIDO", If(apellido, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.Parameters.AddWithValue("@DNI", If(dni, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
            cmd.Parameters.AddWithValue("@FECHANACIMIENTO", If(fechaNacimiento, ""))
            cmd.Parameters.AddWithValue("@FECHAINGRESO", If(fechaIngreso, ""))
            ' IIf returns Object, so a code goes through either as DBNull.Value or as the original
            ' string.
            cmd.Parameters.AddWithValue("@CODCIVIL", IIf(estadoCivil = "NULL", DBNull.Value, estadoCivil))
            cmd.Parameters.AddWithValue("@CODNACIONALIDAD", IIf(nacionalidad = "NULL", DBNull.Value, nacionalidad))
            cmd.Parameters.AddWithValue("@CODSEXO", IIf(sexo = "NULL", DBNull.Value, sexo))
            cmd.Parameters.AddWithValue("@CODNIVEL", IIf(nivel = "NULL", DBNull.Value, nivel))
            cmd.Parameters.AddWithValue("@CODPROFESION", IIf(profesion = "NULL", DBNull.Value, profesion))
            cmd.Parameters.AddWithValue("@CODDEPARTAMENTO", IIf(departamento = "NULL", DBNull.Value, departamento))
            cmd.Parameters.AddWithValue("@CODDIVISION", IIf(division = "NULL", DBNull.Value, division))
            cmd.Parameters.AddWithValue("@CODCARGO", IIf(cargo = "NULL", DBNull.Value, cargo))
            cmd.Parameters.AddWithValue("@CODCATEGORIA", IIf(categoria = "NULL", DBNull.Value, categoria))
            cmd.Parameters.AddWithValue("@CODTIPOSALARIO", IIf(tipoSalario = "NULL", DBNull.Value, tipoSalario))
            cmd.Parameters.AddWithValue("@CODLIQUIDACION", IIf(tipoLiquidacion = "NULL", DBNull.Value, tipoLiquidacion))
            cmd.Parameters.AddWithValue("@NUMEROIPS", If(numeroIPS, ""))
            cmd.Parameters.AddWithValue("@CODCLIENTE", IIf(cliente = "NULL", DBNull.Value, cliente))
            cmd.Parameters.AddWithValue("@CODCOBRADOR", IIf(cobrador = "NULL", DBNull.Value, cobrador))
            cmd.Parameters.AddWithValue("@CODVENDEDOR", IIf(vendedor = "NULL", DBNull.Value, vendedor))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))

            ' In VB, Nothing = "" is True, so both Nothing and "" skip this update and the column
            ' stays NULL. The statement finds the new row through the batch variable @CODIGO.
            If Not fechaSalida = "" Then
                sql &= "UPDATE EMPLEADO SET FECHASALIDA = @FECHASALIDA WHERE CODEMPLEADO = @CODIGO "
                cmd.Parameters.AddWithValue("@FECHASALIDA", fechaSalida)
            End If

            If Not fechaIPS = "" Then
                sql &= "UPDATE EMPLEADO SET FECHAINGRESOIPS = @FECHAINGRESOIPS WHERE CODEMPLEADO = @CODIGO "
                cmd.Parameters.AddWithValue("@FECHAINGRESOIPS", fechaIPS)
            End If

            ' The last statement of the batch returns the generated code. ExecuteReader runs the
            ' whole batch, and this result set is its only output.
            sql &= "SELECT @CODIGO AS CODIGO "
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' If no row comes back, codigoEmpleado keeps its default of 0.
            If dr.HasRows Then
                dr.Read()
                codigoEmpleado = dr("CODIGO")
                ' The reader must be closed before the next execute, because a connection without
                ' MARS allows only one open reader.
                dr.Close()
            End If

            ' When a path is given, the whole file is read and stored. Otherwise FOTO is set to
            ' NULL explicitly.
            If direccionImagen <> "" Then
                file = New IO.FileStream(direccionImagen, IO.FileMode.Open)
                ' ReDim takes an upper bound, so Length - 1 gives exactly Length bytes. A
                ' 2048-byte file gives datos(0 To 2047).
                ReDim datos(file.Length - 1)
                file.Read(datos, 0, file.Length)
                sql = ""
                sql = "UPDATE EMPLEADO SET FOTO = @IMAGEN WHERE CODEMPLEADO = " & codigoEmpleado & " "
                cmd.CommandText = sql
                ' The insert's parameters are still attached to cmd and are sent unused. The
                ' collection is cleared only in Finally.
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()
                file.Close()
            Else
                sql = ""
                sql = "UPDATE EMPLEADO SET FOTO = NULL WHERE CODEMPLEADO = " & codigoEmpleado & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' With no child rows, CANTIDADHIJOS keeps the 0 set by the insert.
            If dtHijos.Rows.Count <> 0 Then
                sql = ""
                ' This is a new batch, so @CODIGO is declared again here and reused for each
                ' child's code.
                sql = "UPDATE EMPLEADO SET CANTIDADHIJOS = " & dtHijos.Rows.Count & " WHERE CODEMPLEADO = " & codigoEmpleado & " " & _
                      "DECLARE @CODIGO AS NUMERIC(18) "

                ' Each appended INSERT recomputes MAX+1 and sees the rows inserted earlier in the
                ' same batch. With 3 rows and a current maximum of 10, the children get 11, 12 and
                ' 13, and CANTIDADHIJOS becomes 3. The suffix i keeps the parameter names unique,
                ' for example @NOMBREHIJO0.
                For i = 0 To dtHijos.Rows.Count - 1
                    sql = sql & "SET @CODIGO = (SELECT ISNULL(MAX(CODHIJO), 0) + 1 FROM HIJOS) " & _
                            "INSERT HIJOS(CODHIJO, CODEMPLEADO, NOMBRE, CODSEXO, FECHANACIMIENTO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                                    "VALUES(@CODIGO, " & codigoEmpleado & ", @NOMBREHIJO" & i & ", @CODSEXOHIJO" & i & ", " & _
                                    "@FECHAHIJO" & i & ", " & codUsuario & ", " & codEmpresa & ", GETDATE())"
                    ' dtHijos must have NOMBRE, CODSEXO and FECHANACIMIENTO columns. A missing
                    ' column throws, and the whole insert rolls back.
                    cmd.Parameters.AddWithValue("@NOMBREHIJO" & i, dtHijos.Rows(i).Item("NOMBRE"))
                    cmd.Parameters.AddWithValue("@CODSEXOHIJO" & i, dtHijos.Rows(i).Item("CODSEXO"))
                    cmd.Parameters.AddWithValue("@FECHAHIJO" & i, dtHijos.Rows(i).Item("FECHANACIMIENTO"))
                Next
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            End If

            ' Commit runs only after the employee, photo and children steps have all succeeded.
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarEmpleado")
            Catch ex2 As Exception
                ' SqlTransaction.Connection is Nothing once the transaction is no longer usable.
                ' If the rollback fails while the connection is still set, the method returns
                ' False without showing a message. Otherwise control falls through to the message
                ' box.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Shows the full exception, stack trace included, to the user before returning False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Clearing the shared collection gives the next call an empty parameter list, so names
            ' such as @NOMBRE are not added a second time. Finally runs even after the Return in
            ' Try.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function
#End Region

#Region "Metodo Modificar"
    ''' <summary>
    ''' Updates an existing employee by code and rebuilds its children. It uses the same conventions
    ''' as Insertar. CODEMPRESA on the employee is not changed, and codEmpresa is used only for the
    ''' inserted HIJOS rows. If no employee has that code, the updates touch nothing and the method
    ''' can still return True.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal nombre As String, ByVal apellido As String, ByVal observacion As String, _
                              ByVal dni As String, ByVal telefono As String, ByVal celular As String, ByVal fechaNacimiento As String, _
                              ByVal fechaIngreso As String, ByVal fechaSalida As String, ByVal estadoCivil As String, _
                              ByVal nacionalidad As String, ByVal sexo As String, ByVal nivel As String, ByVal profesion As String, _
                              ByVal departamento As String, ByVal division As String, ByVal cargo As String, ByVal categoria As String, _
                              ByVal tipoSalario As String, ByVal tipoLiquidacion As String, _
                              ByVal fechaIPS As String, ByVal numeroIPS As String, ByVal bonificacion As Integer, ByVal cliente As String, _
                              ByVal cobrador As String, ByVal vendedor As String, ByVal direccion As String, ByVal dtHijos As DataTable, _
                              ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional ByVal direccionImagen As String = "") As Boolean

        ' Same "0" to "NULL" marker conversion as in Insertar, later turned into DBNull.Value.
        If estadoCivil = "0" Then
            estadoCivil = "NULL"
        End If

        If nacionalidad = "0" Then
            nacionalidad = "NULL"
        End If

        If sexo = "0" Then
            sexo = "NULL"
        End If

        If nivel = "0" Then
            nivel = "NULL"
        End If

        If profesion = "0" Then
            profesion = "NULL"
        End If

        If departamento = "0" Then
            departamento = "NULL"
        End If

        If division = "0" Then
            division = "NULL"
        End If

        If cargo = "0" Then
            cargo = "NULL"
        End If

        If categoria = "0" Then
            categoria = "NULL"
        End If

        If tipoSalario = "0" Then
            tipoSalario = "NULL"
        End If

        If tipoLiquidacion = "0" Then
            tipoLiquidacion = "NULL"
        End If

        If cliente = "0" Then
            cliente = "NULL"
        End If

        If cobrador = "0" Then
            cobrador = "NULL"
        End If

        If vendedor = "0" Then
            vendedor = "NULL"
        End If

        ' As in Insertar, only -1 maps to 1, and the value is written into the SQL text.
        If bonificacion = -1 Then
            bonificacion = 1
        End If

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(Data.IsolationLevel.ReadCommitted, "ModificarEmpleado")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Every column is overwritten. FECHASALIDA, FECHAINGRESOIPS and CANTIDADHIJOS are
            ' reset to NULL, NULL and 0 here, and the appended statements and the children step
            ' set them again.
            sql = "UPDATE EMPLEADO SET NOMBRE = @NOMBRE, APELLIDO = @APELLIDO, " & _
                            "OBSERVACION = @OBSERVACION, DOCUMENTOIDENTIDAD = @DNI, " & _
                            "TELEFONO = @TELEFONO, CELULAR = @CELULAR, " & _
                            "FECHANACIMIENTO = @FECHANACIMIENTO, FECHAINGRESO = @FECHAINGRESO, " & _
                            "FECHASALIDA = NULL, CODCIVIL = @CODCIVIL, CODNACIONALIDAD = @CODNACIONALIDAD, " & _
                            "CODSEXO = @CODSEXO, CODNIVEL = @CODNIVEL, CODPROFESION = @CODPROFESION, " & _
                            "CODDEPARTAMENTO = @CODDEPARTAMENTO, CODDIVISION = @CODDIVISION, " & _
                            "CODCARGO = @CODCARGO, CODCATEGORIA = @CODCATEGORIA, " & _
                            "CODTIPOSALARIO = @CODTIPOSALARIO, CODLIQUIDACION = @CODLIQUIDACION, " & _
                            "FECHAINGRESOIPS = NULL, NUMEROIPS = @NUMEROIPS, BONIFICACION = " & bonificacion & ", CODCLIENTE = @CODCLIENTE, " & _
                            "CODCOBRADOR = @CODCOBRADOR, CODVENDEDOR = @CODVENDEDOR, DIRECCION = @DIRECCION, " & _
                            "CANTIDADHIJOS = 0, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() " & _
                      "WHERE CODEMPLEADO = " & codigo & " "

            cmd.Parameters.AddWithValue("@NOMBRE", If(nombre, ""))
            cmd.Parameters.AddWithValue("@APELLIDO", If(apellido, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.Parameters.AddWithValue("@DNI", If(dni, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
            cmd.Parameters.AddWithValue("@FECHANACIMIENTO", If(fechaNacimiento, ""))
            cmd.Parameters.AddWithValue("@FECHAINGRESO", If(fechaIngreso, ""))
            cmd.Parameters.AddWithValue("@CODCIVIL", IIf(estadoCivil = "NULL", DBNull.Value, estadoCivil))
            cmd.Parameters.AddWithValue("@CODNACIONALIDAD", IIf(nacionalidad = "NULL", DBNull.Value, nacionalidad))
            cmd.Parameters.AddWithValue("@CODSEXO", IIf(sexo = "NULL", DBNull.Value, sexo))
            cmd.Parameters.AddWithValue("@CODNIVEL", IIf(nivel = "NULL", DBNull.Value, nivel))
            cmd.Parameters.AddWithValue("@CODPROFESION", IIf(profesion = "NULL", DBNull.Value, profesion))
            cmd.Parameters.AddWithValue("@CODDEPARTAMENTO", IIf(departamento = "NULL", DBNull.Value, departamento))
            cmd.Parameters.AddWithValue("@CODDIVISION", IIf(division = "NULL", DBNull.Value, division))
            cmd.Parameters.AddWithValue("@CODCARGO", IIf(cargo = "NULL", DBNull.Value, cargo))
            cmd.Parameters.AddWithValue("@CODCATEGORIA", IIf(categoria = "NULL", DBNull.Value, categoria))
            cmd.Parameters.AddWithValue("@CODTIPOSALARIO", IIf(tipoSalario = "NULL", DBNull.Value, tipoSalario))
            cmd.Parameters.AddWithValue("@CODLIQUIDACION", IIf(tipoLiquidacion = "NULL", DBNull.Value, tipoLiquidacion))
            cmd.Parameters.AddWithValue("@NUMEROIPS", If(numeroIPS, ""))
            cmd.Parameters.AddWithValue("@CODCLIENTE", IIf(cliente = "NULL", DBNull.Value, cliente))
            cmd.Parameters.AddWithValue("@CODCOBRADOR", IIf(cobrador = "NULL", DBNull.Value, cobrador))
            cmd.Parameters.AddWithValue("@CODVENDEDOR", IIf(vendedor = "NULL", DBNull.Value, vendedor))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))

            ' An empty or Nothing date leaves the column NULL after the reset above.
            If Not fechaSalida = "" Then
                sql &= "UPDATE EMPLEADO SET FECHASALIDA = @FECHASALIDA WHERE CODEMPLEADO = " & codigo & ""
                cmd.Parameters.AddWithValue("@FECHASALIDA", fechaSalida)
            End If

            If Not fechaIPS = "" Then
                sql &= "UPDATE EMPLEADO SET FECHAINGRESOIPS = @FECHAINGRESOIPS WHERE CODEMPLEADO = " & codigo & ""
                cmd.Parameters.AddWithValue("@FECHAINGRESOIPS", fechaIPS)
            End If

            cmd.CommandText = sql
            ' Runs the main update and any appended date updates as one batch.
            cmd.ExecuteNonQuery()

            ' Without a path the stored photo is cleared, so callers must pass the path again to
            ' keep the photo.
            If direccionImagen <> "" Then
                file = New IO.FileStream(direccionImagen, IO.FileMode.Open)
                ReDim datos(file.Length - 1)
                file.Read(datos, 0, file.Length)
                sql = ""
                sql = "UPDATE EMPLEADO SET FOTO = @IMAGEN WHERE CODEMPLEADO = " & codigo & ""
                cmd.CommandText = sql
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()
                file.Close()
            Else
                sql = ""
                sql = "UPDATE EMPLEADO SET FOTO = NULL WHERE CODEMPLEADO = " & codigo & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' Children are replaced rather than compared. All existing HIJOS rows are deleted
            ' first, so an empty dtHijos leaves the employee with no children and CANTIDADHIJOS 0.
            sql = ""
            sql = "DELETE FROM HIJOS WHERE CODEMPLEADO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The rows to write back have the same shape that DsRecorrerHijos returns: NOMBRE,
            ' CODSEXO and FECHANACIMIENTO.
            If dtHijos.Rows.Count <> 0 Then
                sql = ""
                sql = "UPDATE EMPLEADO SET CANTIDADHIJOS = " & dtHijos.Rows.Count & " WHERE CODEMPLEADO = " & codigo & " " & _
                      "DECLARE @CODIGO AS NUMERIC(18) "

                ' Same MAX+1 code scheme and i-suffixed parameter names as in Insertar.
                For i = 0 To dtHijos.Rows.Count - 1
                    sql = sql & "SET @CODIGO = (SELECT ISNULL(MAX(CODHIJO), 0) + 1 FROM HIJOS) " & _
                            "INSERT HIJOS(CODHIJO, CODEMPLEADO, NOMBRE, CODSEXO, FECHANACIMIENTO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                                    "VALUES(@CODIGO, " & codigo & ", @NOMBREHIJO" & i & ", @CODSEXOHIJO" & i & ", " & _
                                    "@FECHAHIJO" & i & ", " & codUsuario & ", " & codEmpresa & ", GETDATE())"
                    cmd.Parameters.AddWithValue("@NOMBREHIJO" & i, dtHijos.Rows(i).Item("NOMBRE"))
                    cmd.Parameters.AddWithValue("@CODSEXOHIJO" & i, dtHijos.Rows(i).Item("CODSEXO"))
                    cmd.Parameters.AddWithValue("@FECHAHIJO" & i, dtHijos.Rows(i).Item("FECHANACIMIENTO"))
                Next
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            End If

            ' Commit covers the update, the photo change, the deletion of the old children and the
            ' insertion of the new ones.
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                ' Rolls back by the name given to BeginTransaction above.
                myTrans.Rollback("ModificarEmpleado")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Clears the shared parameters, including @IMAGEN and every @...HIJO{i} added in this
            ' call.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function
#End Region

#Region "Metodo Eliminar"
    ''' <summary>
    ''' Deletes an employee and its children in one transaction. Returns True after commit. On
    ''' failure it returns False without any message, unlike the insert and update methods.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(Data.IsolationLevel.ReadCommitted, "EliminarEmpleado")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' Children are deleted first, in the same batch, so no HIJOS row is left pointing at a
            ' removed employee.
            sql = "DELETE FROM HIJOS WHERE CODEMPLEADO = " & codigo & " "
            sql = sql & "DELETE FROM EMPLEADO WHERE CODEMPLEADO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                ' Rolls back by name. A failed rollback also ends in False.
                myTrans.Rollback("EliminarEmpleado")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

#Region "Metodo Data para recorrer Codigo"
    ''' <summary>
    ''' Lists employee codes for one company: the parameter is matched against CODEMPRESA, not
    ''' CODEMPLEADO. Errors are swallowed, so a failure returns the cleared, empty table.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Clearing the rows first means Fill leaves only this query's results in the reused table.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        da = New SqlDataAdapter
        sql = ""
        ' Only the code column is selected, in whatever order the server returns it.
        sql = "SELECT CODEMPLEADO FROM EMPLEADO WHERE CODEMPRESA = " & codigo & ""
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
#End Region

#Region "Metodo DataTable para recorrer Descripcion"
    ''' <summary>
    ''' Loads one employee with the code and description of each lookup. Dates are formatted with
    ''' style 103 (dd/mm/yyyy) as text, and NULL text becomes ''. Eleven lookups are INNER JOINs. An
    ''' employee saved with any of those codes as NULL (a "0" from Insertar or Modificar) matches no
    ''' row, and the table comes back empty. Client, collector and seller are LEFT JOINs, so when
    ''' they are missing they show 0 and ''.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT NUMEMPLEADO, ISNULL(E.APELLIDO, '') AS APELLIDO, ISNULL(E.NOMBRE, '') AS NOMBRE, ISNULL(E.FOTO, '') AS FOTO, " & _
                   "ISNULL(E.OBSERVACION, '') AS OBSERVACION, ISNULL(E.DOCUMENTOIDENTIDAD, '') AS DNI, ISNULL(E.TELEFONO, '') AS TELEFONO, " & _
                   "ISNULL(E.CELULAR, '') AS CELULAR, EC.CODCIVIL, RTRIM(EC.NUMCIVIL) AS NUMCIVIL, RTRIM(EC.DESCIVIL) AS DESCIVIL, " & _
                   "N.CODNACIONALIDAD, N.NUMNACIONALIDAD, N.DESNACIONALIDAD, S.CODSEXO, S.NUMSEXO, S.DESSEXO, NE.CODNIVEL, NE.NUMNIVEL, " & _
                   "NE.DESNIVEL, P.CODPROFESION, P.NUMPROFESION, P.DESPROFESION, ISNULL(CONVERT(VARCHAR(10), E.FECHANACIMIENTO, 103), '') AS FECHANACIMIENTO, " & _
                   "ISNULL(CONVERT(VARCHAR(10), E.FECHAINGRESO, 103), '') AS FECHAINGRESO, ISNULL(CONVERT(VARCHAR(10), E.FECHASALIDA, 103), '') AS FECHASALIDA, " & _
                   "ISNULL(CONVERT(VARCHAR(10), E.FECHAINGRESOIPS, 103), '') AS FECHAINGRESOIPS, " & _
                   "D.CODDEPARTAMENTO, D.NUMDEPARTAMENTO, D.DESDEPARTAMENTO, DI.CODDIVISION, DI.NUMDIVISION, DI.DESDIVISION, C.CODCARGO, C.NUMCARGO, C.DESCARGO, " & _
                   "CA.CODCATEGORIA, CA.NUMCATEGORIA, CA.DESCATEGORIA, T.CODTIPOSALARIO, T.NUMTIPOSALARIO, " & _
                   "(T.DESTIPOSALARIO +' '+ CAST(T.IMPORTE AS VARCHAR)) AS DESTIPOSALARIO, TL.CODLIQUIDACION, TL.NUMLIQUIDACION, TL.DESLIQUIDACION, " & _
                   "ISNULL(E.NUMEROIPS, '') AS NUMEROIPS, ISNULL(E.BONIFICACION, 0) AS BONIFICACION, ISNULL(CL.CODCLIENTE, 0) AS CODCLIENTE, " & _
                   "ISNULL(RTRIM(CL.NUMCLIENTE), '') AS NUMCLIENTE, ISNULL(LTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)), '') AS CLIENTE, " & _
                   "ISNULL(CO.CODCOBRADOR, 0) AS CODCOBRADOR, ISNULL(RTRIM(CO.NUMCOBRADOR), '') AS NUMCOBRADOR, " & _
                   "ISNULL(RTRIM(CO.DESCOBRADOR), '') AS DESCOBRADOR, ISNULL(VE.CODVENDEDOR, 0) AS CODVENDEDOR, " & _
                   "ISNULL(RTRIM(VE.NUMVENDEDOR), '') AS NUMVENDEDOR, ISNULL(RTRIM(VE.DESVENDEDOR), '') AS DESVENDEDOR, " & _
                   "E.DIRECCION, E.CANTIDADHIJOS " & _
              "FROM EMPLEADO E INNER JOIN ESTADOCIVIL EC ON EC.CODCIVIL = E.CODCIVIL INNER JOIN NACIONALIDAD N " & _
              "ON N.CODNACIONALIDAD = E.CODNACIONALIDAD INNER JOIN SEXO S ON S.CODSEXO = E.CODSEXO INNER JOIN NIVELESTUDIOS NE " & _
              "ON NE.CODNIVEL = E.CODNIVEL INNER JOIN PROFESION P ON P.CODPROFESION = E.CODPROFESION INNER JOIN DEPARTAMENTOEMPRESA D ON " & _
              "D.CODDEPARTAMENTO = E.CODDEPARTAMENTO INNER JOIN DIVISIONEMPRESA DI ON DI.CODDIVISION = E.CODDIVISION INNER JOIN CARGO C " & _
              "ON C.CODCARGO = E.CODCARGO INNER JOIN CATEGORIA CA ON CA.CODCATEGORIA = E.CODCATEGORIA INNER JOIN TIPOSALARIO T ON T.CODTIPOSALARIO " & _
              "= E.CODTIPOSALARIO INNER JOIN TIPOLIQUIDACION TL ON TL.CODLIQUIDACION = E.CODLIQUIDACION LEFT OUTER JOIN CLIENTES CL " & _
              "ON CL.CODCLIENTE = E.CODCLIENTE LEFT OUTER JOIN COBRADOR CO ON CO.CODCOBRADOR = E.CODCOBRADOR LEFT OUTER JOIN VENDEDOR VE " & _
              "ON VE.CODVENDEDOR = E.CODVENDEDOR WHERE CODEMPLEADO = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' On success the table holds at most the row for that CODEMPLEADO. On error the
            ' message is shown and the cleared table is returned.
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
#End Region

#Region "Metodo DataTable para recorrer hijos"
    ''' <summary>
    ''' Returns the employee's children with the sex description as SEXO. Its NOMBRE, CODSEXO and
    ''' FECHANACIMIENTO columns match what Insertar and Modificar read, so the table can be edited
    ''' and passed back to them. The INNER JOIN leaves out any child whose CODSEXO has no SEXO row.
    ''' </summary>
    Public Function DsRecorrerHijos(ByVal codigo As Long) As DataTable
        dtHijo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT NOMBRE, S.CODSEXO, S.DESSEXO AS SEXO, FECHANACIMIENTO FROM HIJOS H INNER JOIN SEXO S ON S.CODSEXO = H.CODSEXO WHERE CODEMPLEADO = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Fill appends to dtHijo, which is cleared above. The same instance is returned on
            ' every call.
            da.Fill(dtHijo)
        Catch ex As Exception
            ' Errors are shown and the table is still returned, possibly empty.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtHijo
    End Function
#End Region

#End Region

End Class
