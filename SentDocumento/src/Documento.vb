Imports System.Data.SqlClient

''' <summary>
''' Data access for DOCUMENTO, the scanned images and attached RTF files of each employee. The
''' image and the file are read from the paths the screen gives; an empty path stores NULL.
''' One connection and command are shared by every method, so calls on the same instance must not
''' overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class Documento
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand()
        sqlc = New SqlConnection()
    End Sub

    Public Function Insertar(ByVal codEmpleado As Long, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal direccionImagen As String, ByVal direccionArchivo As String) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODIGO), 0) + 1 FROM DOCUMENTO) " & _
              "INSERT INTO DOCUMENTO(CODIGO, CODEMPLEADO, DESCRIPCION, IMAGEN, ARCHIVO, FECHA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
              "VALUES(@CODIGO, @CODEMPLEADO, @DESCRIPCION, @IMAGEN, @ARCHIVO, GETDATE(), @CODUSUARIO, @CODEMPRESA, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        cmd.Parameters.AddWithValue("@DESCRIPCION", If(descripcion, String.Empty))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Archivos(direccionImagen, direccionArchivo) AndAlso Ejecutar("InsertarDocumento")
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal descripcion As String, ByVal codUsuario As Long, ByVal direccionImagen As String, ByVal direccionArchivo As String) As Boolean
        sql = "UPDATE DOCUMENTO SET DESCRIPCION = @DESCRIPCION, IMAGEN = @IMAGEN, ARCHIVO = @ARCHIVO, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " & _
              "WHERE CODIGO = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@DESCRIPCION", If(descripcion, String.Empty))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Archivos(direccionImagen, direccionArchivo) AndAlso Ejecutar("ModificarDocumento")
    End Function

    ' A codigo of 0 deletes every document of the employee; any other only that one.
    Public Function Eliminar(ByVal codEmpleado As Long, ByVal codigo As Long) As Boolean
        sql = "DELETE FROM DOCUMENTO WHERE CODEMPLEADO = @CODEMPLEADO AND (@CODIGO = 0 OR CODIGO = @CODIGO)"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarDocumento")
    End Function

    ' The company's employees: CODEMPLEADO, NUMEMPLEADO and EMPLEADO (surname and name).
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        sql = "SELECT CODEMPLEADO, RTRIM(NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(APELLIDO + ' ' + NOMBRE) AS EMPLEADO " & _
              "FROM EMPLEADO WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODEMPLEADO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return Llenar("CODIGO")
    End Function

    ' The table is named DOCUMENTO, as the screen's grid style expects; CARCHIVO says whether a
    ' file is attached.
    Public Function DsRecorrerDocumento(ByVal codEmpleado As Long) As DataTable
        sql = "SELECT CODIGO, DESCRIPCION, IMAGEN, ARCHIVO, CONVERT(VARCHAR(10), FECHA, 103) AS FECHA, " & _
              "CASE WHEN ARCHIVO IS NULL THEN 'NO' ELSE 'SI' END AS CARCHIVO " & _
              "FROM DOCUMENTO WHERE CODEMPLEADO = @CODEMPLEADO ORDER BY CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODEMPLEADO", codEmpleado)
        Return Llenar("DOCUMENTO")
    End Function

    ' Adds @IMAGEN and @ARCHIVO with the bytes of the two files; False when one cannot be read.
    Private Function Archivos(ByVal direccionImagen As String, ByVal direccionArchivo As String) As Boolean
        Try
            cmd.Parameters.Add("@IMAGEN", SqlDbType.Image).Value = Contenido(direccionImagen)
            cmd.Parameters.Add("@ARCHIVO", SqlDbType.Image).Value = Contenido(direccionArchivo)
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            cmd.Parameters.Clear()
            Return False
        End Try
    End Function

    Private Function Contenido(ByVal direccion As String) As Object
        If direccion Is Nothing OrElse direccion.Trim = "" Then Return DBNull.Value
        Return IO.File.ReadAllBytes(direccion)
    End Function

    ' Runs sql with the parameters on cmd in a transaction of its own; an error is shown, rolled
    ' back and reported as False.
    Private Function Ejecutar(ByVal transaccion As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, transaccion)
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback(transaccion)
            Catch ex2 As Exception
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ' The rows of sql in a new table of that name. Errors are swallowed, so a failed query looks
    ' like an empty result.
    Private Function Llenar(ByVal nombre As String) As DataTable
        Dim dt As New DataTable(nombre)
        ser.Abrir(sqlc)
        Try
            cmd.Connection = sqlc
            cmd.Transaction = Nothing
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Catch ex As Exception
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

End Class
