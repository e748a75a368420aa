Imports System.Reflection
Imports System.Windows.Forms
Imports RRHH

' The screens behind MDIStock's menus, opened through its own handlers as the logged-in user of
' company 7000 would. A timer answers the dialogs they open while a click runs: message boxes are
' written down in visto and closed, frmMensaje is answered Yes, any other dialog goes to dialogo.
Public Class PantallasTests
    Implements IDisposable

    Private visto As New List(Of String)
    Private mdi As MDIStock

    ' Company 7000 with its system, its four modules, an administrator (7001, every right) and an
    ' operator (7002, no right yet) and a currency GS7.
    Public Sub New()
        Leer("DELETE FROM MODULOUSUARIO WHERE CODEMPRESA = 7000 DELETE FROM MODULOS WHERE CODEMPRESA = 7000 DELETE FROM SISTEMAS WHERE CODEMPRESA = 7000 " &
             "DELETE FROM USUARIO WHERE CODEMPRESA = 7000 DELETE FROM COTIZACION WHERE CODMONEDA IN (SELECT CODMONEDA FROM MONEDA WHERE CODEMPRESA = 7000) " &
             "DELETE FROM MONEDA WHERE CODEMPRESA = 7000 DELETE FROM CONFIGURACION WHERE CODEMPRESA = 7000 DELETE FROM SUCURSAL WHERE CODEMPRESA = 7000 " &
             "DELETE FROM EMPRESA WHERE CODEMPRESA = 7000 OR DESEMPRESA LIKE 'NUEVA 7%' DELETE FROM MADRE " &
             "INSERT INTO EMPRESA(CODEMPRESA, NUMEMPRESA, DESEMPRESA) VALUES(7000, '7000', 'PRUEBAS 7') " &
             "INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES(7000, '700', 'SUCURSAL 7', 7000) " &
             "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, CODEMPRESA) VALUES(7001, 'JEFE7', 'c1', 1, 7000) " &
             "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, CODEMPRESA) VALUES(7002, 'CAJERO7', 'c2', 3, 7000) " &
             "INSERT INTO SISTEMAS(CODSISTEMAS, NUMSISTEMAS, DESSISTEMAS, CODEMPRESA) VALUES(7000, '1', 'Recursos Humanos', 7000) " &
             "INSERT INTO MODULOS(CODMODULO, DESMODULO, CODSISTEMAS, CODEMPRESA) VALUES(7001, 'Madre', 7000, 7000) " &
             "INSERT INTO MODULOS(CODMODULO, DESMODULO, CODSISTEMAS, CODEMPRESA) VALUES(7002, 'Empresa', 7000, 7000) " &
             "INSERT INTO MODULOS(CODMODULO, DESMODULO, CODSISTEMAS, CODEMPRESA) VALUES(7003, 'Monedas y Cotización', 7000, 7000) " &
             "INSERT INTO MODULOS(CODMODULO, DESMODULO, CODSISTEMAS, CODEMPRESA) VALUES(7004, 'Rango de Monedas y Cotizaciones', 7000, 7000) " &
             "INSERT INTO MODULOUSUARIO(CODMODULO, CODUSUARIO, CODSISTEMAS, CODEMPRESA, SELECTS, INSERTS, UPDATES, DELETES, PRINTS, VENCIDAS, LIMITECREDITO, DESCS, ANULAR) " &
             "SELECT CODMODULO, 7001, 7000, 7000, 1, 1, 1, 1, 1, 1, 1, 1, 1 FROM MODULOS WHERE CODEMPRESA = 7000 " &
             "INSERT INTO MONEDA(CODMONEDA, NUMMONEDA, DESMONEDA, SIMBOLO, PRIORIDAD, DECIMALES, CODEMPRESA) VALUES(7000, 'GS7', 'GUARANIES 7', 'Gs.', 1, 0, 7000)")
        Entrar(7001, 1)
        mdi = New MDIStock
        mdi.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mdi.Dispose()
    End Sub

    ' What Ingreso leaves after the login of that user.
    Private Shared Sub Entrar(ByVal usuario As Long, ByVal nivel As Integer)
        Principal.UsuCodigo = usuario
        Principal.UsuDescripcion = "USUARIO " & usuario
        Principal.UsuNivel = nivel
        Principal.EmpCodigo = 7000
        Principal.EmpDescripcion = "PRUEBAS 7"
        Principal.SucCodigo = 7000
    End Sub

    Private Sub Responder(ByVal accion As Action, Optional ByVal dialogo As Action(Of Form) = Nothing)
        Dim reloj As New Timer With {.Interval = 200}
        AddHandler reloj.Tick, Sub()
                                   Dim f As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If Not f.Visible OrElse Not f.Modal Then Exit Sub
                                   If TypeOf f Is frmMensaje Then
                                       f.BeginInvoke(New Action(AddressOf CType(Campo(f, "cmdSi"), Button).PerformClick))
                                   ElseIf f.GetType().Name = "MessageBoxForm" Then
                                       visto.Add(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                                       f.Close()
                                   ElseIf dialogo IsNot Nothing Then
                                       Dim d As Action(Of Form) = dialogo
                                       dialogo = Nothing
                                       f.BeginInvoke(d, f)
                                   End If
                               End Sub
        reloj.Start()
        accion()
        reloj.Dispose()
    End Sub

    Private Shared Function Campo(ByVal f As Object, ByVal nombre As String) As Object
        Return f.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f, Nothing)
    End Function

    ' Clicks the menu item of the main window; the child it opened, or Nothing.
    Private Function Menu(ByVal nombre As String) As Form
        Dim antes As Integer = mdi.MdiChildren.Length
        Responder(AddressOf CType(Campo(mdi, nombre), MenuItem).PerformClick)
        If mdi.MdiChildren.Length = antes Then Return Nothing
        Return mdi.MdiChildren(mdi.MdiChildren.Length - 1)
    End Function

    ' Types the texts into the form's controls (name, text, name, text ...) and clicks boton.
    Private Sub Clic(ByVal f As Form, ByVal boton As String, ByVal ParamArray textos() As String)
        Responder(Sub() Pulsar(f, boton, textos))
    End Sub

    Private Shared Sub Pulsar(ByVal f As Form, ByVal boton As String, ByVal ParamArray textos() As String)
        For i As Integer = 0 To textos.Length - 1 Step 2
            CType(Campo(f, textos(i)), Control).Text = textos(i + 1)
        Next
        CType(Campo(f, boton), Button).PerformClick()
    End Sub

    Private Shared Function Texto(ByVal f As Form, ByVal nombre As String) As String
        Return CType(Campo(f, nombre), Control).Text
    End Function

    <Fact>
    Public Sub Usuarios_graba_usuarios_y_los_derechos_que_abren_o_niegan_los_menus()
        Dim f As Form = Menu("MenuUsuarios")
        Assert.IsType(Of Usuario)(f)
        Clic(f, "cmdNuevo")
        Clic(f, "cmdGrabar", "TextBox2", "NUEVO7", "TextBox3", "n7", "TextBox4", "n7")
        Assert.Equal("n7", Valor("SELECT PASSUSUARIO FROM USUARIO WHERE DESUSUARIO = 'NUEVO7' AND CODEMPRESA = 7000"))
        Clic(f, "cmdModificar")
        Clic(f, "cmdGrabar", "TextBox2", "NUEVO 7", "TextBox3", "m7")
        Assert.Equal("m7", Valor("SELECT PASSUSUARIO FROM USUARIO WHERE DESUSUARIO = 'NUEVO 7' AND CODEMPRESA = 7000"))
        Clic(f, "cmdEliminar")
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM USUARIO WHERE DESUSUARIO LIKE 'NUEVO%' AND CODEMPRESA = 7000")))

        ' The operator may see the currencies, and nothing more.
        Clic(f, "cmdPrimero")
        Clic(f, "cmdSiguiente")
        Assert.Equal("CAJERO7", Texto(f, "TextBox2"))
        Clic(f, "Button4")
        Clic(f, "Button4")
        Assert.StartsWith("Monedas y Cotización", Texto(f, "Label7"))
        CType(Campo(f, "CheckBox1"), CheckBox).Checked = True
        Clic(f, "cmdGrabar1")
        Assert.Equal("1 0", String.Join(" ", Leer("SELECT SELECTS, INSERTS FROM MODULOUSUARIO WHERE CODUSUARIO = 7002 AND CODMODULO = 7003").Rows(0).ItemArray))
        Clic(f, "Button3")
        Assert.StartsWith("Empresa", Texto(f, "Label7"))

        Entrar(7002, 3)
        f = Menu("MenuMonedas")
        Assert.IsType(Of Moneda)(f)
        Assert.True(CType(Campo(f, "cmdSiguiente"), Button).Enabled)
        Assert.False(CType(Campo(f, "cmdNuevo"), Button).Enabled)
        visto.Clear()
        Assert.Null(Menu("MenuEmp"))
        Assert.Equal({"Acceso Denegado"}, visto)
    End Sub

    ' Every modification asks for the current password before it takes a new one.
    <Fact>
    Public Sub Usuarios_pide_la_contrasena_actual_en_cada_modificacion()
        Dim f As Form = Menu("MenuUsuarios")
        Dim clave As TextBox = CType(Campo(f, "TextBox3"), TextBox)
        Dim evento As Action(Of String, String) = Sub(m, texto)
                                                      clave.Text = texto
                                                      Responder(Sub() GetType(Control).GetMethod(m, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(clave, {EventArgs.Empty}))
                                                  End Sub
        For Each c As String() In {({"c1", "JEFE7"}), ({"c2", "CAJERO7"})}
            Clic(f, "cmdModificar")
            evento("OnGotFocus", "")
            evento("OnValidated", "x")
            Assert.Equal("La contraseña ingresada no es correcta", visto.Last)
            evento("OnValidated", c(0))
            Clic(f, "cmdGrabar", "TextBox3", "n" & c(0))
            Assert.Equal("n" & c(0), Valor("SELECT PASSUSUARIO FROM USUARIO WHERE DESUSUARIO = '" & c(1) & "' AND CODEMPRESA = 7000"))
        Next
    End Sub

    <Fact>
    Public Sub Madre_y_Empresa_graban_modifican_navegan_y_eliminan()
        Dim f As Form = Menu("MenuMadre")
        Assert.IsType(Of Madre)(f)
        Clic(f, "cmdNuevo")
        Clic(f, "cmdGrabar", "TextBox1", "M7", "TextBox2", "MADRE SIETE")
        Clic(f, "cmdNuevo")
        Clic(f, "cmdGrabar", "TextBox1", "M8", "TextBox2", "MADRE OCHO")
        Clic(f, "cmdPrimero")
        Clic(f, "cmdModificar")
        Clic(f, "cmdGrabar", "TextBox2", "MADRE 7")
        Clic(f, "cmdUltimo")
        Assert.Equal("M8", Texto(f, "TextBox1"))
        Clic(f, "cmdEliminar")
        Clic(f, "cmdAnterior")
        Assert.Equal("MADRE 7", Texto(f, "TextBox2"))
        Assert.Equal("M7 MADRE 7", Valor("SELECT NUMMADRE + ' ' + DESMADRE FROM MADRE"))

        f = Menu("MenuEmp")
        Assert.IsType(Of Empresa)(f)
        Clic(f, "cmdNuevo")
        Clic(f, "cmdGrabar", "TextBox1", "E7", "TextBox2", "NUEVA 7", "TextBox3", "M7")
        Clic(f, "cmdModificar")
        Clic(f, "cmdGrabar", "TextBox2", "NUEVA 7 SA")
        Assert.Equal("MADRE 7", Texto(f, "Label4"))
        Assert.Equal("E7 M7", Valor("SELECT E.NUMEMPRESA + ' ' + M.NUMMADRE FROM EMPRESA E, MADRE M WHERE M.CODMADRE = E.CODMADRE AND E.DESEMPRESA = 'NUEVA 7 SA'"))
        Clic(f, "cmdPrimero")
        Assert.Equal("EMPRESA", Texto(f, "TextBox2"))
        Clic(f, "cmdUltimo")
        Clic(f, "cmdEliminar")
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM EMPRESA WHERE DESEMPRESA LIKE 'NUEVA 7%'")))
    End Sub

    <Fact>
    Public Sub Monedas_guardan_sus_cotizaciones_y_el_informe_muestra_las_del_rango()
        Dim f As Form = Menu("MenuMonedas")
        Clic(f, "cmdNuevo")
        Clic(f, "cmdGrabar", "TextBox1", "US7", "TextBox2", "DOLAR SIETE", "TextBox3", "US$")
        Clic(f, "cmdModificar")
        Clic(f, "cmdGrabar", "TextBox2", "DOLAR 7")
        Clic(f, "cmdCotizacion", "Fecha1", "01/12/2026", "TextBox4", "7000", "TextBox5", "7300,5")
        Clic(f, "cmdCotizacion", "Fecha1", "10/12/2026", "TextBox4", "7100", "TextBox5", "7400")
        Assert.Equal(2, CType(CType(Campo(f, "dgCotizacion"), DataGrid).DataSource, DataTable).Rows.Count)
        Dim codigo As Long = Valor("SELECT CODMONEDA FROM MONEDA WHERE DESMONEDA = 'DOLAR 7' AND CODEMPRESA = 7000")
        Assert.Equal(7300.5D, CDec(Principal.funcion.Moneda_Cotizacion(7000, codigo, "01/12/2026").Tables(0).Rows(0)("Cotizacion1venta")))
        Clic(f, "cmdPrimero")
        Assert.Equal("GS7", Texto(f, "TextBox1"))
        Clic(f, "cmdSiguiente")
        Assert.Equal("US$", Texto(f, "TextBox3"))

        Dim r As Form = Menu("MenuItem31")
        Assert.IsType(Of RangoMonedaCotizacion)(r)
        Clic(r, "cmdMostrar", "Fecha1", "01/12/2026", "Fecha2", "05/12/2026")
        Dim grilla As DataGridView = CType(Campo(Principal.Ver, "MyCrystalReportViewer1"), Control).Controls(0)
        Dim filas As DataTable = grilla.DataSource
        Assert.Equal("01/12/2026 US7 7300,5", String.Join(" ", filas.Rows(0)("FECHA"), filas.Rows(0)("NUMMONEDA"), CDbl(filas.Rows(0)("VENTA"))))
        Assert.Equal(1, filas.Rows.Count)
        Principal.Ver.Close()

        Clic(f, "cmdEliminar")
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM MONEDA WHERE CODMONEDA = " & codigo)))
    End Sub

    <Fact>
    Public Sub Sistema_guarda_la_configuracion_y_Acerca_de_se_abre()
        Responder(AddressOf CType(Campo(mdi, "MenuAcercaDe"), MenuItem).PerformClick, Sub(f)
                                                                                     visto.Add(Texto(f, "Label3"))
                                                                                     f.Close()
                                                                                 End Sub)
        Assert.Equal({"Empresa: PRUEBAS 7 - Usuario: USUARIO 7001"}, visto)
        Responder(AddressOf CType(Campo(mdi, "MenuConfiguracion"), MenuItem).PerformClick,
                  Sub(f) Pulsar(f, "cmdGrabar", "TextBox1", "2", "TextBox2", "3", "TextBox3", "GS7", "TextBox5", "9"))
        Assert.Equal("2 3 7000 9", String.Join(" ", Leer("SELECT CANDECIMALESIMPORTE, CANDECIMALESCANTIDAD, MONEDA1, TAMANO1 FROM CONFIGURACION WHERE CODEMPRESA = 7000").Rows(0).ItemArray))
        ' The second time the company's row is read back and changed.
        Responder(AddressOf CType(Campo(mdi, "MenuConfiguracion"), MenuItem).PerformClick, Sub(f) Pulsar(f, "cmdGrabar", "TextBox1", "1"))
        Assert.Equal("1 3 7000 9", String.Join(" ", Leer("SELECT CANDECIMALESIMPORTE, CANDECIMALESCANTIDAD, MONEDA1, TAMANO1 FROM CONFIGURACION WHERE CODEMPRESA = 7000").Rows(0).ItemArray))
        Assert.Equal(1, Principal.CANDECIMALESIMPORTE)
    End Sub

End Class
