' Reads and writes rows of the PRODUCCIONCONFIG table, each pairing a CODPOLLITO product with a
' CODPOLLO product for a user and company. Every method opens the shared connection through ser,
' runs one parameterized command on the shared cmd, and closes the connection in its Finally
' block, so calls must not overlap on one instance. Insertar, Modificar and Eliminar wrap their
' single statement in a named ReadCommitted transaction and return a Boolean for success. The two
' query methods fill and return tables that the class keeps.
Imports System.Data.SqlClient

Public Class ProduccionConfig

    Dim ser As BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    Dim cmd As SqlCommand
    Dim sqlc As SqlConnection
    Dim myTrans As SqlTransaction
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim sql As String
    ''' <summary>
    ''' dtCodigo and dtDescripcion are created once and returned by reference, so each new query
    ''' clears and refills the same table a caller may still hold.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtCargarCiudad As DataTable
    Dim CodVentasConfig As String

    Public Sub New()
        ser = New BD.ABD
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    Public Function Insertar(ByVal codPollito As Long, ByVal codPollo As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' The connection is opened and the transaction begun before the Try, so a failure here
        ' reaches the caller instead of returning False.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProduccionConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            ' The new key is one more than the value Maximo gives for CODCONFIGURACION; if it
            ' returns 7, the row is stored as 8.
            Dim agregar As Long = sentFuncion.Maximo("CODCONFIGURACION", "PRODUCCIONCONFIG") + 1
            sql = ""
            sql = "INSERT INTO PRODUCCIONCONFIG(CODCONFIGURACION, CODUSUARIO, CODEMPRESA, CODPOLLITO, CODPOLLO, FECGRA) " & _
                  "VALUES (@agregar, @codUsuario, @codEmpresa, @codPollito, @codPollo, GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@agregar", agregar)
            cmd.Parameters.AddWithValue("@codUsuario", codUsuario)
            cmd.Parameters.AddWithValue("@codEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@codPollito", codPollito)
            cmd.Parameters.AddWithValue("@codPollo", codPollo)
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' If the rollback itself raises SqlException while the transaction still has a
                ' connection, False is returned at once without showing the message. Otherwise the
                ' error is shown below.
                myTrans.Rollback("InsertarProduccionConfig")
            Catch ex1 As SqlClient.SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codConfig As Long, ByVal codPollito As Long, ByVal codPollo As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProduccionConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE PRODUCCIONCONFIG SET CODPOLLITO = @codPollito, CODPOLLO = @codPollo, CODUSUARIO = @codUsuario, " & _
                  "CODEMPRESA = @codEmpresa, FECGRA = GETDATE() WHERE CODCONFIGURACION = @codConfig"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@codPollito", codPollito)
            cmd.Parameters.AddWithValue("@codPollo", codPollo)
            cmd.Parameters.AddWithValue("@codUsuario", codUsuario)
            cmd.Parameters.AddWithValue("@codEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@codConfig", codConfig)
            ' If no row matches codConfig, that is not an error: the affected-row count is ignored
            ' and True is still returned.
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The error is shown before the rollback here, so the message appears even when the
            ' rollback path returns early.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarProduccionConfig")
            Catch ex1 As SqlClient.SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codConfig As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProduccionConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRODUCCIONCONFIG WHERE CODCONFIGURACION = @codConfig "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' codConfig arrives as text, so "12" becomes 12. Text that is not a whole number
            ' throws inside the Try, which rolls the transaction back and returns False. Eliminar
            ' shows no message on any failure.
            cmd.Parameters.AddWithValue("@codConfig", Long.Parse(codConfig))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarProduccionConfig")
            Catch ex1 As SqlClient.SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODCONFIGURACION FROM PRODUCCIONCONFIG WHERE CODEMPRESA = @codEmpresa ORDER BY CODCONFIGURACION"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@codEmpresa", codEmpresa)
            ' The adapter runs the shared cmd with no transaction. Because ser has already opened
            ' the connection, Fill leaves it open and the Finally block closes it.
            da = New SqlDataAdapter(cmd)
            ' Errors are shown in a message box, and the empty table that comes back looks the
            ' same as a company with no settings.
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codConfig As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' PRODUCTOS is joined twice, as PB and PP, giving one row with both trimmed barcodes and
        ' descriptions. Both joins are inner, so a configuration whose product is missing from
        ' PRODUCTOS yields no row.
        sql = "SELECT PB.CODPRODUCTO AS CODPOLLITO, RTRIM(PB.CODIGOBARRA) AS NUMPOLLITO, RTRIM(PB.DESPRODUCTO) AS DESPOLLITO, " & _
              "PP.CODPRODUCTO AS CODPOLLO, RTRIM(PP.CODIGOBARRA) AS NUMPOLLO, RTRIM(PP.DESPRODUCTO) AS DESPOLLO FROM PRODUCCIONCONFIG PC INNER JOIN PRODUCTOS PB ON PB.CODPRODUCTO = PC.CODPOLLITO " & _
              "INNER JOIN PRODUCTOS PP ON PP.CODPRODUCTO = PC.CODPOLLO WHERE PC.CODCONFIGURACION = @codConfig"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@codConfig", codConfig)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

End Class
