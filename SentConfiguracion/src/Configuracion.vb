Imports BD
Imports Funcion


Public Class Configuracion

#Region "Atributos"

    Dim ser As New BD.ABD()
    Dim max As New Funcion.Funcion()

    Dim sql As String
    Dim cmd As SqlClient.SqlCommand
    Dim ds As DataSet
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    Dim cnn As SqlClient.SqlConnection

    Private codPlanes As Long

    Dim strFecha As String
    Dim formato As New Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    Dim b As Date
#End Region

#Region "Metodos"


    Public Function Insertar(ByVal codConfiguracion As Long, ByVal codigo_usuario As Integer, ByVal codigo_empresa As Long, ByVal canDecimalesImporte As String, ByVal canDecimalesCantidad As String, ByVal Moneda1 As String, ByVal Moneda2 As String, ByVal Producto1 As String, ByVal Producto2 As String, ByVal Producto3 As String, ByVal Producto4 As String, ByVal Producto5 As String, ByVal CalcIva As String, ByVal CalcDesc As String, ByVal PorcenDesc As String, ByVal ConCostopp As String, ByVal Costuc As String, ByVal Color1 As String, ByVal Color2 As String, ByVal Color3 As String, ByVal Color4 As String, ByVal Color5 As String, ByVal Color6 As String, ByVal Color7 As String, ByVal Color8 As String, ByVal Color9 As String, ByVal Color10 As String, ByVal Tamano1 As String, ByVal Tamano2 As String, ByVal Tamano3 As String, ByVal Tamano4 As String, ByVal Tamano5 As String, ByVal Tamano6 As String, ByVal FormatoFecha As String, ByVal ConCompras As String, ByVal ConVentas As String, ByVal ConCaja As String, ByVal ConCobros As String, ByVal ConPagos As String, ByVal ConBancos As String, ByVal ConDevo As String, ByVal ConTransfer As String, ByVal ConAjuste As String, ByVal ConTarje As String, ByVal ConDebito As String, ByVal ConCredito As String, ByVal ConRetenPro As String, ByVal ConRetenCli As String, ByVal CueDifCamPago As String, ByVal CueDifCamCobro As String) As Long
        cnn = New SqlClient.SqlConnection

        '>Para almacenar la fecha
        cnn = ser.Abrir()
        Try
            codConfiguracion = max.MaximoMas1("CODCONFIGURACION", "CONFIGURACION", cnn)
            If codConfiguracion = 0 Then codConfiguracion = 1

            b = Now
            strFecha = b.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

            '>Para Columna CANDECIMALESIMPORTE de la tabla.
            If Val(canDecimalesImporte) = 0 Then
                canDecimalesImporte = "NULL"
            Else
            End If

            '>Para Columna CANDECIMALESCANTIDAD de la tabla.
            If Val(canDecimalesCantidad) = 0 Then
                canDecimalesCantidad = "NULL"
            Else
            End If

            '>Para Columna MONEDA1 de la tabla.
            If Val(Moneda1) = 0 Then
                Moneda1 = "NULL"
            Else
            End If
            '>Para Columna MONEDA2 de la tabla.
            If Val(Moneda2) = 0 Then
                Moneda2 = "NULL"
            Else
            End If

            '>Para Producto1
            If Producto1 = "" Then
                Producto1 = "NULL"
            Else
                Producto1 = "'" & Producto1.Replace("'", "''") & "'"
            End If

            '>Para Producto2
            If Producto2 = "" Then
                Producto2 = "NULL"
            Else
                Producto2 = "'" & Producto2.Replace("'", "''") & "'"
            End If

            '>Para Producto3
            If Producto3 = "" Then
                Producto3 = "NULL"
            Else
                Producto3 = "'" & Producto3.Replace("'", "''") & "'"
            End If

            '>Para Producto4
            If Producto4 = "" Then
                Producto4 = "NULL"
            Else
                Producto4 = "'" & Producto4.Replace("'", "''") & "'"
            End If


            '>Para Producto5
            If Producto5 = "" Then
                Producto5 = "NULL"
            Else
                Producto5 = "'" & Producto5.Replace("'", "''") & "'"
            End If

            '>Para Columna CALCIVA de la tabla.
            If Val(CalcIva) = 0 Then
                CalcIva = "NULL"
            Else
            End If


            '>Para Columna CALCDESC de la tabla.
            If Val(CalcDesc) = 0 Then
                CalcDesc = "NULL"
            Else
            End If


            '>Para Columna PORCENDESC de la tabla.
            If Val(PorcenDesc) = 0 Then
                PorcenDesc = "NULL"
            Else
            End If


            '>Para Columna COSTOPP de la tabla.
            If Val(ConCostopp) = 0 Then
                ConCostopp = "NULL"
            Else
            End If


            '>Para Columna COSTOUC de la tabla.
            If Val(Costuc) = 0 Then
                Costuc = "NULL"
            Else
            End If


            '>Para COLOR1
            If Color1 = "" Then
                Color1 = "NULL"
            Else
                Color1 = "'" & Color1.Replace("'", "''") & "'"
            End If

            '>Para COLOR2
            If Color2 = "" Then
                Color2 = "NULL"
            Else
                Color2 = "'" & Color2.Replace("'", "''") & "'"
            End If

            '>Para COLOR3
            If Color3 = "" Then
                Color3 = "NULL"
            Else
                Color3 = "'" & Color3.Replace("'", "''") & "'"
            End If

            '>Para COLOR4
            If Color4 = "" Then
                Color4 = "NULL"
            Else
                Color4 = "'" & Color4.Replace("'", "''") & "'"
            End If


            '>Para COLOR5
            If Color5 = "" Then
                Color5 = "NULL"
            Else
                Color5 = "'" & Color5.Replace("'", "''") & "'"
            End If

            '>Para COLOR6
            If Color6 = "" Then
                Color6 = "NULL"
            Else
                Color6 = "'" & Color6.Replace("'", "''") & "'"
            End If

            '>Para COLOR7
            If Color7 = "" Then
                Color7 = "NULL"
            Else
                Color7 = "'" & Color7.Replace("'", "''") & "'"
            End If

            '>Para COLOR8
            If Color8 = "" Then
                Color8 = "NULL"
            Else
                Color8 = "'" & Color8.Replace("'", "''") & "'"
            End If


            '>Para COLOR9
            If Color9 = "" Then
                Color9 = "NULL"
            Else
                Color9 = "'" & Color9.Replace("'", "''") & "'"
            End If

            '>Para COLOR10
            If Color10 = "" Then
                Color10 = "NULL"
            Else
                Color10 = "'" & Color10.Replace("'", "''") & "'"
            End If

            '>Para Columna TAMANO1 de la tabla.
            If Val(Tamano1) = 0 Then
                Tamano1 = "NULL"
            Else
            End If

            '>Para Columna TAMANO2 de la tabla.
            If Val(Tamano2) = 0 Then
                Tamano2 = "NULL"
            Else
            End If

            '>Para Columna TAMANO3 de la tabla.
            If Val(Tamano3) = 0 Then
                Tamano3 = "NULL"
            Else
            End If

            '>Para Columna TAMANO4 de la tabla.
            If Val(Tamano4) = 0 Then
                Tamano4 = "NULL"
            Else
            End If

            '>Para Columna TAMANO5 de la tabla.
            If Val(Tamano5) = 0 Then
                Tamano5 = "NULL"
            Else
            End If

            '>Para Columna TAMANO6 de la tabla.
            If Val(Tamano6) = 0 Then
                Tamano6 = "NULL"
            Else
            End If

            '>Para FormatoFecha
            If FormatoFecha = "" Then
                FormatoFecha = "NULL"
            Else
                FormatoFecha = "'" & FormatoFecha.Replace("'", "''") & "'"
            End If

            '>Para Columna CONCOMPRAS de la tabla
            If Val(ConCompras) = 0 Then
                ConCompras = "NULL"
            Else
            End If

            '>Para Columna CONVENTAS de la tabla
            If Val(ConVentas) = 0 Then
                ConVentas = "NULL"
            Else
            End If

            '>Para Columna CONCAJA de la tabla.
            If Val(ConCaja) = 0 Then
                ConCaja = "NULL"
            Else
            End If

            '>Para Columna CONCOBROS de la tabla.
            If Val(ConCobros) = 0 Then
                ConCobros = "NULL"
            Else
            End If

            '>Para Columna CONPAGOS de la tabla.
            If Val(ConPagos) = 0 Then
                ConPagos = "NULL"
            Else
            End If

            '>Para Columna CONBANCOS de la tabla.
            If Val(ConBancos) = 0 Then
                ConBancos = "NULL"
            Else
            End If

            '>Para Columna CONDEVO de la tabla.
            If Val(ConDevo) = 0 Then
                ConDevo = "NULL"
            Else
            End If

            '>Para Columna CONTRANSFER de la tabla.
            If Val(ConTransfer) = 0 Then
                ConTransfer = "NULL"
            Else
            End If

            '>Para Columna CONAJUSTE de la tabla.
            If Val(ConAjuste) = 0 Then
                ConAjuste = "NULL"
            Else
            End If

            '>Para Columna CONTARJE de la tabla.
            If Val(ConTarje) = 0 Then
                ConTarje = "NULL"
            Else
            End If

            '>Para Columna CONNDEBITO de la tabla.
            If Val(ConDebito) = 0 Then
                ConDebito = "NULL"
            Else
            End If


            '>Para Columna CONNCREDITO de la tabla.
            If Val(ConCredito) = 0 Then
                ConCredito = "NULL"
            Else
            End If

            '>Para Columna CONRETENPRO de la tabla.
            If Val(ConRetenPro) = 0 Then
                ConRetenPro = "NULL"
            Else
            End If


            '>Para Columna CONRETENCLI de la tabla.
            If Val(ConRetenCli) = 0 Then
                ConRetenCli = "NULL"
            Else
            End If

            '>Para Columna CUEDIFCAMPAGO de la tabla.
            If Val(CueDifCamPago) = 0 Then
                CueDifCamPago = "NULL"
            Else
            End If

            '>Para Columna CUEDIFCAMCOBRO de la tabla.
            If Val(CueDifCamCobro) = 0 Then
                CueDifCamCobro = "NULL"
            Else
            End If

            sql = ""
            sql = "INSERT INTO CONFIGURACION" & _
            "(CODCONFIGURACION, CODUSUARIO, CODEMPRESA, CANDECIMALESIMPORTE, " & _
            "CANDECIMALESCANTIDAD, MONEDA1, MONEDA2, PRODUCTO1, PRODUCTO2, PRODUCTO3, " & _
            "PRODUCTO4, PRODUCTO5, CALCIVA, CALCDESC, PORCENDESC, COSTOPP, COSTOUC, " & _
            "COLOR1, COLOR2, COLOR3, COLOR4, COLOR5, COLOR6, COLOR7, COLOR8, COLOR9, COLOR10, " & _
            "TAMANO1, TAMANO2, TAMANO3, TAMANO4, TAMANO5, TAMANO6, FORMATOFECHA, FECGRA, " & _
            "CONCOMPRAS, CONVENTAS, " & _
            "CONCAJA, CONCOBROS, CONPAGOS, CONBANCOS, CONDEVO, CONTRANSFER, " & _
            "CONAJUSTE, CONTARJE, CONNDEBITO, CONNCREDITO, CONRETENPRO, CONRETENCLI, CUEDIFCAMPAGO, CUEDIFCAMCOBRO) " & _
            "VALUES (" & codConfiguracion & _
            ", " & codigo_usuario & ", " & codigo_empresa & _
            ", " & LiteralNumerico(canDecimalesImporte) & ", " & LiteralNumerico(canDecimalesCantidad) & ", " & LiteralNumerico(Moneda1) & ", " & LiteralNumerico(Moneda2) & ", " & _
            Producto1 & ", " & Producto2 & "," & Producto3 & ", " & Producto4 & ", " & Producto5 & "," & LiteralNumerico(CalcIva) & ", " & _
            LiteralNumerico(CalcDesc) & ", " & LiteralNumerico(PorcenDesc) & ", " & LiteralNumerico(ConCostopp) & ", " & LiteralNumerico(Costuc) & ", " & Color1 & ", " & Color2 & ", " & _
            Color3 & ", " & Color4 & ", " & Color5 & ", " & Color6 & ", " & Color7 & ", " & Color8 & ", " & _
            Color9 & ", " & Color10 & ", " & LiteralNumerico(Tamano1) & ", " & LiteralNumerico(Tamano2) & ", " & LiteralNumerico(Tamano3) & ", " & LiteralNumerico(Tamano4) & ", " & _
            LiteralNumerico(Tamano5) & ", " & LiteralNumerico(Tamano6) & ", " & FormatoFecha & ",'" & strFecha & "', " & LiteralNumerico(ConCompras) & ", " & LiteralNumerico(ConVentas) & ", " & _
            LiteralNumerico(ConCaja) & ", " & LiteralNumerico(ConCobros) & ", " & LiteralNumerico(ConPagos) & ", " & LiteralNumerico(ConBancos) & ", " & _
            LiteralNumerico(ConDevo) & ", " & LiteralNumerico(ConTransfer) & ", " & LiteralNumerico(ConAjuste) & ", " & LiteralNumerico(ConTarje) & ", " & LiteralNumerico(ConDebito) & ", " & LiteralNumerico(ConCredito) & ", " & _
            LiteralNumerico(ConRetenPro) & ", " & LiteralNumerico(ConRetenCli) & ", " & LiteralNumerico(CueDifCamPago) & ", " & LiteralNumerico(CueDifCamCobro) & ")"

            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return 0
        Finally
            cnn.Close()
        End Try

        Return codConfiguracion

    End Function


    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String) As Boolean

        cnn = ser.Abrir()
        sql = ""
        Try
            sql = "DELETE FROM CONFIGURACION WHERE CODCONFIGURACION = @CodConfiguracion"
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CodConfiguracion", valor_de_la_clave_primaria.Trim())
            cmd.ExecuteNonQuery()
        Catch
            Return False
        Finally
            cnn.Close()
        End Try

        Return True

    End Function


    Public Function Modificar(ByVal codConfiguracion As Long, ByVal codigo_usuario As Integer, _
    ByVal codigo_empresa As Long, ByVal canDecimalesImporte As String, ByVal canDecimalesCantidad As String, _
    ByVal Moneda1 As String, ByVal Moneda2 As String, ByVal Producto1 As String, ByVal Producto2 As String, _
    ByVal Producto3 As String, ByVal Producto4 As String, ByVal Producto5 As String, ByVal CalcIva As String, _
    ByVal CalcDesc As String, ByVal PorcenDesc As String, ByVal ConCostopp As String, ByVal Costuc As String, _
    ByVal Color1 As String, ByVal Color2 As String, ByVal Color3 As String, ByVal Color4 As String, _
    ByVal Color5 As String, ByVal Color6 As String, ByVal Color7 As String, ByVal Color8 As String, _
    ByVal Color9 As String, ByVal Color10 As String, ByVal Tamano1 As String, ByVal Tamano2 As String, _
    ByVal Tamano3 As String, ByVal Tamano4 As String, ByVal Tamano5 As String, ByVal Tamano6 As String, _
    ByVal FormatoFecha As String, ByVal ConCompras As String, ByVal ConVentas As String, ByVal ConCaja As String, _
    ByVal ConCobros As String, ByVal ConPagos As String, ByVal ConBancos As String, ByVal ConDevo As String, _
    ByVal ConTransfer As String, ByVal ConAjuste As String, ByVal ConTarje As String, ByVal ConDebito As String, _
    ByVal ConCredito As String, ByVal ConRetenPro As String, ByVal ConRetenCli As String, _
    ByVal CueDifCamPago As String, ByVal CueDifCamCobro As String) As Boolean

        cnn = New SqlClient.SqlConnection

        '>Para almacenar la fecha
        cnn = ser.Abrir()
        b = Now
        strFecha = b.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

        Try

            '>Para Columna CANDECIMALESIMPORTE de la tabla.
            If ValorCultura(canDecimalesImporte) = 0 Then
                canDecimalesImporte = "NULL"
            Else
                canDecimalesImporte = ValorCultura(canDecimalesImporte).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CANDECIMALESCANTIDAD de la tabla.
            If ValorCultura(canDecimalesCantidad) = 0 Then
                canDecimalesCantidad = "NULL"
            Else
                canDecimalesCantidad = ValorCultura(canDecimalesCantidad).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna MONEDA1 de la tabla.
            If ValorCultura(Moneda1) = 0 Then
                Moneda1 = "NULL"
            Else
                Moneda1 = ValorCultura(Moneda1).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna MONEDA2 de la tabla.
            If ValorCultura(Moneda2) = 0 Then
                Moneda2 = "NULL"
            Else
                Moneda2 = ValorCultura(Moneda2).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Producto1
            If Producto1 = "" Then
                Producto1 = "NULL"
            Else
                Producto1 = "'" & Producto1.Replace("'", "''") & "'"
            End If

            '>Para Producto2
            If Producto2 = "" Then
                Producto2 = "NULL"
            Else
                Producto2 = "'" & Producto2.Replace("'", "''") & "'"
            End If

            '>Para Producto3
            If Producto3 = "" Then
                Producto3 = "NULL"
            Else
                Producto3 = "'" & Producto3.Replace("'", "''") & "'"
            End If

            '>Para Producto4
            If Producto4 = "" Then
                Producto4 = "NULL"
            Else
                Producto4 = "'" & Producto4.Replace("'", "''") & "'"
            End If


            '>Para Producto5
            If Producto5 = "" Then
                Producto5 = "NULL"
            Else
                Producto5 = "'" & Producto5.Replace("'", "''") & "'"
            End If

            '>Para Columna CALCIVA de la tabla.
            If ValorCultura(CalcIva) = 0 Then
                CalcIva = "NULL"
            Else
                CalcIva = ValorCultura(CalcIva).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna CALCDESC de la tabla.
            If ValorCultura(CalcDesc) = 0 Then
                CalcDesc = "NULL"
            Else
                CalcDesc = ValorCultura(CalcDesc).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna PORCENDESC de la tabla.
            If ValorCultura(PorcenDesc) = 0 Then
                PorcenDesc = "NULL"
            Else
                PorcenDesc = ValorCultura(PorcenDesc).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna COSTOPP de la tabla.
            If ValorCultura(ConCostopp) = 0 Then
                ConCostopp = "NULL"
            Else
                ConCostopp = ValorCultura(ConCostopp).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna COSTOUC de la tabla.
            If ValorCultura(Costuc) = 0 Then
                Costuc = "NULL"
            Else
                Costuc = ValorCultura(Costuc).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para COLOR1
            If Color1 = "" Then
                Color1 = "NULL"
            Else
                Color1 = "'" & Color1.Replace("'", "''") & "'"
            End If

            '>Para COLOR2
            If Color2 = "" Then
                Color2 = "NULL"
            Else
                Color2 = "'" & Color2.Replace("'", "''") & "'"
            End If

            '>Para COLOR3
            If Color3 = "" Then
                Color3 = "NULL"
            Else
                Color3 = "'" & Color3.Replace("'", "''") & "'"
            End If

            '>Para COLOR4
            If Color4 = "" Then
                Color4 = "NULL"
            Else
                Color4 = "'" & Color4.Replace("'", "''") & "'"
            End If


            '>Para COLOR5
            If Color5 = "" Then
                Color5 = "NULL"
            Else
                Color5 = "'" & Color5.Replace("'", "''") & "'"
            End If

            '>Para COLOR6
            If Color6 = "" Then
                Color6 = "NULL"
            Else
                Color6 = "'" & Color6.Replace("'", "''") & "'"
            End If

            '>Para COLOR7
            If Color7 = "" Then
                Color7 = "NULL"
            Else
                Color7 = "'" & Color7.Replace("'", "''") & "'"
            End If

            '>Para COLOR8
            If Color8 = "" Then
                Color8 = "NULL"
            Else
                Color8 = "'" & Color8.Replace("'", "''") & "'"
            End If


            '>Para COLOR9
            If Color9 = "" Then
                Color9 = "NULL"
            Else
                Color9 = "'" & Color9.Replace("'", "''") & "'"
            End If

            '>Para COLOR10
            If Color10 = "" Then
                Color10 = "NULL"
            Else
                Color10 = "'" & Color10.Replace("'", "''") & "'"
            End If

            '>Para Columna TAMANO1 de la tabla.
            If ValorCultura(Tamano1) = 0 Then
                Tamano1 = "NULL"
            Else
                Tamano1 = ValorCultura(Tamano1).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna TAMANO2 de la tabla.
            If ValorCultura(Tamano2) = 0 Then
                Tamano2 = "NULL"
            Else
                Tamano2 = ValorCultura(Tamano2).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna TAMANO3 de la tabla.
            If ValorCultura(Tamano3) = 0 Then
                Tamano3 = "NULL"
            Else
                Tamano3 = ValorCultura(Tamano3).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna TAMANO4 de la tabla.
            If ValorCultura(Tamano4) = 0 Then
                Tamano4 = "NULL"
            Else
                Tamano4 = ValorCultura(Tamano4).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna TAMANO5 de la tabla.
            If ValorCultura(Tamano5) = 0 Then
                Tamano5 = "NULL"
            Else
                Tamano5 = ValorCultura(Tamano5).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna TAMANO6 de la tabla.
            If ValorCultura(Tamano6) = 0 Then
                Tamano6 = "NULL"
            Else
                Tamano6 = ValorCultura(Tamano6).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para FormatoFecha
            If FormatoFecha = "" Then
                FormatoFecha = "NULL"
            Else
                FormatoFecha = "'" & FormatoFecha.Replace("'", "''") & "'"
            End If


            '>Para Columna CONCOMPRAS de la tabla
            If ValorCultura(ConCompras) = 0 Then
                ConCompras = "NULL"
            Else
                ConCompras = ValorCultura(ConCompras).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONVENTAS de la tabla
            If ValorCultura(ConVentas) = 0 Then
                ConVentas = "NULL"
            Else
                ConVentas = ValorCultura(ConVentas).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONCAJA de la tabla.
            If ValorCultura(ConCaja) = 0 Then
                ConCaja = "NULL"
            Else
                ConCaja = ValorCultura(ConCaja).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONCOBROS de la tabla.
            If ValorCultura(ConCobros) = 0 Then
                ConCobros = "NULL"
            Else
                ConCobros = ValorCultura(ConCobros).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONPAGOS de la tabla.
            If ValorCultura(ConPagos) = 0 Then
                ConPagos = "NULL"
            Else
                ConPagos = ValorCultura(ConPagos).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONBANCOS de la tabla.
            If ValorCultura(ConBancos) = 0 Then
                ConBancos = "NULL"
            Else
                ConBancos = ValorCultura(ConBancos).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONDEVO de la tabla.
            If ValorCultura(ConDevo) = 0 Then
                ConDevo = "NULL"
            Else
                ConDevo = ValorCultura(ConDevo).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONTRANSFER de la tabla.
            If ValorCultura(ConTransfer) = 0 Then
                ConTransfer = "NULL"
            Else
                ConTransfer = ValorCultura(ConTransfer).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONAJUSTE de la tabla.
            If ValorCultura(ConAjuste) = 0 Then
                ConAjuste = "NULL"
            Else
                ConAjuste = ValorCultura(ConAjuste).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONTARJE de la tabla.
            If ValorCultura(ConTarje) = 0 Then
                ConTarje = "NULL"
            Else
                ConTarje = ValorCultura(ConTarje).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONNDEBITO de la tabla.
            If ValorCultura(ConDebito) = 0 Then
                ConDebito = "NULL"
            Else
                ConDebito = ValorCultura(ConDebito).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna CONNCREDITO de la tabla.
            If ValorCultura(ConCredito) = 0 Then
                ConCredito = "NULL"
            Else
                ConCredito = ValorCultura(ConCredito).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CONRETENPRO de la tabla.
            If ValorCultura(ConRetenPro) = 0 Then
                ConRetenPro = "NULL"
            Else
                ConRetenPro = ValorCultura(ConRetenPro).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna CONRETENCLI de la tabla.
            If ValorCultura(ConRetenCli) = 0 Then
                ConRetenCli = "NULL"
            Else
                ConRetenCli = ValorCultura(ConRetenCli).ToString(Globalization.CultureInfo.InvariantCulture)
            End If


            '>Para Columna CUEDIFCAMPAGO de la tabla.
            If ValorCultura(CueDifCamPago) = 0 Then
                CueDifCamPago = "NULL"
            Else
                CueDifCamPago = ValorCultura(CueDifCamPago).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            '>Para Columna CUEDIFCAMCOBRO de la tabla.
            If ValorCultura(CueDifCamCobro) = 0 Then
                CueDifCamCobro = "NULL"
            Else
                CueDifCamCobro = ValorCultura(CueDifCamCobro).ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            sql = ""
            sql = "UPDATE CONFIGURACION SET " & _
            "CODUSUARIO = " & codigo_usuario & ", " & _
            "CANDECIMALESIMPORTE = " & canDecimalesImporte & ", " & _
            "CANDECIMALESCANTIDAD = " & canDecimalesCantidad & ", " & _
            "MONEDA1  = " & Moneda1 & " ,  " & _
            "MONEDA2 = " & Moneda2 & " , " & _
            "PRODUCTO1  = " & Producto1 & ", " & _
            "PRODUCTO2 = " & Producto2 & " , " & _
            "PRODUCTO3 = " & Producto3 & ", " & _
            "PRODUCTO4 = " & Producto4 & ", " & _
            "PRODUCTO5 = " & Producto5 & ", " & _
            "CALCIVA = " & CalcIva & ", " & _
            "CALCDESC = " & CalcDesc & " , " & _
            "PORCENDESC = " & PorcenDesc & ", " & _
            "COSTOPP = " & ConCostopp & ", " & _
            "COSTOUC = " & Costuc & " , " & _
            "COLOR1 = " & Color1 & ", " & _
            "COLOR2 = " & Color2 & ", " & _
            "COLOR3 = " & Color3 & ", " & _
            "COLOR4 = " & Color4 & ", " & _
            "COLOR5 = " & Color5 & ", " & _
            "COLOR6 = " & Color6 & ", " & _
            "COLOR7 = " & Color7 & ", " & _
            "COLOR8 = " & Color8 & ", " & _
            "COLOR9 = " & Color9 & ", " & _
            "COLOR10 = " & Color10 & " , " & _
            "TAMANO1 = " & Tamano1 & ", " & _
            "TAMANO2 = " & Tamano2 & ", " & _
            "TAMANO3 = " & Tamano3 & ", " & _
            "TAMANO4 = " & Tamano4 & ", " & _
            "TAMANO5 = " & Tamano5 & ", " & _
            "TAMANO6 =" & Tamano6 & ", " & _
            "FORMATOFECHA = " & FormatoFecha & ", " & _
            "FECGRA = " & "'" & strFecha & "', " & _
            "CUEDIFCAMPAGO = " & CueDifCamPago & ", " & _
            "CUEDIFCAMCOBRO = " & CueDifCamCobro & ", " & _
            "CONCOMPRAS = " & ConCompras & " , CONVENTAS = " & ConVentas & ", " & _
            "CONCAJA = " & ConCaja & ", " & _
            "CONCOBROS = " & ConCobros & ", " & _
            "CONPAGOS = " & ConPagos & ", " & _
            "CONBANCOS = " & ConBancos & ", " & _
            "CONDEVO = " & ConDevo & ", " & _
            "CONTRANSFER = " & ConTransfer & " , " & _
            "CONAJUSTE = " & ConAjuste & ", " & _
            "CONTARJE = " & ConTarje & ", " & _
            "CONNDEBITO = " & ConDebito & ", " & _
            "CONNCREDITO = " & ConCredito & ", " & _
            "CONRETENPRO = " & ConRetenPro & ", " & _
            "CONRETENCLI = " & ConRetenCli & _
            " WHERE CODCONFIGURACION = " & codConfiguracion & ""
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.ExecuteNonQuery()

        Catch
            Return False
        Finally
            cnn.Close()
        End Try

        Return True


    End Function

    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataSet

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()
        da = New SqlClient.SqlDataAdapter

        da = New SqlClient.SqlDataAdapter("SELECT CODCONFIGURACION FROM CONFIGURACION WHERE CODEMPRESA = " & codigo_empresa & "", cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try

        Return ds

    End Function

    '>DataSet con la configuracion de la empresa.
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        Try
            cnn = New SqlClient.SqlConnection
            cnn = ser.Abrir()
            da = New SqlClient.SqlDataAdapter

            sql = ""

            sql = "SELECT C.CODCONFIGURACION, ISNULL(C.CODEMPRESA, 0) AS CODEMPRESA, rtrim(isnull(C.CANDECIMALESIMPORTE,0)) as CANDECIMALESIMPORTE , isnull(C.CANDECIMALESCANTIDAD, 0) as CANDECIMALESCANTIDAD, " & _
            " rtrim(isnull(C.PRODUCTO1, ' ')) as PRODUCTO1, rtrim(isnull(C.PRODUCTO2, ' ')) as PRODUCTO2, rtrim(isnull(C.PRODUCTO3, ' ')) as PRODUCTO3, " & _
            " rtrim(isnull(C.PRODUCTO4, ' ')) as PRODUCTO4, rtrim(isnull(C.PRODUCTO5, ' ')) as PRODUCTO5, " & _
            "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1, " & _
            " rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1, " & _
            " rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA12 FROM MONEDA M WHERE C.MONEDA2 = M.CODMONEDA), ' ')) AS MONEDA2, " & _
            " rtrim(isnull(C.CALCIVA, 0)) as CALCIVA, rtrim(isnull(C. CALCDESC, 0)) as CALCDESC, rtrim(isnull(C.PORCENDESC, 0 )) as PORCENDESC, " & _
            "  rtrim(isnull(C.COSTOPP, 0)) as COSTOPP, rtrim(isnull(C.COSTOUC, 0)) as COSTOUC, rtrim(isnull(C.COLOR1, ' ')) as COLOR1, " & _
            " rtrim(isnull(C.COLOR2, ' ')) as COLOR2, rtrim(isnull(C.COLOR3, ' ')) as COLOR3, rtrim(isnull(C.COLOR4, ' ')) as COLOR4, " & _
            " rtrim(isnull(C.COLOR5, ' ')) as COLOR5, rtrim(isnull(C.COLOR6, ' ')) as COLOR6, rtrim(isnull(C.COLOR7, ' ')) as COLOR7, rtrim(isnull(C.COLOR8, ' ')) as COLOR8, rtrim(isnull(C.COLOR9, ' ')) as COLOR9, rtrim(isnull(C.COLOR10, ' ')) as COLOR10, " & _
            " rtrim(isnull(C.TAMANO1, 8)) as TAMANO1, rtrim(isnull(C.TAMANO2, 8)) as TAMANO2, rtrim(isnull(C.TAMANO3, 8)) as TAMANO3, rtrim(isnull(C.TAMANO4, 8)) as TAMANO4, rtrim(isnull(C.TAMANO5, 8)) as TAMANO5, rtrim(isnull(C.TAMANO6, 8)) as TAMANO6, rtrim(C.FORMATOFECHA) as FORMATOFECHA, rtrim(isnull(C.CONCOMPRAS, 0)) as CONCOMPRAS, rtrim(isnull(C.CONVENTAS, 0)) as CONVENTAS, " & _
            " rtrim(isnull(C.CONCAJA, 0)) as CONCAJA, rtrim(isnull(C.CONCOBROS, 0)) as CONCOBROS, rtrim(isnull(C.CONPAGOS, 0)) as CONPAGOS, rtrim(isnull(C.CONBANCOS, 0)) as CONBANCOS, rtrim(isnull(C.CONDEVO, 0)) as CONDEVO, rtrim(isnull(C.CONTRANSFER, 0)) as CONTRANSFER, rtrim(isnull(C.CONAJUSTE, 0)) as CONAJUSTE, rtrim(isnull(C.CONTARJE, 0)) as CONTARJE, rtrim(isnull(C.CONNDEBITO, 0)) as CONNDEBITO, rtrim(isnull(C.CONNCREDITO, 0)) AS CONNCREDITO, rtrim(isnull(C.CONRETENPRO, 0)) AS CONRETENPRO, rtrim(isnull(C.CONRETENCLI, 0)) AS CONRETENCLI, " & _
            " rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS CodCuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS CUEDIFCAMPAGO, " & _
            "  rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS NUMDIFCAMPAGO, " & _
            " rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMPAGO, " & _
            " rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS CUEDIFCAMCOBRO, rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS NUMDIFCAMCOBRO, " & _
            "rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMCOBRO  " & _
            " FROM CONFIGURACION C WHERE C.CODEMPRESA = " & codigo_empresa & ""

            da = New SqlClient.SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
            cnn.Close()

            Return ds
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            cnn.Close()
        End Try
    End Function

    Public Function BuscarConfiguracion(ByVal Codigo_Empresa As Long) As SqlClient.SqlDataReader
        ser = New ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT C.CODCONFIGURACION, ISNULL(C.CODEMPRESA, 0) AS CODEMPRESA, rtrim(isnull(C.CANDECIMALESIMPORTE,0)) as CANDECIMALESIMPORTE , isnull(C.CANDECIMALESCANTIDAD, 0) as CANDECIMALESCANTIDAD, " & _
          " rtrim(isnull(C.PRODUCTO1, ' ')) as PRODUCTO1, rtrim(isnull(C.PRODUCTO2, ' ')) as PRODUCTO2, rtrim(isnull(C.PRODUCTO3, ' ')) as PRODUCTO3, " & _
          "rtrim(isnull(C.PRODUCTO4, ' ')) as PRODUCTO4, rtrim(isnull(C.PRODUCTO5, ' ')) as PRODUCTO5, " & _
          "rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1, " & _
          " rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA11 FROM MONEDA M WHERE C.MONEDA1 = M.CODMONEDA), ' ')) AS MONEDA1, " & _
          " rtrim(isnull((SELECT RTRIM(M.NUMMONEDA) AS MONEDA12 FROM MONEDA M WHERE C.MONEDA2 = M.CODMONEDA), ' ')) AS MONEDA2, " & _
          " rtrim(isnull(C.CALCIVA, 0)) as CALCIVA, rtrim(isnull(C. CALCDESC, 0)) as CALCDESC, rtrim(isnull(C.PORCENDESC, 0 )) as PORCENDESC, " & _
          "  rtrim(isnull(C.COSTOPP, 0)) as COSTOPP, rtrim(isnull(C.COSTOUC, 0)) as COSTOUC, rtrim(isnull(C.COLOR1, ' ')) as COLOR1, " & _
          " rtrim(isnull(C.COLOR2, ' ')) as COLOR2, rtrim(isnull(C.COLOR3, ' ')) as COLOR3, rtrim(isnull(C.COLOR4, ' ')) as COLOR4, " & _
          " rtrim(isnull(C.COLOR5, ' ')) as COLOR5, rtrim(isnull(C.COLOR6, ' ')) as COLOR6, rtrim(isnull(C.COLOR7, ' ')) as COLOR7, rtrim(isnull(C.COLOR8, ' ')) as COLOR8, rtrim(isnull(C.COLOR9, ' ')) as COLOR9, rtrim(isnull(C.COLOR10, ' ')) as COLOR10, " & _
          " rtrim(isnull(C.TAMANO1, 8)) as TAMANO1, rtrim(isnull(C.TAMANO2, 8)) as TAMANO2, rtrim(isnull(C.TAMANO3, 8)) as TAMANO3, rtrim(isnull(C.TAMANO4, 8)) as TAMANO4, rtrim(isnull(C.TAMANO5, 8)) as TAMANO5, rtrim(isnull(C.TAMANO6, 8)) as TAMANO6, rtrim(C.FORMATOFECHA) as FORMATOFECHA, rtrim(isnull(C.CONCOMPRAS, 0)) as CONCOMPRAS, rtrim(isnull(C.CONVENTAS, 0)) as CONVENTAS, " & _
          " rtrim(isnull(C.CONCAJA, 0)) as CONCAJA, rtrim(isnull(C.CONCOBROS, 0)) as CONCOBROS, rtrim(isnull(C.CONPAGOS, 0)) as CONPAGOS, rtrim(isnull(C.CONBANCOS, 0)) as CONBANCOS, rtrim(isnull(C.CONDEVO, 0)) as CONDEVO, rtrim(isnull(C.CONTRANSFER, 0)) as CONTRANSFER, rtrim(isnull(C.CONAJUSTE, 0)) as CONAJUSTE, rtrim(isnull(C.CONTARJE, 0)) as CONTARJE, rtrim(isnull(C.CONNDEBITO, 0)) as CONNDEBITO, rtrim(isnull(C.CONNCREDITO, 0)) AS CONNCREDITO, rtrim(isnull(C.CONRETENPRO, 0)) AS CONRETENPRO, rtrim(isnull(C.CONRETENCLI, 0)) AS CONRETENCLI, " & _
          " rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS CodCuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS CUEDIFCAMPAGO, " & _
          "  rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta1 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), 0))  AS NUMDIFCAMPAGO, " & _
          " rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMPAGO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMPAGO, " & _
          " rtrim(isnull((SELECT RTRIM(PLA.CODPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS CUEDIFCAMCOBRO, rtrim(isnull((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), 0)) AS NUMDIFCAMCOBRO, " & _
          "rtrim(isnull((SELECT RTRIM(PLA.DESPLANCUENTA) AS Descripcion FROM PLANCUENTAS PLA WHERE C.CUEDIFCAMCOBRO = PLA.CODPLANCUENTA), ' '))  AS DesDIFCAMCOBRO  " & _
          " FROM CONFIGURACION C WHERE C.CODEMPRESA = " & Codigo_Empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception
            cnn.Close()
            MsgBox(ex.ToString)

        Finally

        End Try

    End Function



    Public Function VerificarLicencia(ByVal codigo As String, ByVal mac As String, ByVal serial As String) As Boolean
        Dim Trans As SqlClient.SqlTransaction

        Try
            ser = New ABD
            cnn = ser.Abrir
            cmd = New SqlClient.SqlCommand(sql, cnn)

            sql = ""
            sql = "P_VERIFICAR_LICENCIA"

            cmd.Parameters.Add("@Phrase", SqlDbType.VarChar, 20)
            cmd.Parameters(0).Direction = ParameterDirection.Input
            cmd.Parameters(0).Value = codigo

            cmd.Parameters.Add("@Mac", SqlDbType.VarChar, 17)
            cmd.Parameters(1).Direction = ParameterDirection.Input
            cmd.Parameters(1).Value = mac

            cmd.Parameters.Add("@Serial", SqlDbType.VarChar, 300)
            cmd.Parameters(2).Direction = ParameterDirection.Input
            cmd.Parameters(2).Value = serial

            cmd.Parameters.Add("@Result", SqlDbType.Bit, 1)
            cmd.Parameters(3).Direction = ParameterDirection.ReturnValue

            cmd.CommandType = System.Data.CommandType.StoredProcedure
            cmd.CommandText = sql
            Trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "licencia")
            cmd.Transaction = Trans
            cmd.Connection = cnn

            cmd.ExecuteNonQuery()

            If CInt(cmd.Parameters(3).Value) = 0 Then
                Trans.Rollback("licencia")
                Return False
            End If

            Trans.Commit()

            Return True
        Catch ex As Exception
            Trans.Rollback("licencia")
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(cnn)
        End Try

    End Function


    Public Function InsertarLicencia(ByVal codigo As String, ByVal mac As String, ByVal serial As String, _
                                     ByVal tipo As Integer, ByVal fechaInicio As String, ByVal fechaFin As String) As Boolean
        Dim Trans As SqlClient.SqlTransaction

        Try
            ser = New ABD
            cnn = ser.Abrir
            cmd = New SqlClient.SqlCommand(sql, cnn)

            sql = ""
            sql = "P_INSERTAR_LICENCIA"

            cmd.Parameters.Add("@Phrase", SqlDbType.VarChar, 20)
            cmd.Parameters(0).Direction = ParameterDirection.Input
            cmd.Parameters(0).Value = codigo

            cmd.Parameters.Add("@Mac", SqlDbType.VarChar, 17)
            cmd.Parameters(1).Direction = ParameterDirection.Input
            cmd.Parameters(1).Value = mac

            cmd.Parameters.Add("@Tipo", SqlDbType.Int, 2)
            cmd.Parameters(2).Direction = ParameterDirection.Input
            cmd.Parameters(2).Value = tipo

            cmd.Parameters.Add("@Serial", SqlDbType.VarChar, 300)
            cmd.Parameters(3).Direction = ParameterDirection.Input
            cmd.Parameters(3).Value = serial

            cmd.Parameters.Add("@FechaInicio", SqlDbType.VarChar, 8)
            cmd.Parameters(4).Direction = ParameterDirection.Input
            cmd.Parameters(4).Value = fechaInicio

            cmd.Parameters.Add("@FechaFin", SqlDbType.VarChar, 8)
            cmd.Parameters(5).Direction = ParameterDirection.Input
            cmd.Parameters(5).Value = fechaFin

            cmd.Parameters.Add("@Result", SqlDbType.Bit, 1)
            cmd.Parameters(6).Direction = ParameterDirection.ReturnValue

            cmd.CommandType = System.Data.CommandType.StoredProcedure
            cmd.CommandText = sql
            Trans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarLicencia")
            cmd.Transaction = Trans
            cmd.Connection = cnn

            cmd.ExecuteNonQuery()

            If CInt(cmd.Parameters(6).Value) <> 0 Then
                Trans.Rollback("InsertarLicencia")
                Return False
            End If

            Trans.Commit()

            Return True
        Catch ex As Exception
            Trans.Rollback("InsertarLicencia")
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(cnn)
        End Try

    End Function

    Public Function BuscarConfiguracionStock(ByVal Codigo_Empresa As Long) As SqlClient.SqlDataReader
        ser = New ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT V.CODCONFIG, V.CODEMPRESA, ISNULL(V.VENCIMIENTOFACTURA, 0) AS VENCIMIENTOFACTURA, " & _
            " ISNULL(V.PORCIENTODESCUENTO, 0) AS PORCIENTODESCUENTO, " & _
            " ISNULL(V.CONTROLLIMITE, 0) AS CONTROLLIMITE, " & _
            " ISNULL(V.MODIFICAPRECIO, 0) AS MODIFICAPRECIO, " & _
            " ISNULL(V.STOCKNEGATIVO, 0) AS STOCKNEGATIVO, " & _
            " ISNULL(V.MAYORISTA,0) AS MAYORISTA, ISNULL(V.MINORISTA,0) AS MINORISTA, ISNULL(V.CLIENTE, 0) AS CLIENTES, ISNULL(V.RANGOCOMPROBANTE,0) AS RANGOCOMPROBANTE, ISNULL(V.RANGOTICKET,0) AS RANGOTICKET, ISNULL(V.PRODUCTODESCUENTO,0) AS PRODUCTODESCUENTO FROM VENTASCONFIG V WHERE V.CODEMPRESA = " & Codigo_Empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception
            cnn.Close()
            MsgBox(ex.ToString)

        Finally

        End Try
    End Function

    Public Function BuscarConfiguracionProduccion(ByVal Codigo_Empresa As Long) As SqlClient.SqlDataReader
        ser = New ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT PC.CODPOLLITO, PC.CODPOLLO FROM PRODUCCIONCONFIG PC WHERE PC.CODEMPRESA = " & Codigo_Empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As Exception
            cnn.Close()
            MsgBox(ex.ToString)

        Finally

        End Try

    End Function

    Private Function LiteralNumerico(ByVal valor As String) As String
        If valor = "NULL" Then Return valor
        Return Decimal.Parse(valor.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Text with a dot for decimals, as the server gives it back ("5.00000"), is read as such;
    ' other text ("1.234,5") is read in the local culture.
    Private Function ValorCultura(ByVal valor As String) As Decimal
        If valor Is Nothing OrElse valor.Trim() = "" Then Return 0
        Dim numero As Decimal
        If Decimal.TryParse(valor.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, numero) Then Return numero
        Return CDec(valor)
    End Function

#End Region


End Class
