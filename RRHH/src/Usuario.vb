Public Class Usuario

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Dim sentFuncion As New Funcion.Funcion
    Dim sentUsuario As New sentUsuario.Usuario
    Dim sentModulo As New SentModulos.Modulos
    Dim estado As Integer = 0
    Dim ann As New Funcion.Sistema
    Dim CargarDatos As Boolean = True
    Dim CargarDatosSistemas As Boolean = True
    Dim CargarDatosModulos As Boolean = True
    Dim CargarDatosModulosUsuarios As Boolean = True
    Dim dsSistemas As DataSet = New DataSet
    Dim dsModulos As DataSet = New DataSet
    Dim dsModulos1 As DataSet = New DataSet
    Dim dsModulosUsuarios As DataSet = New DataSet
    Dim dsModulosSistemas As DataSet = New DataSet
    Dim dsModulosSist As DataSet = New DataSet
    Dim ds As DataSet = New DataSet
    Dim dsMover As DataSet = New DataSet
    Dim dsMoverModulo As DataSet = New DataSet
    Dim color1 As String
    Dim color2 As String
    Dim EstadoModificacion As Boolean = False
    Dim detModulos As DataTable = New DataTable("detModulos")
    Dim Ubicacion As Integer = 0
    Dim codsistema As Long
    Dim campo_clave_tablas As String
    Dim condicion As Boolean = True
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        color1 = TopLeftColor.Color.Name.ToString
        color2 = BottomRightColor.Color.Name.ToString

    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As _
   System.Windows.Forms.PaintEventArgs)
        Dim b As Brush
        Try
            b = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch
        Finally
            If (Not (b) Is Nothing) Then
                b.Dispose()
            End If
        End Try
    End Sub

    Private Sub Usuario_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    Public Sub Configuraciones()
        Dim formAssembly As System.Reflection.Assembly = _
System.Reflection.Assembly.GetExecutingAssembly()
        Dim formAssemblyPath As String = formAssembly.Location
        Dim dir_Aplicacion As String = formAssemblyPath
        dir_Aplicacion = System.IO.Path.GetDirectoryName(formAssemblyPath)
        Dim myfileinfo As System.IO.FileInfo
        myfileinfo = New System.IO.FileInfo(dir_Aplicacion & "\" & "ElriVo.xml")

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(myfileinfo.FullName)

        Dim xmlNode As Xml.XmlNode

        For Each xmlNode In xmlDoc("configuration")("Usuario")
            If xmlNode.Name = "add" Then
                Dim key As String, value As String

                key = xmlNode.Attributes.GetNamedItem("key").Value
                value = xmlNode.Attributes.GetNamedItem("value").Value
                If key = "Usuario" Then
                    If value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If key = "UsuarioColor1" Then
                    TopLeftColor.Color = System.Drawing.Color.FromName(xmlNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If key = "UsuarioColor2" Then
                    BottomRightColor.Color = System.Drawing.Color.FromName(xmlNode.Attributes.GetNamedItem("value").Value.ToString)
                End If

            End If
        Next
    End Sub
    Private Sub Usuario_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim formAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim formAssemblyPath As String = formAssembly.Location
        Dim dir_Aplicacion As String = formAssemblyPath
        dir_Aplicacion = System.IO.Path.GetDirectoryName(formAssemblyPath)
        Dim myfileinfo As System.IO.FileInfo
        myfileinfo = New System.IO.FileInfo(dir_Aplicacion & "\" & "ElriVo.xml")

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(myfileinfo.FullName)

        Dim xmlNode As Xml.XmlNode

        For Each xmlNode In xmlDoc("configuration")("Usuario")
            If xmlNode.Name = "add" Then
                Dim key As String
                key = xmlNode.Attributes.GetNamedItem("key").Value

                If key = "Usuario" Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        xmlNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xmlNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If key = "UsuarioColor1" Then
                    xmlNode.Attributes.GetNamedItem("value").Value = color1
                End If
                If key = "UsuarioColor2" Then
                    xmlNode.Attributes.GetNamedItem("value").Value = color2
                End If
            End If
        Next
        xmlDoc.Save(myfileinfo.FullName)
    End Sub
    Public Sub HabilitarBotones()
        Me.cmdNuevo.Enabled = True
        Me.cmdModificar.Enabled = True
        Me.cmdGrabar.Enabled = False
        Me.cmdCancelar.Enabled = False
        Me.cmdEliminar.Enabled = True
        Me.cmdBuscarCodigo.Enabled = True

        Me.cmdPrimero.Enabled = True
        Me.cmdAnterior.Enabled = True
        Me.cmdSiguiente.Enabled = True
        Me.cmdUltimo.Enabled = True
        Me.Button1.Enabled = True
        Me.Button2.Enabled = True
        Me.cmdGrabar1.Enabled = True

        Me.cmdContrasena.Enabled = True

        Me.cmdHabilitar.Enabled = True
        Me.cmdDeshabilitar.Enabled = True


    End Sub
    Public Sub DeshabilitarBotones()
        Me.Button1.Enabled = False
        Me.Button2.Enabled = False
        Me.cmdGrabar1.Enabled = False

        Me.cmdNuevo.Enabled = False
        Me.cmdModificar.Enabled = False
        Me.cmdGrabar.Enabled = True
        Me.cmdCancelar.Enabled = True
        Me.cmdEliminar.Enabled = False
        Me.cmdBuscarCodigo.Enabled = False

        Me.cmdPrimero.Enabled = False
        Me.cmdAnterior.Enabled = False
        Me.cmdSiguiente.Enabled = False
        Me.cmdUltimo.Enabled = False

        Me.cmdContrasena.Enabled = False
        Me.cmdHabilitar.Enabled = False
        Me.cmdDeshabilitar.Enabled = False

    End Sub
    Public Sub Texto()
        comboNivel.Items.Add("Administrador")
        comboNivel.Items.Add("Supervisor")
        comboNivel.Items.Add("Operador")

        Me.Label1.Text = "Descripción"
        Me.Label2.Text = "Contraseña"
        Me.Label3.Text = "Contraseña"
        Me.Label4.Text = "Nivel"
        Me.Label5.Text = "Sistema"
        Me.Label6.Text = "Descripción"

        Me.cmdNuevo.Text = "&Nuevo"
        Me.cmdModificar.Text = "&Modificar"
        Me.cmdGrabar.Text = "&Grabar"
        Me.cmdCancelar.Text = "&Cancelar"
        Me.cmdEliminar.Text = "&Eliminar"
        Me.cmdBuscarCodigo.Text = "&Buscar"

        Me.cmdPrimero.Text = "&Primero"
        Me.cmdAnterior.Text = "&Anterior"
        Me.cmdSiguiente.Text = "&Siguiente"
        Me.cmdUltimo.Text = "&Ultimo"
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    Public Sub Limpiar()

        txtSelect.Text = ""
        txtSelect.Visible = False
        txtInsert.Text = ""
        txtInsert.Visible = False
        txtUpdate.Text = ""
        txtUpdate.Visible = False
        txtDelete.Text = ""
        txtDelete.Visible = False
        txtImprimir.Text = ""
        txtImprimir.Visible = False
        txtVencidas.Text = ""
        txtVencidas.Visible = False
        txtLimiteCredito.Text = ""
        txtLimiteCredito.Visible = False
        txtDescuentos.Text = ""
        txtDescuentos.Visible = False
        txtAnular.Text = ""
        txtAnular.Visible = False

        DesHabilitarModulos()
        Label7.Text = ""
        Label8.Text = ""
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TextBox6.Text = ""
        TextBox1.Visible = False

        TextBox7.Visible = False
        TextBox8.Visible = False
        TextBox9.Visible = False
        TextBox10.Visible = False
        TextBox8.Text = 3

    End Sub
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If Key = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    Private Sub Usuario_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Me.Texto()
        Limpiar()
        HabilitarBotones()
        Configuraciones()
        VerificarDatos()
        cmdNuevo.Focus()
    End Sub
    Private Sub GroupBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox1.Resize
        'configurando las líneas
        Linea1.SetBounds(GroupBox1.Location.X, GroupBox1.Location.Y + 5, GroupBox1.Width, 2)
        Linea2.SetBounds(GroupBox1.Location.X + GroupBox1.Width - 1, GroupBox1.Location.Y + 6, 2, GroupBox1.Height - 8)
        Linea3.SetBounds(GroupBox1.Location.X, GroupBox1.Location.Y + GroupBox1.Height - 2, GroupBox1.Width, 2)
        Linea4.SetBounds(GroupBox1.Location.X, GroupBox1.Location.Y + 5, 2, GroupBox1.Height - 5)
    End Sub
    Public Sub VerificarDatosSistemas()
        If CargarDatosSistemas Then
            cargarSistemas()
            dsSistemas.Clear()
            dsSistemas = Me.sentUsuario.DsRecorrerSistemas(EmpCodigo)
            CargarDatosSistemas = False
        End If
    End Sub
    Public Sub cargarSistemas()
        Dim formAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim formAssemblyPath As String = formAssembly.Location
        Dim dir_Aplicacion As String = formAssemblyPath
        dir_Aplicacion = System.IO.Path.GetDirectoryName(formAssemblyPath)
        Dim myfileinfo As System.IO.FileInfo
        myfileinfo = New System.IO.FileInfo(dir_Aplicacion & "\" & "ElriVo.xml")
        Dim key As String, Num As String

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(myfileinfo.FullName)
        Dim xmlNode As Xml.XmlNode

        For Each xmlNode In xmlDoc("configuration")("Sistemas")
            If xmlNode.Name = "add" Then
                key = xmlNode.Attributes.GetNamedItem("key").Value.ToString()
                Num = xmlNode.Attributes.GetNamedItem("Num").Value.ToString()
                If Not sentFuncion.SistemasExiste(key, EmpCodigo) Then
                    sentFuncion.InsertarSistemas(UsuCodigo, EmpCodigo, Num, key)
                End If
            End If
        Next

    End Sub
    Private Sub AsignarDataBindsSistemas(ByVal dsSistemas As DataSet)
        TextBox5.DataBindings.Clear()
        TextBox6.DataBindings.Clear()

        TextBox5.DataBindings.Add(New Binding("Tag", dsSistemas, "Table.CODSISTEMAS"))
        TextBox5.DataBindings.Add(New Binding("Text", dsSistemas, "Table.NUMSISTEMAS"))
        TextBox6.DataBindings.Add(New Binding("Text", dsSistemas, "Table.DESSISTEMAS"))
        Label8.Text = CStr(Me.BindingContext(dsSistemas, "Table").Position + 1) & "/" & CStr(dsSistemas.Tables("Table").Rows.Count)
        Label8.Visible = True

        HabilitarModulos()
        CargarDatosModulos = True
        SiguienteModulos()

    End Sub

    Public Sub SiguienteSistemas()
        Dim var As Boolean
        If TextBox1.Text <> "" Then
            var = CargarDatosSistemas
            VerificarDatosSistemas()
            If var Then
                Me.BindingContext(dsSistemas, "Table").Position = 0
            Else
                Me.BindingContext(dsSistemas, "Table").Position += 1
            End If
            AsignarDataBindsSistemas(dsSistemas)
        End If
    End Sub
    Public Sub AnteriorSistemas()
        If TextBox1.Text <> "" Then
            VerificarDatosSistemas()
            Me.BindingContext(dsSistemas, "Table").Position -= 1
            AsignarDataBindsSistemas(dsSistemas)
        End If
    End Sub
    Public Sub actualizar_sistemas()
        If TextBox5.Text <> "" Then
            VerificarModulosSistemas()
            AsignarDataBindsModulosSist(dsModulosSist)

        End If
    End Sub
    Public Sub VerificarModulosSistemas()
        dsModulosSistemas.Clear()
        dsModulosSistemas = Me.sentUsuario.DsRecorrerSistemas1(EmpCodigo, TextBox5.Tag)
    End Sub
    Public Sub AsignarDataBindsModulosSist(ByVal dsModulosSist1 As DataSet)
        TextBox5.DataBindings.Clear()
        TextBox6.DataBindings.Clear()


        Label8.Text = CStr(Me.BindingContext(dsSistemas, "Table").Position + 1) & "/" & CStr(dsSistemas.Tables("Table").Rows.Count)
        Label8.Visible = True

        HabilitarModulos()
        CargarDatosModulos = True
        SiguienteModulos()

    End Sub

    'DESDE AQUI VA LO DE LOS MODULOS

    Public Sub VerificarDatosModulos()
        If CargarDatosModulos Then
            cargarModulos()
            dsModulos.Clear()
            dsModulos = Me.sentUsuario.DsRecorrerModulos(TextBox5.Tag, EmpCodigo)
            CargarDatosModulos = False
            Poner_Check()

        End If
    End Sub
    Public Sub cargarModulos()

        Dim formAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim formAssemblyPath As String = formAssembly.Location
        Dim dir_Aplicacion As String = formAssemblyPath
        dir_Aplicacion = System.IO.Path.GetDirectoryName(formAssemblyPath)
        Dim myfileinfo As System.IO.FileInfo
        myfileinfo = New System.IO.FileInfo(dir_Aplicacion & "\" & "ElriVo.xml")
        Dim key As String, value As String, cod As String
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(myfileinfo.FullName)
        Dim xmlNode As Xml.XmlNode
        For Each xmlNode In xmlDoc("configuration")("Modulos")
            If xmlNode.Name = "add" Then

                key = xmlNode.Attributes.GetNamedItem("key").Value.ToString()

                codsistema = sentFuncion.Validar_Tabla("CODSISTEMAS", "SISTEMAS", "NUMSISTEMAS", NumSistemas, EmpCodigo)

                If Not sentUsuario.ExisteModulo(key, codsistema, EmpCodigo) Then

                    sentUsuario.InsertarModulo(key, codsistema, UsuCodigo, EmpCodigo)


                End If
            End If
        Next
    End Sub
    Private Sub AsignarDataBindsModulos(ByVal dsModulos As DataSet)

        Label7.DataBindings.Clear()
        Label7.DataBindings.Add(New Binding("Tag", dsModulos, "Table.CODMODULO"))
        Label7.DataBindings.Add(New Binding("Text", dsModulos, "Table.DESMODULO"))
        If Not Label7.Text.TrimStart = "0/0" Then
            Label7.Text = Label7.Text.Trim & "   " & CStr(Me.BindingContext(dsModulos, "Table").Position + 1) & "/" & CStr(dsModulos.Tables("Table").Rows.Count)
        End If
        Label7.DataBindings.Clear()

        CargarDatosModulosUsuarios = True
        SiguienteModulosUsuarios()

    End Sub
    Private Sub AsignarDataBindsModulosBuscarCodigo(ByVal parametro_busqueda As Long)
        Label7.DataBindings.Clear()

        dsMoverModulo.Dispose()
        dsMoverModulo.Clear()
        dsMoverModulo = Me.sentUsuario.DsRecorrerModulosDescripcion(Val(parametro_busqueda))

        Label7.DataBindings.Add(New Binding("Tag", dsMoverModulo, "Table.CODMODULO"))
        Label7.DataBindings.Add(New Binding("Text", dsMoverModulo, "Table.DESMODULO"))

        CargarDatosModulosUsuarios = True
        SiguienteModulosUsuarios()
    End Sub

    Public Sub SiguienteModulosUsuarios()
        Dim var As Boolean
        var = CargarDatosModulosUsuarios
        VerificarDatosModulosUsuarios()
        If Ubicacion <> 0 Then
            Me.BindingContext(dsModulosUsuarios, "Table").Position = Me.Ubicacion + 1
            Ubicacion = 0
        Else
            If var Then
                Me.BindingContext(dsModulosUsuarios, "Table").Position = 0
            Else
                Me.BindingContext(dsModulosUsuarios, "Table").Position += 1
            End If
        End If
        AsignarDataBindsModulosUsuarios(dsModulosUsuarios)
    End Sub
    Public Sub SiguienteModulos()
        Dim var As Boolean
        var = CargarDatosModulos
        VerificarDatosModulos()
        If Ubicacion <> 0 Then
            Me.BindingContext(dsModulos, "Table").Position = Me.Ubicacion + 1
            Ubicacion = 0
        Else
            If var Then
                Me.BindingContext(dsModulos, "Table").Position = 0
            Else
                Me.BindingContext(dsModulos, "Table").Position += 1
            End If
        End If
        AsignarDataBindsModulos(dsModulos)
    End Sub
    Public Sub AnteriorModulos()
        VerificarDatosModulos()
        If Ubicacion <> 0 Then
            Me.BindingContext(dsModulos, "Table").Position = Me.Ubicacion - 1
            Ubicacion = 0
        Else
            Me.BindingContext(dsModulos, "Table").Position -= 1
        End If
        AsignarDataBindsModulos(dsModulos)
    End Sub
    Public Sub HabilitarModulos()
        Label7.Text = ""
        Me.Button3.Enabled = True
        Me.Button4.Enabled = True
        Me.CheckBox1.Enabled = True
        Me.CheckBox2.Enabled = True
        Me.CheckBox3.Enabled = True
        Me.CheckBox4.Enabled = True
        Me.CheckBox5.Enabled = True
        Me.CheckBox6.Enabled = True
        Me.CheckBox7.Enabled = True
        Me.CheckBox8.Enabled = True
        Me.CheckBox9.Enabled = True
    End Sub
    Public Sub DesHabilitarModulos()
        Label7.Text = ""
        Me.Button3.Enabled = False
        Me.Button4.Enabled = False
        Me.CheckBox1.Enabled = False
        Me.CheckBox2.Enabled = False
        Me.CheckBox3.Enabled = False
        Me.CheckBox4.Enabled = False
        Me.CheckBox5.Enabled = False
        Me.CheckBox6.Enabled = False
        Me.CheckBox7.Enabled = False
        Me.CheckBox8.Enabled = False
        Me.CheckBox9.Enabled = False
    End Sub
    Private Sub Label7_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label7.TextChanged
        If Label7.Text = "" Then
            Label7.Visible = False
        Else
            Label7.Visible = True
        End If
    End Sub
    Private Sub AsignarDataBindsModulosUsuarios(ByVal dsModuloUsuario As DataSet)

        txtSelect.DataBindings.Clear()
        txtInsert.DataBindings.Clear()
        txtUpdate.DataBindings.Clear()
        txtDelete.DataBindings.Clear()
        txtImprimir.DataBindings.Clear()
        txtVencidas.DataBindings.Clear()
        txtLimiteCredito.DataBindings.Clear()
        txtDescuentos.DataBindings.Clear()
        txtAnular.DataBindings.Clear()
        Ver_Check3()

        txtSelect.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.SELECTS"))
        txtInsert.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.INSERTS"))
        txtUpdate.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.UPDATES"))
        txtDelete.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.DELETES"))

        txtImprimir.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.PRINTS"))
        txtLimiteCredito.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.LIMITECREDITO"))
        txtVencidas.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.VENCIDAS"))
        txtDescuentos.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.DESCS"))
        txtAnular.DataBindings.Add(New Binding("Text", dsModuloUsuario, "Table.ANULAR"))

        Poner_Check()


    End Sub
    Public Sub Poner_Check()

        If Val(txtSelect.Text.Trim) = 1 Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False

        End If
        If Val(txtInsert.Text.Trim) = 1 Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False

        End If
        If Val(txtUpdate.Text.Trim) = 1 Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False

        End If
        If Val(txtDelete.Text.Trim) = 1 Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False

        End If
        If Val(txtImprimir.Text.Trim) = 1 Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False

        End If
        If Val(txtVencidas.Text.Trim) = 1 Then
            CheckBox6.Checked = True
        Else
            CheckBox6.Checked = False

        End If
        If Val(txtLimiteCredito.Text.Trim) = 1 Then
            CheckBox7.Checked = True
        Else
            CheckBox7.Checked = False

        End If
        If Val(txtDescuentos.Text.Trim) = 1 Then
            CheckBox8.Checked = True
        Else
            CheckBox8.Checked = False

        End If

        If Val(txtAnular.Text.Trim) = 1 Then
            CheckBox9.Checked = True
        Else
            CheckBox9.Checked = False

        End If
    End Sub
    Public Sub Ver_Check()

        If CheckBox1.Checked Then
            txtSelect.Text = 1
        Else
            txtSelect.Text = 0

        End If
        If CheckBox2.Checked Then
            txtInsert.Text = 1
        Else
            txtInsert.Text = 0

        End If
        If CheckBox3.Checked Then
            txtUpdate.Text = 1
        Else
            txtUpdate.Text = 0

        End If
        If CheckBox4.Checked Then
            txtDelete.Text = 1
        Else
            txtDelete.Text = 0

        End If
        If CheckBox5.Checked Then
            txtImprimir.Text = 1
        Else
            txtImprimir.Text = 0

        End If
        If CheckBox6.Checked Then
            txtVencidas.Text = 1
        Else
            txtVencidas.Text = 0

        End If
        If CheckBox7.Checked Then
            txtLimiteCredito.Text = 1
        Else
            txtLimiteCredito.Text = 0

        End If
        If CheckBox8.Checked Then
            txtDescuentos.Text = 1
        Else
            txtDescuentos.Text = 0

        End If
        If CheckBox9.Checked Then
            txtAnular.Text = 1
        Else
            txtAnular.Text = 0

        End If

    End Sub
    Public Sub Ver_Check2()

        txtSelect.Text = 1
        txtInsert.Text = 1
        txtUpdate.Text = 1
        txtDelete.Text = 1
        txtImprimir.Text = 1
        txtVencidas.Text = 1
        txtLimiteCredito.Text = 1
        txtDescuentos.Text = 1
        txtAnular.Text = 1

    End Sub
    Public Sub Ver_Check3()
        txtSelect.Text = 0
        txtInsert.Text = 0
        txtUpdate.Text = 0
        txtDelete.Text = 0
        txtImprimir.Text = 0
        txtVencidas.Text = 0
        txtLimiteCredito.Text = 0
        txtDescuentos.Text = 0
        txtAnular.Text = 0

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        AnteriorSistemas()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        SiguienteSistemas()
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        AnteriorModulos()
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        SiguienteModulos()
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then Me.TextBox3.Focus()
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then Me.TextBox4.Focus()
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then Me.comboNivel.Focus()
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    Private Sub comboNivel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Key As Short
        Key = Asc(e.KeyChar)
        Dim permitidos
        permitidos = Chr(Keys.Back) + Chr(Keys.Return)
        If InStr(permitidos, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                If Me.cmdGrabar.Enabled = True Then
                    Me.cmdGrabar.Focus()
                Else
                    Me.cmdNuevo.Focus()

                End If
            End If
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.comboNivel.Focus()
            Case Keys.Down
                Me.TextBox3.Focus()
        End Select
    End Sub
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox2.Focus()
            Case Keys.Down
                Me.TextBox4.Focus()
        End Select
    End Sub
    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox3.Focus()
            Case Keys.Down
                Me.comboNivel.Focus()
        End Select
    End Sub
    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub
    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()

    End Sub
    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub
    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub
    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub
    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub
    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub
    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub
    Private Sub cmdBuscarCodigo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscarCodigo.Click
        Buscar()
    End Sub
    Public Sub Nuevo()
        Try
            Limpiar()
            DeshabilitarBotones()
            cmdGrabar.Text = "&Grabar"
            TextBox2.Focus()
            Label2.BackColor = Label1.BackColor
            cmdGrabar1.Enabled = False
            Me.comboNivel.SelectedIndex = 0
        Catch ex As Exception
        Finally

        End Try

    End Sub

    Public Sub Modificar()
        Try
            TextBox2.Focus()
            DeshabilitarBotones()
            EstadoModificacion = False
            cmdGrabar.Text = "&Grabar Mod."
            Label2.Text = "Contraseña Actual"
            Label2.BackColor = Color.Red
            cmdGrabar1.Enabled = True

        Catch ex As Exception
        Finally

        End Try

    End Sub
    Private Sub Grabar()
        If TextBox2.Text.Length = 0 Then
            Mensaje("La descripción no puede quedar en blanco")
            TextBox2.Focus()
            Exit Sub
        End If
        If cmdGrabar.Text = "&Grabar" Then
            TextBox1.Text = Me.sentUsuario.Insertar( _
                EmpCodigo, TextBox2.Text.Trim, TextBox3.Text, _
                 comboNivel.SelectedIndex + 1, UsuCodigo)
            If TextBox1.Text > 0 Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no se ha guardado")
                Limpiar()
            End If
        End If
        If cmdGrabar.Text = "&Grabar Mod." Or cmdGrabar.Text = "&Grabar Mod.." Then
            If Me.sentUsuario.Modificar( _
                TextBox1.Text.Trim, EmpCodigo, _
                TextBox2.Text.Trim, TextBox3.Text, _
                comboNivel.SelectedIndex + 1, UsuCodigo) = True Then
                Mensaje("Registro Modificado")
            Else
                Mensaje("El registro no se ha modificado")
            End If
        End If
        TextBox2.ReadOnly = False
        HabilitarBotones()
        cmdNuevo.Focus()

        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True

        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"

        Else
            Limpiar()

            VerificarDatos()
            Me.BindingContext(ds, "Table").Position = Me.BindingContext(ds, "Table").Count - 1
            AsignarDataBinds(ds)
        End If
    End Sub
    Public Sub Cancelar()
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        End If
        Limpiar()
        cmdNuevo.Focus()
        HabilitarBotones()
        CargarDatos = True
        VerificarDatos()
        Label2.BackColor = Label1.BackColor
        cmdGrabar1.Enabled = False
    End Sub

    Public Sub Eliminar()
        Dim msj As New frmMensaje
        msj.lblMensaje.Text = "Esta seguro de eliminar al Usuario " & TextBox2.Text & "?"
        msj.ShowDialog()
        If msj.DialogResult = DialogResult.Yes Then
            If Me.sentUsuario.Eliminar(TextBox1.Text, EmpCodigo) = True Then
                Limpiar()
                CargarDatos = True
                VerificarDatos()
                Mensaje("Registro Eliminado")
            Else
                Mensaje("El registro no se ha Eliminado")
            End If
        End If
        msj.Dispose()
        cmdNuevo.Focus()

    End Sub
    Public Sub Siguiente()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position += 1
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub
    Public Sub Anterior()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position -= 1
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub
    Public Sub Ultimo()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position = Me.BindingContext(ds, "Table").Count - 1
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub
    Public Sub Primero()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position = 0
        AsignarDataBinds(ds)
        Label2.BackColor = Label1.BackColor
    End Sub

    Public Sub Buscar()

        Dim byCod As New BuscarCodigo
        Dim BusFun As New Funcion.Funcion
        CodigoBus = "CODUSUARIO"
        DescripcionBus = "DESUSUARIO"
        NumCodigoBus = "NIVELCUENTA"
        NombretablaBus = "USUARIO"
        byCod.Text = "Usuario"
        byCod.ShowDialog()
        If byCod.DialogResult = DialogResult.OK Then
            Dim objResultado As parametros = byCod.ResultadoBusqueda
            TextBox1.Text = objResultado.CodBuscar
            AsignarDataBindsBuscarCodigo(objResultado.CodBuscar)
            SiguienteSistemas()
            TextBox5.Focus()

        End If
        byCod.Dispose()

    End Sub
    Private Sub AsignarDataBindsBuscarCodigo(ByVal parametro_busqueda As Long)
        CargarDatosSistemas = True
        CargarDatosModulos = True
        TextBox2.DataBindings.Clear()
        TextBox5.DataBindings.Clear()
        TextBox6.DataBindings.Clear()
        TextBox7.DataBindings.Clear()
        TextBox8.DataBindings.Clear()
        dsMover.Dispose()
        dsMover.Clear()
        dsMover = Me.sentUsuario.DsRecorrerUsuarioDescripcion(Val(parametro_busqueda))

        TextBox2.DataBindings.Add(New Binding("Text", dsMover, "Table.DESUSUARIO"))
        TextBox7.DataBindings.Add(New Binding("Text", dsMover, "Table.PASSUSUARIO"))
        TextBox8.DataBindings.Add(New Binding("Text", dsMover, "Table.NIVELCUENTA"))


    End Sub
    Public Sub VerificarDatos()

        If CargarDatos Then
            ds.Clear()
            TextBox3.Text = ""
            TextBox4.Text = ""
            ds = Me.sentUsuario.DsRecorrerUsuario(EmpCodigo)
            AsignarDataBinds(ds)
            CargarDatos = False
        End If
    End Sub
    Private Sub AsignarDataBinds(ByVal ds As DataSet)

        CargarDatosSistemas = True
        CargarDatosModulos = True
        Limpiar()

        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()

        TextBox7.DataBindings.Clear()
        TextBox8.DataBindings.Clear()

        TextBox1.DataBindings.Add(New Binding("Text", ds, "Table.CODUSUARIO"))
        dsMover.Dispose()
        dsMover.Clear()
        dsMover = Me.sentUsuario.DsRecorrerUsuarioDescripcion(Val(TextBox1.Text))
        TextBox2.DataBindings.Add(New Binding("Text", dsMover, "Table.DESUSUARIO"))

        TextBox7.DataBindings.Add(New Binding("Text", dsMover, "Table.PASSUSUARIO"))
        TextBox8.DataBindings.Add(New Binding("Text", dsMover, "Table.NIVELCUENTA"))
        SiguienteSistemas()
    End Sub
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        If cmdGrabar.Enabled = True Then
            If TextBox4.Text <> TextBox3.Text Then
                Mensaje("La contraseña ingresada no es igual, vuelva a introducirla")
                TextBox3.Text = ""
                TextBox4.Text = ""
                TextBox3.Focus()
            Else

            End If
        End If
    End Sub
    Private Sub TextBox8_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged
        Try
            If IsNumeric(TextBox8.Text) Then
                comboNivel.SelectedIndex = Val(TextBox8.Text) - 1
            End If
        Catch
        End Try

    End Sub
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If cmdGrabar.Text = "&Grabar Mod.." And EstadoModificacion = False Then
            If TextBox3.Text.Trim <> TextBox7.Text.Trim Then
                Mensaje("La contraseña ingresada no es correcta")
                TextBox3.Text = ""
                TextBox4.Text = ""
                TextBox3.Focus()
            Else
                EstadoModificacion = True
                Label2.Text = "Nueva Contraseña"
                Label2.BackColor = Label1.BackColor
                TextBox3.Text = ""
                Mensaje("Ingrese ahora su nueva contraseña")
                TextBox3.Focus()
            End If
        End If

    End Sub
    Private Sub TextBox3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.GotFocus
        If cmdGrabar.Text = "&Grabar Mod." And EstadoModificacion = False Then
            cmdGrabar.Text = "&Grabar Mod.."
            Label2.Text = "Contraseña Actual"
            Label2.BackColor = Color.Red
            Mensaje("Ingrese su contraseña actual, para luego poder modificarla")
            TextBox3.Focus()
        End If
    End Sub
    Private Sub CmdGrabar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar1.Click
        condicion = False
        Ver_Check()
        CargarDatosModulos = True

        Ubicacion = Me.BindingContext(dsModulos, "Table").Position
        If Me.sentUsuario.ExisteModuloUsuario(TextBox5.Text, TextBox1.Text, Label7.Tag, EmpCodigo) Then
            If Me.sentUsuario.ModificarModulosUsuario( _
                Label7.Tag, TextBox1.Text, _
                txtSelect.Text, txtInsert.Text, _
                txtUpdate.Text, txtDelete.Text, _
                txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) = True Then
                Mensaje("Modificaciones Establecidas con éxito")
            Else
                Mensaje("Ocurrió un error al establecer las modificaciones")
            End If

        Else
            If Me.sentUsuario.InsertarModulosUsuario( _
                Label7.Tag, TextBox1.Text, _
                txtSelect.Text, txtInsert.Text, _
                txtUpdate.Text, txtDelete.Text, _
                txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) = True Then
                Mensaje("Regristro grabado con éxito")
            Else
                Mensaje("Ocurrió un error al insertar esta modificación")
            End If
        End If

        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True
        Me.HabilitarBotones()
        TextBox2.ReadOnly = False

        cmdNuevo.Focus()

        Desabilitar_checkboxes()

    End Sub
    Private Sub Desabilitar_checkboxes()
        FlatCheckBox1.Checked = False
        FlatCheckBox2.Checked = False
    End Sub
    Private Sub cmdContrasena_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContrasena.Click
        If UsuNivel = 1 Then
            If TextBox3.PasswordChar = "*" Then
                TextBox3.PasswordChar = ""
                TextBox3.Text = TextBox7.Text
            Else
                TextBox3.Text = ""
                TextBox3.PasswordChar = "*"
            End If
        End If
    End Sub
    Private Sub TextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        If TextBox3.Text = "" Then
            TextBox3.PasswordChar = "*"
        End If
    End Sub
    Public Sub VerificarDatosModulosUsuarios()
        If CargarDatosModulosUsuarios Then
            dsModulosUsuarios.Clear()
            dsModulosUsuarios = Me.sentUsuario.DsRecorrerModulosUsuarios(TextBox5.Tag, TextBox1.Text, Label7.Tag, EmpCodigo)
            CargarDatosModulosUsuarios = False
            Poner_Check()
        End If
    End Sub
    Public Sub cargarModulosUsuarios()
        Dim formAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim formAssemblyPath As String = formAssembly.Location
        Dim dir_Aplicacion As String = formAssemblyPath
        dir_Aplicacion = System.IO.Path.GetDirectoryName(formAssemblyPath)
        Dim myfileinfo As System.IO.FileInfo
        myfileinfo = New System.IO.FileInfo(dir_Aplicacion & "\" & "ElriVo.xml")
        Dim key As String, value As String, cod As String
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(myfileinfo.FullName)
        Dim xmlNode As Xml.XmlNode
        For Each xmlNode In xmlDoc("configuration")("Modulos")
            If xmlNode.Name = "add" Then

                key = xmlNode.Attributes.GetNamedItem("key").Value.ToString()
                value = xmlNode.Attributes.GetNamedItem("value").Value.ToString()
                cod = xmlNode.Attributes.GetNamedItem("cod").Value.ToString()

                If Not sentFuncion.ModulosExiste(cod, value, TextBox1.Text) Then

                End If
            End If
        Next
    End Sub
    Private Sub Zoom2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom2.Click
        BuscarCodigoModulos()
    End Sub
    Public Sub BuscarCodigoModulos()
        Dim dsModulos2 As DataSet = New DataSet

        BuscarCodigo_producto("MODULOS M,  SISTEMAS S", "M.DESMODULO", "M.CODMODULO", "M.CODMODULO", 2)

        TextBox10.DataBindings.Clear()
        dsModulos2.Dispose()
        dsModulos2.Clear()
        dsModulos2 = sentFuncion.DsRecorrerTabla("CODMODULO", "MODULOS", "CODMODULO", campo_clave_tablas, EmpCodigo)

        TextBox10.DataBindings.Add(New Binding("Tag", dsModulos2, "Table.NUMCODIGO"))
        TextBox10.DataBindings.Add(New Binding("Text", dsModulos2, "Table.NUMCODIGO"))
        AsignarDataBindsModulosBuscarCodigo(TextBox10.Tag)
    End Sub

    Public Sub BuscarCodigo_producto(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal orden As Long = 0)
        Dim byCod As New BuscarCodigo
        Dim BusFun As New Funcion.Funcion
        campo_clave_tablas = 0

        CodigoBus = nombre_campo_codigo
        DescripcionBus = nombre_campo_descripcion
        NumCodigoBus = nombre_campo_numcodigo
        NombretablaBus = nombre_tabla

        Dim sentencia As String = " M.CODSISTEMAS = S.CODSISTEMAS AND M.CODSISTEMAS = " & Val(TextBox5.Tag) & " AND M.CODEMPRESA = "

        byCod.Text = nombre_tabla
        byCod.sentencia_where = sentencia

        byCod.ShowDialog()
        If byCod.DialogResult = DialogResult.OK Then
            Dim objResultado As parametros = byCod.ResultadoBusqueda
            campo_clave_tablas = objResultado.CodBuscar
        End If
        byCod.Dispose()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHabilitar.Click
        Ver_Check2()
        CargarDatosModulos = True
        Dim i As Integer
        Dim cod_modulo As Long
        For i = 0 To dsModulos.Tables("Table").Rows.Count - 1
            cod_modulo = dsModulos.Tables("Table").Rows(i).Item("codmodulo")
            If Me.sentUsuario.ExisteModuloUsuario(TextBox5.Text, TextBox1.Text, cod_modulo, EmpCodigo) Then
                If Me.sentUsuario.ModificarModulosUsuario( _
                    cod_modulo, TextBox1.Text, _
                    txtSelect.Text, txtInsert.Text, _
                    txtUpdate.Text, txtDelete.Text, _
                    txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    habilitar_checkbox()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If

            Else
                If Me.sentUsuario.InsertarModulosUsuario( _
                    cod_modulo, TextBox1.Text, _
                    txtSelect.Text, txtInsert.Text, _
                    txtUpdate.Text, txtDelete.Text, _
                    txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) = True Then
                    Mensaje("Regristro grabado con éxito")

                Else
                    Mensaje("Ocurrió un error al insertar esta modificación")
                End If
            End If

        Next

        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True
        Me.HabilitarBotones()
        TextBox2.ReadOnly = False

        cmdNuevo.Focus()
    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeshabilitar.Click

        Ver_Check3()
        CargarDatosModulos = True
        Dim i As Integer
        Dim cod_modulo As Long
        For i = 0 To dsModulos.Tables("Table").Rows.Count - 1
            cod_modulo = dsModulos.Tables("Table").Rows(i).Item("codmodulo")
            If Me.sentUsuario.ExisteModuloUsuario(TextBox5.Text, TextBox1.Text, cod_modulo, EmpCodigo) Then
                If Me.sentUsuario.ModificarModulosUsuario( _
                    cod_modulo, TextBox1.Text, _
                    txtSelect.Text, txtInsert.Text, _
                    txtUpdate.Text, txtDelete.Text, _
                    txtImprimir.Text, txtVencidas.Text, txtLimiteCredito.Text, txtDescuentos.Text, txtAnular.Text, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    desabilitar_checkbox()
                    AnteriorModulos()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            End If

        Next

        CargarDatos = True
        CargarDatosSistemas = True
        CargarDatosModulos = True
        Me.HabilitarBotones()
        TextBox2.ReadOnly = False

        cmdNuevo.Focus()
    End Sub
    Private Sub desabilitar_checkbox()
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
        CheckBox4.Checked = False
        CheckBox5.Checked = False
        CheckBox6.Checked = False
        CheckBox7.Checked = False
        CheckBox8.Checked = False
        CheckBox9.Checked = False
        FlatCheckBox1.Checked = False
        FlatCheckBox2.Checked = True

    End Sub
    Private Sub habilitar_checkbox()
        CheckBox1.Checked = True
        CheckBox2.Checked = True
        CheckBox3.Checked = True
        CheckBox4.Checked = True
        CheckBox5.Checked = True
        CheckBox6.Checked = True
        CheckBox7.Checked = True
        CheckBox8.Checked = True
        CheckBox9.Checked = True

        FlatCheckBox1.Checked = True
        FlatCheckBox2.Checked = False

    End Sub
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If Key = 13 Then
            Me.TextBox6.Focus()
        End If
        If Key = 42 Then
            Dim dsSistemas1 As DataSet = New DataSet
            Buscar_tabla("SISTEMAS", "RTRIM(DESSISTEMAS)", "CODSISTEMAS", "NUMSISTEMAS", 2)


            TextBox5.DataBindings.Clear()
            TextBox6.DataBindings.Clear()
            dsSistemas1.Dispose()
            dsSistemas1.Clear()
            dsSistemas1 = sentFuncion.DsRecorrerTabla("CODSISTEMAS", "SISTEMAS", "CODSISTEMAS", campo_clave_tablas, EmpCodigo)

            TextBox5.DataBindings.Add(New Binding("Tag", dsSistemas1, "Table.NUMCODIGO"))
            TextBox5.Text = sentFuncion.Descripcion_Tabla("RTRIM(NUMSISTEMAS)", "SISTEMAS", "CODSISTEMAS", TextBox5.Tag, EmpCodigo)
            TextBox6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESSISTEMAS)", "SISTEMAS", "CODSISTEMAS", TextBox5.Tag, EmpCodigo)
            If TextBox5.Text = "0" Then TextBox5.Text = ""
            If TextBox6.Text = "0" Then TextBox6.Text = ""
            actualizar_sistemas()
            Label8.Visible = False
            e.Handled = True
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    Public Sub Buscar_tabla(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal orden As Long = 0)
        Dim byCod As New BuscarCodigo
        Dim BusFun As New Funcion.Funcion
        campo_clave_tablas = 0
        CodigoBus = nombre_campo_codigo
        NumCodigoBus = nombre_campo_numcodigo
        DescripcionBus = nombre_campo_descripcion
        NombretablaBus = nombre_tabla
        byCod.Text = nombre_tabla
        byCod.ShowDialog()
        If byCod.DialogResult = DialogResult.OK Then
            Dim objResultado As parametros = byCod.ResultadoBusqueda
            campo_clave_tablas = objResultado.CodBuscar
        End If
        byCod.Dispose()
    End Sub

    Private Sub FlatCheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlatCheckBox1.CheckedChanged

        If FlatCheckBox1.Checked Then
            habilitar_checkbox()
        End If

    End Sub
    Private Sub FlatCheckBox2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlatCheckBox2.CheckedChanged
        If FlatCheckBox2.Checked Then
            desabilitar_checkbox()

        End If

    End Sub


End Class
