' Records the closing of a cash register and answers two related queries. RealizarCierre runs one
' transaction that inserts a CAJACIERRE header, then one CAJASALDO row per row of dtSaldo, then
' carry-forward rows for currencies that are missing from dtSaldo. VerificarCierre compares a
' given date with the latest closing date of a register. RecorrerCotizacion returns an open reader
' over the most recent exchange rates. sql, cnn, dr and the text fields are class-level and are
' reused by every call, so calls on one instance must not overlap.
Imports System.Data.SqlClient

Public Class CierreCaja
    Dim ser As New BD.ABD
    Dim max As New Funcion.Funcion
    Private sql As String
    Dim myTrans As SqlTransaction
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection
    Dim strFecha As String
    ''' <summary>
    ''' The Replace steps below assume this culture writes "," as the decimal separator.
    ''' </summary>
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    Dim b As Date
    Dim cotizacion1 As String
    Dim cotizacion2 As String
    Dim importe As String
    Dim i As Integer
    Function RealizarCierre(ByVal numCaja As Long, ByVal codCobrador As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
                            ByVal fechaCierre As String, ByVal dtSaldo As DataTable) As Boolean
        Dim cmd As New SqlCommand

        Dim codigo As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        ' The result becomes the new closing number; 0 is taken to mean no earlier closing, and
        ' numbering then starts at 1.
        codigo = max.MaximoMas1("NUMCIERRE", "CAJACIERRE", cnn)
        If codigo = 0 Then
            codigo = 1
        End If
        ' The transaction is named so that Rollback can name it too; every command below reuses
        ' cmd, so all of them run inside it.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "CierreCaja")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try

            sql = ""
            ' The opening date is the FECCIERRE of the highest-numbered closing for this register
            ' and company. On the first closing it is NULL, and ISNULL falls back to the closing
            ' date itself.
            sql = "DECLARE @ULTIMAFECHA AS DATETIME " & _
                  "SET @ULTIMAFECHA = (SELECT CONVERT(VARCHAR(10), CC.FECCIERRE, 103) FROM CAJACIERRE CC WHERE CC.NUMCIERRE = " & _
                  "(SELECT MAX(CCI.NUMCIERRE) FROM CAJACIERRE CCI WHERE CCI.NUMCAJA = " & numCaja & " AND CCI.CODEMPRESA = " & codEmpresa & "))" & _
                  "INSERT INTO CAJACIERRE(NUMCIERRE, NUMCAJA, CODUSUARIO, CODEMPRESA, CODCOBRADOR, FECAPERTURA, FECCIERRE, FECGRA) VALUES(" & _
                  codigo & ", " & numCaja & ", " & codUsuario & ", " & codEmpresa & ", " & codCobrador & ", ISNULL(@ULTIMAFECHA, @FECHACIERRE" & _
                  "), @FECHACIERRE, GETDATE()) "

            cmd.CommandText = sql
            ' A Nothing date is sent as an empty string.
            cmd.Parameters.AddWithValue("@FECHACIERRE", If(fechaCierre, ""))
            cmd.ExecuteNonQuery()


            For i = 0 To dtSaldo.Rows.Count - 1
                cotizacion1 = dtSaldo.Rows(i)("Cotizacion1")
                ' Dots are stripped before commas become dots, so "1.234,50" turns into "1234.50";
                ' in the reverse order the new decimal point would be removed as well.
                cotizacion1 = cotizacion1.Replace(".", "")
                cotizacion1 = cotizacion1.Replace(",", ".")
                cotizacion2 = dtSaldo.Rows(i)("Cotizacion2")
                cotizacion2 = cotizacion2.Replace(".", "")
                cotizacion2 = cotizacion2.Replace(",", ".")
                importe = dtSaldo.Rows(i)("Importe")
                importe = importe.Replace(".", "")
                importe = importe.Replace(",", ".")
                sql = ""
                ' The opening balance is the SALDOCIERRE for the same currency in the previous
                ' closing, meaning the highest NUMCIERRE below codigo for this register, or 0 when
                ' there is none.
                sql = "DECLARE @SALDOINICIAL NUMERIC(18,5) " & _
                      "SET @SALDOINICIAL = ISNULL((SELECT CS.SALDOCIERRE  AS SALDOINICIAL FROM CAJACIERRE C, CAJASALDO CS " & _
                      "WHERE C.NUMCIERRE = CS.NUMCIERRE AND C.CODEMPRESA = " & codEmpresa & " " & _
                      "AND C.NUMCIERRE = (SELECT MAX(CCI.NUMCIERRE) FROM CAJACIERRE CCI WHERE CCI.NUMCAJA = " & numCaja & " AND CCI.CODEMPRESA = " & codEmpresa & " AND CCI.NUMCIERRE < " & codigo & ") " & _
                      "AND CS.CODMONEDA = @CODMONEDA ), 0) " & _
                      "INSERT INTO CAJASALDO(NUMCIERRE,CODMONEDA, COTIZACION1, COTIZACION2, " & _
                      "SALDOINICIAL, SALDOCIERRE) " & _
                      "VALUES(" & codigo & ", @CODMONEDA, @COTIZACION1, @COTIZACION2, " & _
                      "@SALDOINICIAL, @IMPORTE) "

                cmd.CommandText = sql
                ' Clearing drops @FECHACIERRE and the previous row's parameters; otherwise the
                ' same names would be added twice.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODMONEDA", dtSaldo.Rows(i)("CodMoneda"))
                cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
                cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
                cmd.Parameters.AddWithValue("@IMPORTE", importe)
                cmd.ExecuteNonQuery()
            Next


            sql = ""
            ' This selects currencies with a non-zero balance in the previous closing that dtSaldo
            ' did not supply. It must run after the loop, because NOT IN checks the rows just
            ' inserted under codigo.
            sql = "SELECT CS.CODMONEDA, CS.COTIZACION1, CS.COTIZACION2, CS.SALDOCIERRE  AS SALDOINICIAL " & _
                  "FROM CAJACIERRE C, CAJASALDO CS " & _
                  "WHERE(C.NUMCIERRE = CS.NUMCIERRE) AND C.CODEMPRESA = " & codEmpresa & " " & _
                  "AND C.NUMCIERRE = (SELECT MAX(CCI.NUMCIERRE) FROM CAJACIERRE CCI WHERE CCI.NUMCAJA = " & numCaja & " AND CCI.CODEMPRESA = " & codEmpresa & " AND CCI.NUMCIERRE < " & codigo & ") " & _
                  "AND CS.CODMONEDA NOT IN(SELECT CODMONEDA FROM CAJASALDO WHERE NUMCIERRE = " & codigo & ") " & _
                  "AND CS.SALDOCIERRE <> 0 "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            dr = cmd.ExecuteReader
            Try

                sql = ""

                ' The inserts are collected into one batch rather than executed here, because the
                ' open reader keeps the connection busy until it is closed. Example: a previous
                ' balance of 1500.5 formats as "1500,5", becomes "1500.5", and is inserted as the
                ' opening balance with a closing balance of 0.
                Do Until dr.Read = False
                    cotizacion1 = CDec(dr("COTIZACION1")).ToString(formato)
                    cotizacion1 = cotizacion1.Replace(".", "")
                    cotizacion1 = cotizacion1.Replace(",", ".")
                    cotizacion2 = CDec(dr("COTIZACION2")).ToString(formato)
                    cotizacion2 = cotizacion2.Replace(".", "")
                    cotizacion2 = cotizacion2.Replace(",", ".")
                    importe = CDec(dr("SALDOINICIAL")).ToString(formato)
                    importe = importe.Replace(".", "")
                    importe = importe.Replace(",", ".")

                    sql = sql & "INSERT INTO CAJASALDO(NUMCIERRE,CODMONEDA, COTIZACION1, COTIZACION2, " & _
                         "SALDOINICIAL, SALDOCIERRE) " & _
                         "VALUES(" & codigo & ", " & dr("CODMONEDA") & ", " & cotizacion1 & ", " & cotizacion2 & ", " & _
                         "" & importe & ", 0) " & _
                         vbCrLf
                Loop
            Catch ex As Exception
                Throw
            Finally
                dr.Close()
            End Try

            ' An empty batch means no currency needed carrying forward.
            If sql <> "" Then
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' If the rollback itself fails while the transaction still has a connection, the
            ' method returns False without showing the message.
            Try
                myTrans.Rollback("CierreCaja")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.Message)
            Return False
        Finally
            ' The connection is released on every path, including the early Return inside the
            ' Catch.
            ser.Cerrar(cnn)
        End Try
    End Function

    Function VerificarCierre(ByVal numCaja As Long, ByVal codEmpresa As Long, ByVal fechaCierre As String, ByVal forma As String) As Boolean
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim operadores() As String = {"=", "<", ">", "<=", ">=", "<>", "!=", "!<", "!>"}
        ' forma is placed straight into the query text, so only these comparison operators are
        ' accepted; anything else, or Nothing, returns False.
        If forma Is Nothing OrElse Array.IndexOf(operadores, Trim(forma)) < 0 Then
            Return False
        End If
        sql = ""
        ' A row comes back only when the given date compares with the register's latest FECCIERRE
        ' as forma says; for example, "<=" tests whether the date is not later than the last
        ' closing. With no closings, MAX is NULL, no row matches and the result is False.
        sql = "SELECT C.NUMCIERRE FROM CAJACIERRE C WHERE C.NUMCAJA = " & numCaja & " AND C.CODEMPRESA = " & codEmpresa & _
              " AND ( CAST(@FECHACIERRE AS DATETIME) " & Trim(forma) & " (SELECT MAX(CC.FECCIERRE) FROM CAJACIERRE CC " & _
              " WHERE CC.NUMCAJA = " & numCaja & " AND CC.CODEMPRESA = " & codEmpresa & " )) "

        Try
            cnn = New SqlConnection
            cnn = ser.Abrir
            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@FECHACIERRE", If(fechaCierre, ""))
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' The reader is returned open, and the connection closes when the caller closes it. On failure
    ''' a message is shown and the function returns Nothing.
    ''' </summary>
    Function RecorrerCotizacion(ByVal codigo_empresa As Integer) As SqlDataReader
        Dim cmd As New SqlCommand
        sql = ""
        ' Each currency of the company is paired with its rate row at the latest FECHAMOVIMIENTO;
        ' missing factors become 0 and the date is dd/mm/yyyy text.
        sql = "SELECT RTRIM(M.DESMONEDA) AS DESMONEDA, ISNULL(C.FACTORCOBRO, 0) AS FACTORCOBRO, ISNULL(C.FACTORVENTA, 0) AS FACTORVENTA, " & _
                 "ISNULL(CONVERT(VARCHAR(10), C.FECHAMOVIMIENTO, 103), '') AS FECHA " & _
                 "FROM MONEDA M, COTIZACION C " & _
                 "WHERE(M.CODMONEDA = C.CODMONEDA) " & _
                 "AND M.CODEMPRESA = " & codigo_empresa & " " & _
                 "AND C.FECHAMOVIMIENTO = (SELECT MAX(CO.FECHAMOVIMIENTO) FROM COTIZACION CO WHERE CO.CODMONEDA = M.CODMONEDA)"
        Try
            cnn = New SqlConnection
            cnn = ser.Abrir
            cmd.Connection = cnn
            cmd.CommandText = sql
            Dim dr As SqlDataReader
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
        End Try
    End Function
End Class
