' Manages rows of the TIPOTRANSPORTE table: it inserts, updates and deletes rows, and reads codes
' or descriptions filtered by company. Each method opens a connection through ser.Abrir, keeps it
' and its command or adapter in shared instance fields, and closes it through ser.Cerrar in a
' Finally block, so calls on one instance must not overlap. The write methods catch errors, show
' them in a message box and return False instead of throwing.
Imports System.Data.SqlClient

Public Class TipoTransporte

#Region "\\\ Atributos \\\"
    Private sql As String
    Private ser As BD.ABD = New BD.ABD()
    Private max As Funcion.Funcion = New Funcion.Funcion()
    Private cmd As SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    Private strFecha As String
    Private formato As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha, b As Date
#End Region

#Region "Funciones Publicas"


    Public Function Insertar(ByVal codUsuario As Integer, ByVal codEmpresa As String, _
                                    ByVal numTipoTransporte As String, ByVal desTipoTransporte As String) As Boolean

        Dim cod As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        ' The code is computed on the same connection before the Try, so an error here is not
        ' shown in a message box; the connection is closed before the error propagates.
        Try
            cod = max.MaximoMas1("CODTRANSPORTE", "TIPOTRANSPORTE", cnn)
        Catch
            ser.Cerrar(cnn)
            Throw
        End Try
        ' If the helper returns 0, the first code becomes 1; any other result is used unchanged.
        If (cod = 0) Then
            cod = 1
        End If

        Try
            sql = ""
            sql = "INSERT INTO TIPOTRANSPORTE(CODTRANSPORTE, CODUSUARIO, CODEMPRESA, NUMTRANSPORTE, DESTRANSPORTE) VALUES( " & cod & ", " & codUsuario & ", @codEmpresa, @numTransporte, @desTransporte)"
            cmd = New SqlCommand(sql, cnn)
            ' If() substitutes DBNull.Value only when the argument is Nothing, so a missing string
            ' reaches the column as SQL NULL instead of leaving the parameter without a value.
            cmd.Parameters.AddWithValue("@codEmpresa", If(codEmpresa, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@numTransporte", If(numTipoTransporte, CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@desTransporte", If(desTipoTransporte, CObj(DBNull.Value)))
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False

        Finally
            ser.Cerrar(cnn)

        End Try
        ' True means only that no exception occurred; the affected row count from ExecuteNonQuery
        ' is ignored.
        Return True

    End Function


    ''' <summary>
    ''' Deleting a code that matches no row still returns True, because the affected row count is
    ''' not checked.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As String) As Boolean
        cnn = ser.Abrir
        sql = ""
        Try
            sql = "DELETE FROM TIPOTRANSPORTE WHERE CODTRANSPORTE = @codigo"
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codigo", If(codigo, CObj(DBNull.Value)))
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Updates only the user and description columns, matching the row by transport code alone with
    ''' no company filter.
    ''' </summary>
    Public Function Modificar(ByVal codTipoTransporte As Long, ByVal codUsuario As Integer, ByVal numTipoTransporte As String, _
                                ByVal desTipotransporte As String) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir

        Try
            sql = ""
            sql = "UPDATE TIPOTRANSPORTE SET CODUSUARIO = " & codUsuario & _
                    ", DESTRANSPORTE = @desTransporte WHERE CODTRANSPORTE = " & codTipoTransporte & ""
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@desTransporte", If(desTipotransporte, CObj(DBNull.Value)))
            cmd.ExecuteNonQuery()
        Catch ex As Exception

            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns one table listing the company's CODTRANSPORTE values. There is no Catch, so a fill
    ''' error propagates to the caller after the Finally closes the connection.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal cod_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODTRANSPORTE FROM TIPOTRANSPORTE WHERE CODEMPRESA = " & cod_empresa & "", cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try

        Return ds
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal cod_empresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        ' RTRIM removes trailing padding, so a stored 'Camion   ' comes back as 'Camion'.
        da = New SqlDataAdapter("SELECT CODUSUARIO, RTRIM(DESTRANSPORTE) AS DESTRANSPORTE, RTRIM(NUMTRANSPORTE) AS NUMTRANSPORTE FROM TIPOTRANSPORTE WHERE CODTRANSPORTE = " & codigo_de_busqueda & " AND CODEMPRESA = " & cod_empresa & " ", cnn)

        Try
            ds = New DataSet
            da.Fill(ds)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(cnn)
        End Try
        ' After a fill error has been shown, the DataSet is still returned with whatever rows it
        ' holds, so callers cannot tell failure from an empty result.
        Return ds
    End Function

#End Region

End Class
