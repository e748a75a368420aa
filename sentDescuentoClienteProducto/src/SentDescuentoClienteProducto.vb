' Maintains the DESCUENTOCLIENTEPRODUCTO rows that tie a client and a product to a discount code,
' and reads them back. Each write opens the connection through ser.Abrir and starts a named
' ReadCommitted transaction on the shared cmd. It runs one statement, writes an audit entry
' through that same command, then commits or rolls back and closes in Finally. The connection,
' command, transaction, sql text and result tables are instance fields that each call overwrites,
' so one instance serves one call at a time.
Imports System.Data
Imports System.Data.SqlClient
Imports Funcion
Imports SentAuditoria

Public Class SentDescuentoClienteProducto

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' Connection, command and transaction live at class level; every method reassigns
    ''' cmd.Connection, and the write methods reassign cmd.Transaction, before running anything.
    ''' </summary>
    Private sqlc As New System.Data.SqlClient.SqlConnection
    Private cmd As New SqlCommand()
    Private myTrans As SqlTransaction
    Private sql As String

    ''' <summary>
    ''' The read methods return these tables themselves, not copies, so a caller's table is cleared
    ''' by the next read of the same kind.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns True only after both the insert and its audit entry commit; any exception rolls back
    ''' and returns False. Only the numeric codes go into the row, and the three descriptive strings
    ''' are used only in the audit text.
    ''' </summary>
    Function Insertar(ByVal cliente As Long, ByVal producto As Long, ByVal descuento As Long, ByVal descliente As String, ByVal desproducto As String, ByVal porcentajedescuento As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' The same transaction name is given to Rollback below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarDescuentoProductoCliente")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = " INSERT INTO DESCUENTOCLIENTEPRODUCTO(CODCLIENTE, CODPRODUCTO, CODDESCUENTO, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(" & cliente & ", " & producto & ", " & descuento & ", " & codUsuario & ", " & codEmpresa & ", GETDATE() )"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Passing cmd makes the audit insert run inside myTrans, so an audit failure also
            ' undoes the discount row. The three flags are 1,0,0 here, 0,1,0 in Modificar and
            ' 0,0,1 in Eliminar.
            auditoria.InsertarTabla("Descuento de Producto por Cliente", "Cliente =  " & descliente & " Producto = " & desproducto & " ", "Descuento = " & porcentajedescuento & " ", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarDescuentoProductoCliente")
            Catch exR As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after Commit or Rollback, and also when a Return inside Try or Catch leaves the
            ' method.
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' CODCLIENTE and CODPRODUCTO are set to the values the WHERE clause matches, so in effect only
    ''' CODDESCUENTO, CODUSUARIO and FECGRA change, and CODEMPRESA is left as it was.
    ''' </summary>
    Function Modificar(ByVal cliente As Long, ByVal descliente As String, ByVal producto As Long, ByVal desproducto As String, ByVal descuento As Long, ByVal porcentajedescuento As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificaDescuentoProductoCliente")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE DESCUENTOCLIENTEPRODUCTO SET CODCLIENTE = " & cliente & ", CODPRODUCTO = " & producto & ", CODDESCUENTO = " & descuento & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODCLIENTE = " & cliente & " and CODPRODUCTO = " & producto & " "
            cmd.CommandText = sql
            ' The affected row count is ignored, so a pair with no existing row still commits and
            ' returns True.
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Descuento de Producto por Cliente", "Cliente =  " & descliente & " Producto = " & desproducto & " ", "Descuento = " & porcentajedescuento & " ", 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificaDescuentoProductoCliente")
            Catch exR As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Unlike Insertar and Eliminar, this path shows the full exception text in a message
            ' box before returning False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    Function Eliminar(ByVal cliente As Long, ByVal descliente As String, ByVal producto As Long, ByVal desproducto As String, ByVal porcentajedescuento As Long, ByVal desporcentaje As String, codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarDescuentoProductoCliente")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Removes every row for this client and product pair, whatever its CODEMPRESA.
            sql = "DELETE FROM DESCUENTOCLIENTEPRODUCTO WHERE CODCLIENTE = " & cliente & " and CODPRODUCTO = " & producto & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The audit text takes its discount from desporcentaje.
            auditoria.InsertarTabla("Descuento de Producto por Cliente", "Cliente =  " & descliente & " Producto = " & desproducto & " ", "Descuento = " & desporcentaje & " ", 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarDescuentoProductoCliente")
            Catch exR As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The returned table is this shared field, so a table from an earlier call is emptied
        ' and refilled here. If the query fails, the error is shown and it comes back empty.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Lists the client and product pairs for one company, with codigo matched against
        ' CODEMPRESA.
        sql = "SELECT CODCLIENTE, CODPRODUCTO FROM DESCUENTOCLIENTEPRODUCTO WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo


    End Function
    ''' <summary>
    ''' Fills the shared dtDescripcion with display data for one client and product pair, emptied
    ''' first like dtCodigo.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal cliente As Long, ByVal producto As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The inner joins drop the pair if its client, product or discount row is missing. Client
        ' apellido 'Perez   ' and nombre 'Ana ' become DESCLIENTE 'Perez Ana', and NUMPRODUCTO is
        ' the product's CODIGOBARRA.
        sql = " SELECT RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, RTRIM(C.APELLIDO)+ ' ' +  RTRIM(C.NOMBRE) AS DESCLIENTE, " & _
              " RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, DCP.CODDESCUENTO AS CODDESCUENTO, " & _
              "RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO,  D.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO " & _
              "FROM DESCUENTOCLIENTEPRODUCTO DCP  INNER JOIN CLIENTES C ON C.CODCLIENTE = DCP.CODCLIENTE " & _
              " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = DCP.CODPRODUCTO  INNER JOIN DESCUENTOPRODUCTO D ON D.CODDESCUENTO  = DCP.CODDESCUENTO " & _
              " WHERE DCP.CODCLIENTE = " & cliente & " AND DCP.CODPRODUCTO = " & producto & " "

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

End Class
