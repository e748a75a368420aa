Imports System.Data.SqlClient

''' <summary>
''' Data access for MADRE, the parent companies that the companies of EMPRESA belong to (they hang
''' over every company, so no row has a CODEMPRESA). One connection and command are shared by every
''' method, so calls on the same instance must not overlap. Each Ds method returns a new DataTable.
''' </summary>
Public Class Madre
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

    ' The new CODMADRE is MAX + 1 over the whole table.
    Public Function Insertar(ByVal numero As String, ByVal descripcion As String, ByVal codUsuario As Long) As Boolean
        sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
              "SET @CODIGO = (SELECT ISNULL(MAX(CODMADRE), 0) + 1 FROM MADRE) " & _
              "INSERT INTO MADRE(CODMADRE, NUMMADRE, DESMADRE, CODUSUARIO, FECGRA) VALUES(@CODIGO, @NUMMADRE, @DESMADRE, @CODUSUARIO, GETDATE())"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@NUMMADRE", If(numero, String.Empty))
        cmd.Parameters.AddWithValue("@DESMADRE", If(descripcion, String.Empty))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        Return Ejecutar("InsertarMadre")
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal numero As String, ByVal descripcion As String, ByVal codUsuario As Long) As Boolean
        sql = "UPDATE MADRE SET NUMMADRE = @NUMMADRE, DESMADRE = @DESMADRE, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() WHERE CODMADRE = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@NUMMADRE", If(numero, String.Empty))
        cmd.Parameters.AddWithValue("@DESMADRE", If(descripcion, String.Empty))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("ModificarMadre")
    End Function

    Public Function Eliminar(ByVal codigo As Long) As Boolean
        sql = "DELETE FROM MADRE WHERE CODMADRE = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Ejecutar("EliminarMadre")
    End Function

    ' Every parent company: CODMADRE.
    Public Function DsRecorrerCodigo() As DataTable
        sql = "SELECT CODMADRE FROM MADRE ORDER BY CODMADRE"
        cmd.Parameters.Clear()
        Return Llenar("CODIGO")
    End Function

    ' NUMMADRE and DESMADRE of the parent company.
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        sql = "SELECT RTRIM(NUMMADRE) AS NUMMADRE, RTRIM(DESMADRE) AS DESMADRE FROM MADRE WHERE CODMADRE = @CODIGO"
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODIGO", codigo)
        Return Llenar("DESCRIPCION")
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

    ' The rows of sql in a new table of that name; a failed query looks like an empty result.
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
