' Stores, changes, deletes and reads work orders, each a header row in OTCABECERA with labour
' lines in MANOOBRA. Each write opens the connection through ser, starts a named transaction and
' points the shared cmd at it. It then runs the header SQL with Parametros binding the text and
' date values, and lets InsertarManoObra reuse the same cmd for the lines. It commits, or rolls
' back and returns False on any exception, and closes the connection in Finally. Every method
' shares cmd, sqlc, myTrans, sql and da, so calls on one instance must not overlap.
Imports System.Data.SqlClient

Public Class OT

    Dim funcion As New Funcion.Funcion()
    Dim TalsaTra As New TalsaTra.TalsaTra()
    Dim ser As New BD.ABD()
    ''' <summary>
    ''' RecorrerCodigo clears and refills this one table, so callers get the same DataTable object
    ''' on every call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dt As New DataTable()
    ''' <summary>
    ''' Each method resets Connection, CommandText and Parameters on this single command before
    ''' using it.
    ''' </summary>
    Dim cmd As New SqlCommand()
    Dim sqlc As New SqlConnection()
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim costo_promedio As String

    ''' <summary>
    ''' Saves a work order and its labour lines (column Importe of manoObra, each pending with
    ''' ESTADO 0) in one transaction. CODOT is MAX + 1 over the whole table.
    ''' </summary>
    Public Function Insertar(ByVal Codempresa As Long, ByVal CodSucursal As Long, ByVal CodComprobante As Long, ByVal NumOt As String, ByVal CodCliente As Long, ByVal CodTecnico As Long, _
                             ByVal FechaMovimiento As String, ByVal FechaProceso As String, ByVal Observacion As String, ByVal Marca As String, ByVal Modelo As String, ByVal Esn As String, ByVal ManoObra As DataTable) As Boolean
        ser.Abrir(sqlc)
        ' The transaction is named so the Rollback in the Catch block can refer to it by that
        ' name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarOT")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            ' The new key is computed inside the same batch, and the final SELECT makes it the
            ' scalar result. For example, if the highest CODOT is 41 the order gets 42; an empty
            ' table gives 1.
            sql = "DECLARE @CODOT NUMERIC(18) SET @CODOT = (SELECT ISNULL(MAX(CODOT), 0) + 1 FROM OTCABECERA) " & _
                  "INSERT INTO OTCABECERA(CODOT, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, NUMOT, CODCLIENTE, CODTECNICO, FECHAMOVIMIENTO, FECHAPROCESO, OBSERVACION, MARCA, MODELO, ESN) " & _
                  "VALUES(@CODOT, " & Codempresa & ", " & CodSucursal & ", " & CodComprobante & ", @NUMOT, " & CodCliente & ", " & CodTecnico & ", @FECHAMOVIMIENTO, @FECHAPROCESO, @OBSERVACION, @MARCA, @MODELO, @ESN) " & _
                  "SELECT @CODOT AS CODOT "

            cmd.CommandText = sql
            Call Parametros(NumOt, FechaMovimiento, FechaProceso, Observacion, Marca, Modelo, Esn)

            ' ExecuteScalar runs the header batch and returns the new key. The lines are then
            ' written under that key in the same transaction, so a failing line also undoes the
            ' header.
            Call InsertarManoObra(CLng(cmd.ExecuteScalar()), ManoObra)

            Call myTrans.Commit()

            Return True

        Catch ex As Exception

            ' The exception is discarded; the caller learns only that the method returned False.
            Call myTrans.Rollback("InsertarOT")
            Return False

        Finally
            Call ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the header of a work order and replaces its pending labour lines; lines already
    ''' billed (ESTADO other than 0) stay.
    ''' </summary>
    Public Function Modificar(ByVal CodOt As Long, ByVal CodSucursal As Long, ByVal CodComprobante As Long, ByVal NumOt As String, ByVal CodCliente As Long, ByVal CodTecnico As Long, _
                              ByVal FechaMovimiento As String, ByVal FechaProceso As String, ByVal Observacion As String, ByVal Marca As String, ByVal Modelo As String, ByVal Esn As String, ByVal ManoObra As DataTable) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarOT")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The header update and the removal of pending lines run as one batch. An unknown
            ' CodOt updates nothing and raises no error, and the new lines are still inserted
            ' under it.
            sql = "UPDATE OTCABECERA SET CODSUCURSAL = " & CodSucursal & ", CODCOMPROBANTE = " & CodComprobante & ", NUMOT = @NUMOT, CODCLIENTE = " & CodCliente & ", " & _
                  "CODTECNICO = " & CodTecnico & ", FECHAMOVIMIENTO = @FECHAMOVIMIENTO, FECHAPROCESO = @FECHAPROCESO, OBSERVACION = @OBSERVACION, " & _
                  "MARCA = @MARCA, MODELO = @MODELO, ESN = @ESN WHERE CODOT = " & CodOt & " " & _
                  "DELETE FROM MANOOBRA WHERE CODOT = " & CodOt & " AND ESTADO = 0"

            cmd.CommandText = sql
            Call Parametros(NumOt, FechaMovimiento, FechaProceso, Observacion, Marca, Modelo, Esn)
            ' This must run before InsertarManoObra, which overwrites CommandText and clears the
            ' parameters.
            Call cmd.ExecuteNonQuery()

            Call InsertarManoObra(CodOt, ManoObra)

            Call myTrans.Commit()
            Return True
        Catch ex As Exception
            Call myTrans.Rollback("ModificarOT")
            Return False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal CodOt As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarOT")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The labour lines go before the header, in the same transaction.
            sql = "DELETE FROM MANOOBRA WHERE CODOT = " & CodOt & " " & _
                  "DELETE FROM OTCABECERA WHERE CODOT = " & CodOt & ""
            cmd.CommandText = sql
            ' Clears parameters left on the shared command by an earlier call.
            cmd.Parameters.Clear()
            Call cmd.ExecuteNonQuery()
            Call myTrans.Commit()
            Return True
        Catch ex As Exception
            Call myTrans.Rollback("EliminarOT")
            Return False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function RecorrerCodigo(ByVal Codempresa As Long) As DataTable
        ' Without this, repeated calls would append the same codes again.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            sql = "SELECT CODOT FROM OTCABECERA WHERE CODEMPRESA = " & Codempresa & " ORDER BY CODOT"
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            da = New SqlDataAdapter(cmd)
            ' Errors are swallowed, so on failure the table comes back empty or partly filled.
            Call da.Fill(dtCodigo)
        Catch ex As Exception

        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ' The header of one work order, as CargarOT loads it.
    Public Function RecorrerDescripcion(ByVal Codigo As Long, ByVal Codempresa As Long) As DataTable
        Return CargarOT(Codigo, Codempresa)
    End Function

    ' Null texts are sent as empty strings; empty dates as NULL.
    Private Sub Parametros(ByVal NumOt As String, ByVal FechaMovimiento As String, ByVal FechaProceso As String, ByVal Observacion As String, ByVal Marca As String, ByVal Modelo As String, ByVal Esn As String)
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@NUMOT", If(NumOt, ""))
        ' In VB a Nothing string equals "", so Nothing is also sent as NULL. Other dates go as
        ' text for SQL Server to convert.
        cmd.Parameters.AddWithValue("@FECHAMOVIMIENTO", If(FechaMovimiento = "", CObj(DBNull.Value), FechaMovimiento))
        cmd.Parameters.AddWithValue("@FECHAPROCESO", If(FechaProceso = "", CObj(DBNull.Value), FechaProceso))
        cmd.Parameters.AddWithValue("@OBSERVACION", If(Observacion, ""))
        cmd.Parameters.AddWithValue("@MARCA", If(Marca, ""))
        cmd.Parameters.AddWithValue("@MODELO", If(Modelo, ""))
        cmd.Parameters.AddWithValue("@ESN", If(Esn, ""))
    End Sub

    ' Amounts arrive as text with "." for thousands and "," for decimals.
    Private Sub InsertarManoObra(ByVal CodOt As Long, ByVal ManoObra As DataTable)
        For i As Integer = 0 To ManoObra.Rows.Count - 1
            ' A DBNull Importe cannot convert to String and throws, which rolls back the caller's
            ' whole transaction.
            Dim importe As String = ManoObra.Rows(i)("Importe")
            ' Dots must be removed before commas become dots. For example, "1.234,56" becomes
            ' "1234,56", then "1234.56"; the reverse order would strip the decimal point.
            importe = importe.Replace(".", "")
            importe = importe.Replace(",", ".")
            ' One INSERT runs per row, and an empty table inserts nothing. ESTADO 0 marks the line
            ' as pending, the state that Modificar deletes and ObtenerManoObra sums.
            sql = "INSERT INTO MANOOBRA(CODOT, IMPORTE, ESTADO) VALUES(" & CodOt & ", @IMPORTE, 0)"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IMPORTE", importe)
            Call cmd.ExecuteNonQuery()
        Next
        ' Keeps the last @IMPORTE from lingering on the shared command.
        cmd.Parameters.Clear()
    End Sub

    Public Function CargarOT(ByVal Codigo As Long, ByVal Codempresa As Long) As DataTable
        ' A fresh table each call, so tables returned earlier are not changed by later calls.
        dt = New DataTable
        ser.Abrir(sqlc)
        Try
            sql = ""
            ' The company and order filters sit in the last join's ON clause; with inner joins
            ' they filter like a WHERE. An order missing its voucher type, client, branch or
            ' technician row returns no rows. Style 103 formats dates as dd/mm/yyyy.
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
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODEMPRESA", Codempresa)
            cmd.Parameters.AddWithValue("@CODOT", Codigo)
            da = New SqlDataAdapter(cmd)
            Call da.Fill(dt)
        Catch ex As Exception

        Finally
            ' The connection is closed directly and then through ser.Cerrar.
            Call sqlc.Close()
            Call ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

    Public Function ObtenerManoObra(ByVal CodOt As Long) As SqlDataReader
        ser.Abrir(sqlc)
        Try
            sql = ""
            ' Only pending lines are summed. ISNULL turns the NULL sum of zero rows into 0, so the
            ' reader always yields one row when the query succeeds.
            sql = "SELECT ISNULL(SUM(IMPORTE),0) AS IMPORTE FROM MANOOBRA WHERE CODOT = @CODOT" & _
            "  AND ESTADO = 0 "
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODOT", CodOt)
            ' The connection is left open so the returned reader can still be read.
            dr = cmd.ExecuteReader()
        Catch ex As Exception

        End Try
        ' After an exception this returns whatever dr last held, which is Nothing on first use.
        Return dr
    End Function

End Class
