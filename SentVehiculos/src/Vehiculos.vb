' Stores and reads vehicle rows in the Vehiculos table. Insertar, Eliminar and Modificar each open
' a connection through ser.Abrir, run one statement inside a named transaction, commit it and
' return True, or attempt a rollback and return False on any exception. The two Ds methods fill a
' new DataSet from a SELECT. Every method keeps its connection in the shared field cnn and closes
' it with ser.Cerrar in a Finally block.
Imports System.Data.SqlClient
Public Class Vehiculos
    ''' <summary>
    ''' sql, cnn, myTrans, da and ds are instance fields that each call overwrites, so after a call
    ''' they hold only that call's state.
    ''' </summary>
    Dim sql As String
    Dim ser As New Bd.ABD
    Dim sentFuncion As New Funcion.Funcion
    '---------
    Dim cmd As SqlClient.SqlCommand
    Dim ds As System.Data.DataSet
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    Dim cnn As SqlConnection
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Holds the key computed by the most recent Insertar call.
    ''' </summary>
    Dim CodVehiculo As Long
    '-------
    Public Function Insertar(ByVal NumVehiculo As String, ByVal DesVehiculo As String, ByVal Propiedad As String, ByVal CodChofer As Long, ByVal ChapaNro As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long) As Boolean
        cnn = New System.Data.SqlClient.SqlConnection()
        ' The SqlConnection created on the line above is replaced at once. Only the connection
        ' from ser.Abrir is used and later passed to ser.Cerrar.
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand()
        ' The transaction is named so that Rollback can be given the same name in the Catch block.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarVehiculo")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        ' The new key is one more than the value sentFuncion.Maximo returns for codVehiculo in
        ' Vehiculos. For example, 41 gives 42.
        Me.CodVehiculo = Me.sentFuncion.Maximo("codVehiculo", "Vehiculos") + 1
        Try
            sql = ""
            ' Numeric values are joined into the SQL text, while the four strings go through
            ' parameters. FecGra takes the database server's clock.
            Me.sql = "INSERT INTO Vehiculos (CODVehiculo, NumVehiculo, DesVehiculo,Propiedad, CodChofer, ChapaNro, CodUsuario, CodEmpresa, FecGra) VALUES ( " & Me.CodVehiculo & ", @NumVehiculo,@DesVehiculo,@Propiedad," & CodChofer & ",@ChapaNro, " & CodUSU & ", " & CodEmpresa & ",  GETDATE())"
            cmd.CommandText = sql
            ' If(x, "") sends an empty string instead of Nothing, so every parameter carries a
            ' value.
            cmd.Parameters.AddWithValue("@NumVehiculo", If(NumVehiculo, ""))
            cmd.Parameters.AddWithValue("@DesVehiculo", If(DesVehiculo, ""))
            cmd.Parameters.AddWithValue("@Propiedad", If(Propiedad, ""))
            cmd.Parameters.AddWithValue("@ChapaNro", If(ChapaNro, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' If the rollback itself throws a SqlException, the method still returns False.
                ' Any other exception type from Rollback leaves the method.
                myTrans.Rollback("InsertarVehiculo")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Finally runs after either Return, so the connection is closed on success and on
            ' failure alike.
            ser.Cerrar(cnn)
        End Try
    End Function
    Public Function Eliminar(ByVal codVehiculo As Long) As Boolean
        cnn = New System.Data.SqlClient.SqlConnection()
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand()
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarVehiculo")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Matches on the key alone. If no row is deleted, the transaction still commits and
            ' the method returns True.
            Me.sql = "DELETE FROM Vehiculos WHERE codVehiculo = " & codVehiculo & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarVehiculo")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    Public Function Modificar(ByVal codVehiculo As Long, ByVal DesVehiculo As String, ByVal Propiedad As String, ByVal CodChofer As Long, ByVal ChapaNro As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long) As Boolean

        cnn = New System.Data.SqlClient.SqlConnection()
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand()
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarVehiculo")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The WHERE needs both the key and the company, so a key belonging to another company
            ' changes nothing yet still returns True. NumVehiculo is never updated here.
            Me.sql = "UPDATE Vehiculos SET DesVehiculo = @DesVehiculo, Propiedad = @Propiedad, CodChofer = " & CodChofer & ", ChapaNro = @ChapaNro, CODUSUARIO = " & CodUSU & ", FECGRA = GETDATE () WHERE codvehiculo = " & codVehiculo & " and CodEmpresa = " & CodEmpresa & " "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DesVehiculo", If(DesVehiculo, ""))
            cmd.Parameters.AddWithValue("@Propiedad", If(Propiedad, ""))
            cmd.Parameters.AddWithValue("@ChapaNro", If(ChapaNro, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarVehiculo")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    Public Function DsRecorrerCodigo(ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection()
        cnn = ser.Abrir()
        da = New System.Data.SqlClient.SqlDataAdapter
        sql = ""
        ' Returns only the keys of one company's vehicles, sorted by NumVehiculo, so a caller can
        ' step through them in that order.
        Me.sql = "SELECT codVehiculo FROM Vehiculos WHERE CodEmpresa = " & Codigo_De_Empresa & " ORDER BY NumVehiculo"
        da = New System.Data.SqlClient.SqlDataAdapter(sql, cnn)
        ds = New System.Data.DataSet
        Try
            ' There is no Catch here, so a Fill error reaches the caller after Cerrar has run.
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function
    Public Function DsRecorrerDescripcion(ByVal Codigo_De_Vehiculo As Long, ByVal CODEMPRESA As Long) As DataSet
        cnn = New System.Data.SqlClient.SqlConnection()
        cnn = ser.Abrir()
        da = New System.Data.SqlClient.SqlDataAdapter
        sql = ""
        ' The comma join with v.CODCHOFER = C.CODCHOFER keeps a vehicle only when a matching
        ' Choferes row exists; otherwise the DataSet has no rows. RTRIM removes trailing spaces
        ' from each text value.
        Me.sql = "SELECT RTRIM(V.NUMVEHICULO) AS NumVehiculo, RTRIM(V.DESVEHICULO) AS DesVehiculo, RTRIM(V.PROPIEDAD) AS Propiedad, RTRIM(V.CODCHOFER) AS Chofer, RTRIM(V.CHAPANRO) AS Chapa, " & _
        " RTRIM(C.CODCHOFER) AS CodChofer,RTRIM(C.NUMCHOFER) AS NumChofer, RTRIM (C.DESCHOFER) AS DesChofer " & _
        " FROM Vehiculos V, Choferes C " & _
        " WHERE  V.CODVEHICULO = " & Codigo_De_Vehiculo & " AND v.CODCHOFER = C.CODCHOFER "
        da = New System.Data.SqlClient.SqlDataAdapter(sql, cnn)
        ds = New System.Data.DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function
End Class
