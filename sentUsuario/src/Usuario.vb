Imports System.Data.SqlClient

''' <summary>
''' Users (USUARIO), the systems and modules they may enter (SISTEMAS, MODULOS) and their rights on
''' each module (MODULOUSUARIO). Every DsRecorrer returns its rows as the table "Table".
''' </summary>
Public Class Usuario
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    ' Runs a query with its parameters (name, value, name, value ...) and returns its rows.
    Private Function Consultar(ByVal sql As String, ByVal ParamArray parametros() As Object) As DataSet
        Dim ds As New DataSet
        ser.Abrir(sqlc)
        Try
            cmd = New SqlCommand(sql, sqlc)
            For i As Integer = 0 To parametros.Length - 1 Step 2
                cmd.Parameters.AddWithValue(parametros(i), parametros(i + 1))
            Next
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ' Runs one statement in a transaction with the audit row of modulo; False when it fails.
    Private Function Ejecutar(ByVal modulo As String, ByVal codigo As String, ByVal descripcion As String, ByVal operacion As Integer, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal sql As String, ByVal ParamArray parametros() As Object) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, modulo)
        Try
            cmd = New SqlCommand(sql, sqlc, myTrans)
            For i As Integer = 0 To parametros.Length - 1 Step 2
                cmd.Parameters.AddWithValue(parametros(i), parametros(i + 1))
            Next
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla(modulo, codigo, descripcion, IIf(operacion = 1, 1, 0), IIf(operacion = 2, 1, 0), IIf(operacion = 3, 1, 0), codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            myTrans.Rollback(modulo)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ' The login: the user of the company with that name and password (CODUSUARIO, DESUSUARIO,
    ' NIVELCUENTA), no row when either is wrong.
    Public Function Ingresar(ByVal descripcion As String, ByVal contrasena As String, ByVal codEmpresa As Long) As DataSet
        Return Consultar("SELECT CODUSUARIO, RTRIM(DESUSUARIO) AS DESUSUARIO, NIVELCUENTA FROM USUARIO " & _
                         "WHERE DESUSUARIO = @DESUSUARIO AND PASSUSUARIO = @PASSUSUARIO AND CODEMPRESA = @EMPRESA", _
                         "@DESUSUARIO", descripcion, "@PASSUSUARIO", contrasena, "@EMPRESA", codEmpresa)
    End Function

    ' The companies and the branches of one, for the login (CODIGO, DESCRIPCION).
    Public Function DsRecorrerEmpresas() As DataSet
        Return Consultar("SELECT CODEMPRESA AS CODIGO, RTRIM(DESEMPRESA) AS DESCRIPCION FROM EMPRESA ORDER BY CODEMPRESA")
    End Function

    Public Function DsRecorrerSucursales(ByVal codEmpresa As Long) As DataSet
        Return Consultar("SELECT CODSUCURSAL AS CODIGO, RTRIM(DESSUCURSAL) AS DESCRIPCION FROM SUCURSAL WHERE CODEMPRESA = @EMPRESA ORDER BY CODSUCURSAL", "@EMPRESA", codEmpresa)
    End Function

    Public Function DsRecorrerUsuario(ByVal codEmpresa As Long) As DataSet
        Return Consultar("SELECT CODUSUARIO FROM USUARIO WHERE CODEMPRESA = @EMPRESA ORDER BY CODUSUARIO", "@EMPRESA", codEmpresa)
    End Function

    Public Function DsRecorrerUsuarioDescripcion(ByVal codUsuario As Long) As DataSet
        Return Consultar("SELECT RTRIM(DESUSUARIO) AS DESUSUARIO, RTRIM(PASSUSUARIO) AS PASSUSUARIO, NIVELCUENTA FROM USUARIO WHERE CODUSUARIO = @USUARIO", "@USUARIO", codUsuario)
    End Function

    ' The new user's code, 0 when it was not saved.
    Public Function Insertar(ByVal codEmpresa As Long, ByVal descripcion As String, ByVal contrasena As String, ByVal nivel As Integer, ByVal codUsuario As Long) As Long
        Dim codigo As Long = Val(Consultar("SELECT ISNULL(MAX(CODUSUARIO), 0) + 1 FROM USUARIO").Tables(0).Rows(0)(0))
        If Ejecutar("Usuario", codigo, descripcion, 1, codUsuario, codEmpresa, _
                    "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, CODEMPRESA, FECGRA) VALUES(@CODIGO, @DESUSUARIO, @PASSUSUARIO, @NIVEL, @EMPRESA, GETDATE())", _
                    "@CODIGO", codigo, "@DESUSUARIO", descripcion, "@PASSUSUARIO", contrasena, "@NIVEL", nivel, "@EMPRESA", codEmpresa) Then Return codigo
        Return 0
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal codEmpresa As Long, ByVal descripcion As String, ByVal contrasena As String, ByVal nivel As Integer, ByVal codUsuario As Long) As Boolean
        Return Ejecutar("Usuario", codigo, descripcion, 2, codUsuario, codEmpresa, _
                        "UPDATE USUARIO SET DESUSUARIO = @DESUSUARIO, PASSUSUARIO = @PASSUSUARIO, NIVELCUENTA = @NIVEL, FECGRA = GETDATE() WHERE CODUSUARIO = @CODIGO", _
                        "@DESUSUARIO", descripcion, "@PASSUSUARIO", contrasena, "@NIVEL", nivel, "@CODIGO", codigo)
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal codEmpresa As Long) As Boolean
        Return Ejecutar("Usuario", codigo, "", 3, codigo, codEmpresa, _
                        "DELETE FROM MODULOUSUARIO WHERE CODUSUARIO = @CODIGO; DELETE FROM USUARIO WHERE CODUSUARIO = @CODIGO", "@CODIGO", codigo)
    End Function

    Public Function DsRecorrerSistemas(ByVal codEmpresa As Long) As DataSet
        Return Consultar("SELECT CODSISTEMAS, RTRIM(NUMSISTEMAS) AS NUMSISTEMAS, RTRIM(DESSISTEMAS) AS DESSISTEMAS FROM SISTEMAS WHERE CODEMPRESA = @EMPRESA ORDER BY CODSISTEMAS", "@EMPRESA", codEmpresa)
    End Function

    Public Function DsRecorrerSistemas1(ByVal codEmpresa As Long, ByVal codSistemas As Object) As DataSet
        Return Consultar("SELECT CODSISTEMAS, RTRIM(NUMSISTEMAS) AS NUMSISTEMAS, RTRIM(DESSISTEMAS) AS DESSISTEMAS FROM SISTEMAS WHERE CODEMPRESA = @EMPRESA AND CODSISTEMAS = @SISTEMA", "@EMPRESA", codEmpresa, "@SISTEMA", Val(codSistemas))
    End Function

    Public Function DsRecorrerModulos(ByVal codSistemas As Object, ByVal codEmpresa As Long) As DataSet
        Return Consultar("SELECT CODMODULO, RTRIM(DESMODULO) AS DESMODULO FROM MODULOS WHERE CODSISTEMAS = @SISTEMA AND CODEMPRESA = @EMPRESA ORDER BY CODMODULO", "@SISTEMA", Val(codSistemas), "@EMPRESA", codEmpresa)
    End Function

    Public Function DsRecorrerModulosDescripcion(ByVal codModulo As Long) As DataSet
        Return Consultar("SELECT CODMODULO, RTRIM(DESMODULO) AS DESMODULO FROM MODULOS WHERE CODMODULO = @MODULO", "@MODULO", codModulo)
    End Function

    Public Function ExisteModulo(ByVal descripcion As String, ByVal codSistemas As Long, ByVal codEmpresa As Long) As Boolean
        Return Consultar("SELECT CODMODULO FROM MODULOS WHERE DESMODULO = @DESMODULO AND CODSISTEMAS = @SISTEMA AND CODEMPRESA = @EMPRESA", _
                         "@DESMODULO", descripcion, "@SISTEMA", codSistemas, "@EMPRESA", codEmpresa).Tables(0).Rows.Count > 0
    End Function

    Public Function InsertarModulo(ByVal descripcion As String, ByVal codSistemas As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Return Ejecutar("Modulos", codSistemas, descripcion, 1, codUsuario, codEmpresa, _
                        "INSERT INTO MODULOS(CODMODULO, DESMODULO, CODSISTEMAS, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                        "SELECT ISNULL(MAX(CODMODULO), 0) + 1, @DESMODULO, @SISTEMA, @USUARIO, @EMPRESA, GETDATE() FROM MODULOS", _
                        "@DESMODULO", descripcion, "@SISTEMA", codSistemas, "@USUARIO", codUsuario, "@EMPRESA", codEmpresa)
    End Function

    ' The rights of the user on the module ("1" or "0" each).
    Public Function DsRecorrerModulosUsuarios(ByVal codSistemas As Object, ByVal codUsuario As Object, ByVal codModulo As Object, ByVal codEmpresa As Long) As DataSet
        Return Consultar("SELECT RTRIM(SELECTS) AS SELECTS, RTRIM(INSERTS) AS INSERTS, RTRIM(UPDATES) AS UPDATES, RTRIM(DELETES) AS DELETES, RTRIM(PRINTS) AS PRINTS, " & _
                         "RTRIM(VENCIDAS) AS VENCIDAS, RTRIM(LIMITECREDITO) AS LIMITECREDITO, RTRIM(DESCS) AS DESCS, RTRIM(ANULAR) AS ANULAR " & _
                         "FROM MODULOUSUARIO WHERE CODMODULO = @MODULO AND CODUSUARIO = @USUARIO AND CODEMPRESA = @EMPRESA", _
                         "@MODULO", Val(codModulo), "@USUARIO", Val(codUsuario), "@EMPRESA", codEmpresa)
    End Function

    ' A module's code belongs to one system, so the row is found by module, user and company.
    Public Function ExisteModuloUsuario(ByVal sistema As Object, ByVal codUsuario As Object, ByVal codModulo As Object, ByVal codEmpresa As Long) As Boolean
        Return DsRecorrerModulosUsuarios(sistema, codUsuario, codModulo, codEmpresa).Tables(0).Rows.Count > 0
    End Function

    Public Function InsertarModulosUsuario(ByVal codModulo As Object, ByVal codUsuario As Object, ByVal selects As String, ByVal inserts As String, ByVal updates As String, ByVal deletes As String, ByVal prints As String, ByVal vencidas As String, ByVal limiteCredito As String, ByVal descs As String, ByVal anular As String, ByVal codEmpresa As Long) As Boolean
        Return Ejecutar("ModuloUsuario", codModulo, codUsuario, 1, Val(codUsuario), codEmpresa, _
                        "INSERT INTO MODULOUSUARIO(CODMODULO, CODUSUARIO, CODSISTEMAS, CODEMPRESA, SELECTS, INSERTS, UPDATES, DELETES, PRINTS, VENCIDAS, LIMITECREDITO, DESCS, ANULAR, FECGRA) " & _
                        "SELECT @MODULO, @USUARIO, CODSISTEMAS, @EMPRESA, @S, @I, @U, @D, @P, @V, @L, @DE, @A, GETDATE() FROM MODULOS WHERE CODMODULO = @MODULO", _
                        "@MODULO", Val(codModulo), "@USUARIO", Val(codUsuario), "@EMPRESA", codEmpresa, "@S", Val(selects), "@I", Val(inserts), "@U", Val(updates), _
                        "@D", Val(deletes), "@P", Val(prints), "@V", Val(vencidas), "@L", Val(limiteCredito), "@DE", Val(descs), "@A", Val(anular))
    End Function

    Public Function ModificarModulosUsuario(ByVal codModulo As Object, ByVal codUsuario As Object, ByVal selects As String, ByVal inserts As String, ByVal updates As String, ByVal deletes As String, ByVal prints As String, ByVal vencidas As String, ByVal limiteCredito As String, ByVal descs As String, ByVal anular As String, ByVal codEmpresa As Long) As Boolean
        Return Ejecutar("ModuloUsuario", codModulo, codUsuario, 2, Val(codUsuario), codEmpresa, _
                        "UPDATE MODULOUSUARIO SET SELECTS = @S, INSERTS = @I, UPDATES = @U, DELETES = @D, PRINTS = @P, VENCIDAS = @V, LIMITECREDITO = @L, DESCS = @DE, ANULAR = @A, FECGRA = GETDATE() " & _
                        "WHERE CODMODULO = @MODULO AND CODUSUARIO = @USUARIO AND CODEMPRESA = @EMPRESA", _
                        "@MODULO", Val(codModulo), "@USUARIO", Val(codUsuario), "@EMPRESA", codEmpresa, "@S", Val(selects), "@I", Val(inserts), "@U", Val(updates), _
                        "@D", Val(deletes), "@P", Val(prints), "@V", Val(vencidas), "@L", Val(limiteCredito), "@DE", Val(descs), "@A", Val(anular))
    End Function

End Class
