Imports System.Data.SqlClient

Partial Module Principal
    ' The report window last opened, its report, and the queries that give each report its rows.
    Public Ver As VerInformes
    Public reporte As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Public informe As New Informes
End Module

''' <summary>
''' The rows of the payroll screens' reports, for the company in EmpCodigo. Where a report takes
''' tipo and codEmpleado, tipo 1 keeps only that employee's rows and 0 gives every employee's.
''' </summary>
Public Class Informes
    Dim ser As New BD.ABD

    Public Function infDocumentos(ByVal tipo As Integer, ByVal codEmpleado As Long) As DataSet
        Return Consultar("SELECT RTRIM(E.NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(E.APELLIDO + ' ' + E.NOMBRE) AS EMPLEADO, " & _
                         "CONVERT(VARCHAR(10), D.FECHA, 103) AS FECHA, D.DESCRIPCION, D.IMAGEN " & _
                         "FROM DOCUMENTO D INNER JOIN EMPLEADO E ON E.CODEMPLEADO = D.CODEMPLEADO " & _
                         "WHERE D.CODEMPRESA = @EMPRESA AND (@TIPO = 0 OR D.CODEMPLEADO = @EMPLEADO) ORDER BY E.NUMEMPLEADO, D.CODIGO", tipo, codEmpleado)
    End Function

    Public Function infHorario(ByVal tipo As Integer, ByVal codEmpleado As Long) As DataSet
        Return Consultar("SELECT RTRIM(E.NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(E.APELLIDO + ' ' + E.NOMBRE) AS EMPLEADO, " & _
                         "CONVERT(VARCHAR(8), H.ENTRADA, 108) AS ENTRADA, CONVERT(VARCHAR(8), H.SALIDA, 108) AS SALIDA " & _
                         "FROM HORARIO H INNER JOIN EMPLEADO E ON E.CODEMPLEADO = H.CODEMPLEADO " & _
                         "WHERE H.CODEMPRESA = @EMPRESA AND (@TIPO = 0 OR H.CODEMPLEADO = @EMPLEADO) ORDER BY E.NUMEMPLEADO, H.CODIGO", tipo, codEmpleado)
    End Function

    Public Function infLegajo(ByVal tipo As Integer, ByVal codEmpleado As Long) As DataSet
        Return Consultar("SELECT RTRIM(E.NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(E.APELLIDO + ' ' + E.NOMBRE) AS EMPLEADO, " & _
                         "CONVERT(VARCHAR(10), L.FECHA, 103) AS FECHA, L.OBSERVACION " & _
                         "FROM LEGAJO L INNER JOIN EMPLEADO E ON E.CODEMPLEADO = L.CODEMPLEADO " & _
                         "WHERE L.CODEMPRESA = @EMPRESA AND (@TIPO = 0 OR L.CODEMPLEADO = @EMPLEADO) ORDER BY E.NUMEMPLEADO, L.CODIGO", tipo, codEmpleado)
    End Function

    Public Function infDiasHabiles() As DataSet
        Return Consultar("SELECT ANUAL, MES, CODDIAS AS DIAS FROM DIASHABILESPORMES WHERE CODEMPRESA = @EMPRESA ORDER BY ANUAL, MES", 0, 0)
    End Function

    Public Function infEscalaVacaciones() As DataSet
        Return Consultar("SELECT DESDE, HASTA, CANTIDADDIAS FROM ESCALAVACACIONES WHERE CODEMPRESA = @EMPRESA ORDER BY DESDE", 0, 0)
    End Function

    Public Function infSalarioMinimo() As DataSet
        Return Consultar("SELECT CONVERT(VARCHAR(10), S.FECHADESDE, 103) AS FECHADESDE, CONVERT(VARCHAR(10), S.FECHAHASTA, 103) AS FECHAHASTA, " & _
                         "RTRIM(M.DESMONEDA) AS MONEDA, S.IMPORTE FROM SALARIOSMINIMOS S INNER JOIN MONEDA M ON M.CODMONEDA = S.CODMONEDA " & _
                         "WHERE S.CODEMPRESA = @EMPRESA ORDER BY S.FECHADESDE", 0, 0)
    End Function

    Public Function infEmpleado() As DataSet
        Return Consultar("SELECT RTRIM(E.NUMEMPLEADO) AS NUMEMPLEADO, LTRIM(E.APELLIDO + ' ' + E.NOMBRE) AS EMPLEADO, E.DOCUMENTOIDENTIDAD AS DNI, " & _
                         "CONVERT(VARCHAR(10), E.FECHANACIMIENTO, 103) AS FECHANACIMIENTO, CONVERT(VARCHAR(10), E.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
                         "C.DESCARGO AS CARGO, E.CANTIDADHIJOS FROM EMPLEADO E LEFT OUTER JOIN CARGO C ON C.CODCARGO = E.CODCARGO " & _
                         "WHERE E.CODEMPRESA = @EMPRESA ORDER BY E.NUMEMPLEADO", 0, 0)
    End Function

    ' The rates of the company's currencies from desde to hasta, by date and currency.
    Public Function infRangoMonedaCotizacion(ByVal desde As Date, ByVal hasta As Date) As DataSet
        Dim cn As SqlConnection = Nothing
        Dim ds As New DataSet
        ser.Abrir(cn)
        Try
            Dim da As New SqlDataAdapter("SELECT CONVERT(VARCHAR(10), C.FECHAMOVIMIENTO, 103) AS FECHA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
                                         "C.FACTORCOBRO AS COMPRA, C.FACTORVENTA AS VENTA FROM COTIZACION C INNER JOIN MONEDA M ON M.CODMONEDA = C.CODMONEDA " & _
                                         "WHERE M.CODEMPRESA = @EMPRESA AND C.FECHAMOVIMIENTO BETWEEN @DESDE AND @HASTA ORDER BY C.FECHAMOVIMIENTO, M.NUMMONEDA", cn)
            da.SelectCommand.Parameters.AddWithValue("@EMPRESA", EmpCodigo)
            da.SelectCommand.Parameters.AddWithValue("@DESDE", desde.Date)
            da.SelectCommand.Parameters.AddWithValue("@HASTA", hasta.Date)
            da.Fill(ds)
        Finally
            ser.Cerrar(cn)
        End Try
        Return ds
    End Function

    Private Function Consultar(ByVal sql As String, ByVal tipo As Integer, ByVal codEmpleado As Long) As DataSet
        Dim cn As SqlConnection = Nothing
        Dim ds As New DataSet
        ser.Abrir(cn)
        Try
            Dim da As New SqlDataAdapter(sql, cn)
            da.SelectCommand.Parameters.AddWithValue("@EMPRESA", EmpCodigo)
            da.SelectCommand.Parameters.AddWithValue("@TIPO", tipo)
            da.SelectCommand.Parameters.AddWithValue("@EMPLEADO", codEmpleado)
            da.Fill(ds)
        Finally
            ser.Cerrar(cn)
        End Try
        Return ds
    End Function
End Class
