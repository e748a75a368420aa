Imports System.Data.SqlClient

Public Class OT

    Dim funcion As New Funcion.Funcion()
    Dim TalsaTra As New TalsaTra.TalsaTra()
    Dim ser As New BD.ABD()
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dt As New DataTable()
    Dim cmd As New SqlCommand()
    Dim sqlc As New SqlConnection()
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim costo_promedio As String

    Public Function Insertar() As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarOT")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try



            sql = ""
            sql = ""

            cmd.CommandText = sql

            Call cmd.ExecuteNonQuery()

            Call myTrans.Commit()

            Return True

        Catch ex As Exception

            Call myTrans.Rollback("InsertarOT")
            Return False

        End Try

    End Function

    Public Function Modificar() As Boolean

    End Function

    Public Function Eliminar() As Boolean

    End Function

    Public Function RecorrerCodigo() As DataTable
    End Function

    Public Function RecorrerDescripcion() As DataTable
    End Function

    Public Function CargarOT(ByVal Codigo As Long, ByVal Codempresa As Long) As DataTable
        ' A fresh table per call keeps rows from an earlier load from piling up.
        dt = New DataTable
        ser.Abrir(sqlc)
        Try
            sql = ""
            ' Inner joins mean an order missing its voucher type, client, branch or technician
            ' returns no row. Style 103 gives dates as dd/mm/yyyy text.
            sql = " SELECT OT.CODOT, " & _
                  " OT.CODCOMPROBANTE AS CODCOMPROBANTE, " & _
                  " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
                  " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
                  " OT.CODCLIENTE AS CODCLIENTE, " & _
                  " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " & _
                  " RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " & _
                  " OT.CODSUCURSAL AS CODSUCURSAL, " & _
                  " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
                  " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                  " OT.CODTECNICO AS CODTECNICO, " & _
                  " RTRIM(T.NUMTECNICO) AS NUMTECNICO, " & _
                  " RTRIM(T.DESTECNICO) AS DESTECNICO, " & _
                  " OT.NUMOT AS NUMOT, " & _
                  " CONVERT(VARCHAR(10),OT.FECHAMOVIMIENTO,103) AS FECHAMOVIMIENTO, " & _
                  " CONVERT(VARCHAR(10),OT.FECHAPROCESO,103) AS FECHAPROCESO, " & _
                  " RTRIM(OT.OBSERVACION) AS OBSERVACION, " & _
                  " OT.MARCA AS MARCA, " & _
                  " OT.MODELO AS MODELO, " & _
                  " OT.ESN AS ESN " & _
                  " FROM OTCABECERA OT INNER JOIN TIPOCOMPROBANTE TC ON OT.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                  " INNER JOIN CLIENTES CL ON OT.CODCLIENTE = CL.CODCLIENTE " & _
                  " INNER JOIN SUCURSAL S ON OT.CODSUCURSAL = S.CODSUCURSAL " & _
                  " INNER JOIN OTTECNICO T ON OT.CODTECNICO = T.CODTECNICO " & _
                  " AND OT.CODEMPRESA = @CODEMPRESA " & _
                  " AND OT.CODOT  = @CODOT "
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' cmd is a field shared by every method, so parameters left from an earlier call
            ' must be cleared before these names are added again.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODEMPRESA", Codempresa)
            cmd.Parameters.AddWithValue("@CODOT", Codigo)
            da = New SqlDataAdapter(cmd)
            Call da.Fill(dt)
        Catch ex As Exception

        Finally
            Call sqlc.Close()
            Call ser.Cerrar(sqlc)
        End Try
        ' When the query fails, the error is swallowed and an empty table comes back.
        Return dt
    End Function

    ''' <summary>
    ''' The reader is returned still open on the shared connection, so nothing here closes that
    ''' connection. The caller owns the reader and must close it. If the query fails, the error
    ''' is swallowed and the reader from an earlier call, or Nothing, is returned.
    ''' </summary>
    Public Function ObtenerManoObra(ByVal CodOt As Long) As SqlDataReader
        ser.Abrir(sqlc)
        Try
            sql = ""
            ' ISNULL turns an empty sum into 0, so an order with no pending rows reads 0
            ' rather than NULL. Only rows with ESTADO = 0 count: amounts 100 and 50 at state 0
            ' plus 30 at state 1 give 150.
            sql = "SELECT ISNULL(SUM(IMPORTE),0) AS IMPORTE FROM MANOOBRA WHERE CODOT = @CODOT" & _
            "  AND ESTADO = 0 "
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODOT", CodOt)
            dr = cmd.ExecuteReader()
        Catch ex As Exception

        End Try
        Return dr
    End Function

End Class
