' Keeps per-branch maximum product quantities in SUCURSALLIMITEPROD and reads them back. Insertar,
' Modificar and Eliminar follow the same steps. Each opens the shared connection through ser and
' starts a named ReadCommitted transaction. It then runs one statement, writes an audit entry
' through auditoria with the same command, commits, and closes the connection in Finally. The two
' DsRecorrer methods fill DataTables held in fields, without a transaction. Every method reuses
' the instance's connection, command and sql fields, so calls on one instance must not overlap.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports BD.ABD

Public Class sentSucursalLimiteProd

    Private objFuncion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String

    ''' <summary>
    ''' Both tables live as long as the instance. Each read clears the same object, refills it and
    ''' returns it, so a table handed out earlier changes on the next call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

#Region "Metodo Isertar"

    Public Function Insertar(ByVal sucursal As Long, ByVal producto As Long, ByVal cantidadmaxima As String, ByVal dessucursal As String, ByVal desproducto As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' BeginTransaction needs an open connection, which is why ser.Abrir comes first. The name
        ' lets Rollback target this transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSucursalLimiteProd")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' With sucursal 3, producto 15, codUsuario 7 and codEmpresa 1, the statement ends
            ' "VALUES(3, 15, @CANTIDADMAXIMA, 7, 1, GETDATE() )".
            sql = " INSERT INTO SUCURSALLIMITEPROD(CODSUCURSAL, CODPRODUCTO, CANTIDADMAXIMA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(" & sucursal & ", " & producto & ", @CANTIDADMAXIMA, " & codUsuario & ", " & codEmpresa & ", GETDATE() )"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' The quantity is bound as text, so any conversion to the column's type happens on the
            ' server. If that conversion fails, the statement throws and the catch rolls back.
            cmd.Parameters.AddWithValue("@CANTIDADMAXIMA", cantidadmaxima)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' The audit call gets cmd while it is still bound to the connection and the
            ' uncommitted transaction. Its parameters were cleared first, so none carry over.
            ' Insertar passes flags 1,0,0, Modificar 0,1,0 and Eliminar 0,0,1.
            auditoria.InsertarTabla("Limite de Producto por Sucursal", "Sucursal =  " & dessucursal & " Producto = " & desproducto & " ", "Cantidad Maxima = " & cantidadmaxima & " ", CByte(1), CByte(0), CByte(0), codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' Every path here returns False. If Rollback itself throws, its message is shown too,
            ' and Finally still closes the connection.
            Try
                myTrans.Rollback("InsertarSucursalLimiteProd")
            Catch ext As Exception
                MsgBox(ext.ToString)
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "Metodo Modificar"
    Public Function Modificar(ByVal sucursal As Long, ByVal dessucursal As String, ByVal producto As Long, ByVal desproducto As String, ByVal cantidadmaxima As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificaSucursalLimiteProd")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The key columns are set to the same values they are matched on, so only quantity,
            ' user and timestamp change, and CODEMPRESA keeps its stored value. If no row matches,
            ' nothing throws: the audit entry is still written and True is returned.
            sql = "UPDATE SUCURSALLIMITEPROD SET CODSUCURSAL = " & sucursal & ", CODPRODUCTO = " & producto & ", CANTIDADMAXIMA = @CANTIDADMAXIMA, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODSUCURSAL = " & sucursal & " and CODPRODUCTO = " & producto & " "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANTIDADMAXIMA", cantidadmaxima)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Limite de Producto por Sucursal", "Sucursal =  " & dessucursal & " Producto = " & desproducto & " ", "Cantidad Maxima = " & cantidadmaxima & " ", CByte(0), CByte(1), CByte(0), codUsuario, codEmpresa, cmd)
            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificaSucursalLimiteProd")
            Catch ext As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            ' Here the error is shown only after the rollback attempt, unlike Insertar.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "Metodo Eliminar"

    Public Function Eliminar(ByVal sucursal As Long, ByVal dessucursal As String, ByVal producto As Long, ByVal desproducto As String, ByVal cantidadmaxima As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSucursalLimiteProd")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM SUCURSALLIMITEPROD WHERE CODSUCURSAL = " & sucursal & " and CODPRODUCTO = " & producto & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' cantidadmaxima is used only in this audit text.
            auditoria.InsertarTabla("Limite de Producto por Sucursal", "Sucursal =  " & dessucursal & " Producto = " & desproducto & " ", "Cantidad Maxima = " & cantidadmaxima & " ", CByte(0), CByte(0), CByte(1), codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' No message is shown on failure, so the caller sees only False.
            Try
                myTrans.Rollback("EliminarSucursalLimiteProd")
            Catch ext As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "Metodo Recorrer Cadena"

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODSUCURSAL, CODPRODUCTO FROM SUCURSALLIMITEPROD WHERE CODEMPRESA = " & codigo & ""
        ' Exceptions are swallowed. On failure the cleared, empty table comes back, just as when
        ' the company has no rows.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (dtCodigo)
    End Function

    Public Function DsRecorrerDescripcion(ByVal sucursal As Long, ByVal producto As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The inner joins drop any limit row whose branch or product is missing. RTRIM strips
        ' padding, and the bar code is returned under the alias NUMPRODUCTO.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL,  RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, SL.CANTIDADMAXIMA AS CANTIDADMAXIMA " _
        & " FROM SUCURSALLIMITEPROD SL " _
        & " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = SL.CODSUCURSAL " _
        & " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = SL.CODPRODUCTO " _
        & " WHERE SL.CODSUCURSAL = " & sucursal & " AND P.CODPRODUCTO = " & producto & " "

        ' As in DsRecorrerCodigo, an error leaves the table empty, with no signal to the caller.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (dtDescripcion)
    End Function
#End Region

End Class
