Partial Public Class Empleado
	Inherits System.Windows.Forms.Form
	Friend WithEvents Label37 As System.Windows.Forms.Label
	Friend WithEvents TextBox19 As System.Windows.Forms.TextBox
	Friend WithEvents Label38 As System.Windows.Forms.Label
	Friend WithEvents Label39 As System.Windows.Forms.Label
	Friend WithEvents TextBox20 As System.Windows.Forms.TextBox
	Friend WithEvents Label40 As System.Windows.Forms.Label
	Friend WithEvents Label41 As System.Windows.Forms.Label
	Friend WithEvents TextBox21 As System.Windows.Forms.TextBox
	Friend WithEvents Label42 As System.Windows.Forms.Label
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents Label43 As System.Windows.Forms.Label
	Friend WithEvents TextBox22 As System.Windows.Forms.TextBox
	Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
	Friend WithEvents Label44 As System.Windows.Forms.Label
	Friend WithEvents TextBox23 As System.Windows.Forms.TextBox
	Friend WithEvents Label45 As System.Windows.Forms.Label
	Friend WithEvents Label46 As System.Windows.Forms.Label
	Friend WithEvents TextBox24 As System.Windows.Forms.TextBox
	Friend WithEvents Label47 As System.Windows.Forms.Label
	Friend WithEvents Label48 As System.Windows.Forms.Label
	Friend WithEvents Actualizar As System.Windows.Forms.Button
	Friend WithEvents Borrar As System.Windows.Forms.Button
	Friend WithEvents Ocultar As System.Windows.Forms.Button
	Friend WithEvents Label49 As System.Windows.Forms.Label
	Friend WithEvents TextBox25 As System.Windows.Forms.TextBox
	Friend WithEvents cmdImagen As System.Windows.Forms.Button
	Friend WithEvents cmdGenerales As System.Windows.Forms.Button
	Friend WithEvents cmdIPS As System.Windows.Forms.Button
    Friend WithEvents cmdHijos As System.Windows.Forms.Button
    Friend WithEvents Panel0 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
	Friend WithEvents cmdEmpresa As System.Windows.Forms.Button
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Label50 As System.Windows.Forms.Label
	Friend WithEvents Label51 As System.Windows.Forms.Label
	Friend WithEvents Label52 As System.Windows.Forms.Label
	Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents TextBox26 As System.Windows.Forms.TextBox
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents dgHijos As System.Windows.Forms.DataGrid

    'Requerido por el Diseñador de Windows Forms. The form's plainest layout: the code, name and
    'surname always shown; the buttons on the right; below them the panel that cmdGenerales,
    'cmdEmpresa, cmdIPS, cmdHijos or cmdImagen shows (Panel1, 2, 3, 4, 0); beside it the summary
    '(Panel6) and, over it, the child editor (Panel5).
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Tool1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker
        Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker
        Me.FlatCheckBox1 = New vbWindowsUI.FlatCheckBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.dgHijos = New System.Windows.Forms.DataGrid
        Me.Fecha1 = New Fecha
        Me.Fecha2 = New Fecha
        Me.Fecha3 = New Fecha
        Me.Fecha4 = New Fecha
        Me.Fecha5 = New Fecha
        Me.Panel0 = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.cmdNuevo = New System.Windows.Forms.Button
        Me.cmdModificar = New System.Windows.Forms.Button
        Me.cmdGrabar = New System.Windows.Forms.Button
        Me.cmdCancelar = New System.Windows.Forms.Button
        Me.cmdEliminar = New System.Windows.Forms.Button
        Me.cmdBuscar = New System.Windows.Forms.Button
        Me.cmdPrimero = New System.Windows.Forms.Button
        Me.cmdAnterior = New System.Windows.Forms.Button
        Me.cmdSiguiente = New System.Windows.Forms.Button
        Me.cmdUltimo = New System.Windows.Forms.Button
        Me.cmdReporte = New System.Windows.Forms.Button
        Me.cmdGenerales = New System.Windows.Forms.Button
        Me.cmdEmpresa = New System.Windows.Forms.Button
        Me.cmdIPS = New System.Windows.Forms.Button
        Me.cmdHijos = New System.Windows.Forms.Button
        Me.cmdImagen = New System.Windows.Forms.Button
        Me.Actualizar = New System.Windows.Forms.Button
        Me.Borrar = New System.Windows.Forms.Button
        Me.Ocultar = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.TextBox14 = New System.Windows.Forms.TextBox
        Me.TextBox15 = New System.Windows.Forms.TextBox
        Me.TextBox16 = New System.Windows.Forms.TextBox
        Me.TextBox17 = New System.Windows.Forms.TextBox
        Me.TextBox18 = New System.Windows.Forms.TextBox
        Me.TextBox19 = New System.Windows.Forms.TextBox
        Me.TextBox20 = New System.Windows.Forms.TextBox
        Me.TextBox21 = New System.Windows.Forms.TextBox
        Me.TextBox22 = New System.Windows.Forms.TextBox
        Me.TextBox23 = New System.Windows.Forms.TextBox
        Me.TextBox24 = New System.Windows.Forms.TextBox
        Me.TextBox25 = New System.Windows.Forms.TextBox
        Me.TextBox26 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label39 = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.Label41 = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.Label43 = New System.Windows.Forms.Label
        Me.Label44 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.Label48 = New System.Windows.Forms.Label
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.Label52 = New System.Windows.Forms.Label
        Me.Label53 = New System.Windows.Forms.Label
        Me.Label54 = New System.Windows.Forms.Label
        Me.Label55 = New System.Windows.Forms.Label
        Me.Label56 = New System.Windows.Forms.Label
        Me.Label57 = New System.Windows.Forms.Label
        Me.Label58 = New System.Windows.Forms.Label
        Me.Label59 = New System.Windows.Forms.Label
        Me.Label60 = New System.Windows.Forms.Label
        Me.Label61 = New System.Windows.Forms.Label
        Me.Label62 = New System.Windows.Forms.Label
        Me.Label63 = New System.Windows.Forms.Label
        Me.Label64 = New System.Windows.Forms.Label
        Me.Label65 = New System.Windows.Forms.Label
        Me.Label66 = New System.Windows.Forms.Label
        Me.Label67 = New System.Windows.Forms.Label
        Me.Label68 = New System.Windows.Forms.Label
        Me.Label69 = New System.Windows.Forms.Label
        Me.Label70 = New System.Windows.Forms.Label
        Me.Label71 = New System.Windows.Forms.Label
        Me.Label72 = New System.Windows.Forms.Label
        Me.Label73 = New System.Windows.Forms.Label
        Dim n As Integer
        CType(Me.dgHijos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Always shown: code, name, surname, observation, the buttons and the panel buttons
        '
        Fila(Me, 10, Label1, "Código", TextBox1, 100)
        Fila(Me, 34, Label2, "Nombre", TextBox2, 250)
        Fila(Me, 58, Label3, "Apellido", TextBox3, 250)
        Fila(Me, 82, Label37, "Observación", TextBox19, 350)
        Dim boton As System.Windows.Forms.Button
        n = 0
        For Each boton In New System.Windows.Forms.Button() {cmdGenerales, cmdEmpresa, cmdIPS, cmdHijos, cmdImagen}
            Poner(Me, boton, New String() {"Generales", "Empresa", "IPS", "Hijos", "Imagen"}(n), 8 + 98 * n, 112, 94, 23)
            n += 1
        Next
        n = 0
        For Each boton In New System.Windows.Forms.Button() {cmdNuevo, cmdModificar, cmdGrabar, cmdCancelar, cmdEliminar, cmdBuscar, cmdPrimero, cmdAnterior, cmdSiguiente, cmdUltimo, cmdReporte}
            Poner(Me, boton, New String() {"&Nuevo", "&Modificar", "&Grabar", "&Cancelar", "&Eliminar", "&Buscar", "&Primero", "&Anterior", "&Siguiente", "&Ultimo", "&Reporte"}(n), 752, 10 + 24 * n, 96, 23)
            boton.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
            n += 1
        Next
        Me.TopLeftColor.Color = System.Drawing.Color.Ivory
        Me.BottomRightColor.Color = System.Drawing.Color.DarkSeaGreen
        Poner(Me, TopLeftColor, "", 0, 0, 12, 12)
        Poner(Me, BottomRightColor, "", 846, 476, 12, 12)
        Me.TopLeftColor.TextDisplayed = False
        Me.BottomRightColor.TextDisplayed = False
        Me.BottomRightColor.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        '
        'Panel5 (child editor), over Panel6 (summary)
        '
        Poner(Me, Panel5, "", 506, 8, 240, 150)
        Poner(Panel5, Label48, "Hijo", 8, 8, 224)
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Fila(Panel5, 34, Label46, "Nombre", TextBox24, 150, Nothing, 70)
        Fila(Panel5, 58, Label44, "Sexo", TextBox23, 40, Label45, 70)
        Fila(Panel5, 82, Label47, "Nacimiento", Fecha5, 80, Nothing, 70)
        Poner(Panel5, Actualizar, "&Actualizar", 8, 116, 72, 23)
        Poner(Panel5, Borrar, "&Borrar", 84, 116, 72, 23)
        Poner(Panel5, Ocultar, "&Ocultar", 160, 116, 72, 23)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Poner(Me, Panel6, "", 506, 8, 240, 470)
        Poner(Panel6, Label32, "Resumen", 8, 8, 224)
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        n = 0
        Dim valores() As System.Windows.Forms.Label = {Label51, Label53, Label55, Label57, Label59, Label61, Label63, Label65, Label67, Label69, Label71}
        For Each titulo As System.Windows.Forms.Label In New System.Windows.Forms.Label() {Label50, Label52, Label54, Label56, Label58, Label60, Label62, Label64, Label66, Label68, Label70}
            Poner(Panel6, titulo, New String() {"DNI", "Fecha de nacimiento", "Fecha de ingreso", "Estado civil", "Nacionalidad", "Sexo", "Profesión", "Departamento", "División", "Cargo", "Cantidad de hijos"}(n), 8, 30 + 36 * n, 224, 16)
            Poner(Panel6, valores(n), "", 16, 46 + 36 * n, 216, 16)
            n += 1
        Next
        '
        'Panel0: the photo
        '
        Poner(Me, Panel0, "", 8, 140, 490, 340)
        Poner(Panel0, PictureBox1, "", 8, 8, 240, 280)
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Poner(Panel0, Label38, "Haga clic en la foto para verla o elegir otra", 256, 8, 220, 40)
        '
        'Panel1: generales
        '
        Poner(Me, Panel1, "", 8, 140, 490, 340)
        Fila(Panel1, 8, Label4, "DNI", TextBox4, 150)
        Fila(Panel1, 32, Label5, "Teléfono", TextBox5, 150)
        Fila(Panel1, 56, Label6, "Celular", TextBox6, 150)
        Fila(Panel1, 80, Label49, "Dirección", TextBox25, 340)
        Fila(Panel1, 104, Label17, "Fecha de nacimiento", Fecha1, 80)
        Fila(Panel1, 128, Label18, "Fecha de ingreso", Fecha2, 80)
        Fila(Panel1, 152, Label19, "Fecha de salida", Fecha3, 80)
        Fila(Panel1, 176, Label7, "Estado civil", TextBox7, 60, Label8)
        Fila(Panel1, 200, Label9, "Nacionalidad", TextBox8, 60, Label10)
        Fila(Panel1, 224, Label11, "Sexo", TextBox9, 60, Label12)
        Fila(Panel1, 248, Label13, "Nivel de estudios", TextBox10, 60, Label14)
        Fila(Panel1, 272, Label15, "Profesión", TextBox11, 60, Label16)
        '
        'Panel2: empresa
        '
        Poner(Me, Panel2, "", 8, 140, 490, 340)
        Poner(Panel2, Label27, "Datos de la empresa", 8, 8, 300)
        Fila(Panel2, 32, Label20, "Departamento", TextBox12, 60, Label21)
        Fila(Panel2, 56, Label22, "División", TextBox13, 60, Label23)
        Fila(Panel2, 80, Label28, "Cargo", TextBox15, 60, Label29)
        Fila(Panel2, 104, Label30, "Categoría", TextBox16, 60, Label31)
        Fila(Panel2, 128, Label33, "Tipo de salario", TextBox17, 60, Label34)
        Fila(Panel2, 152, Label35, "Tipo de liquidación", TextBox18, 60, Label36)
        Fila(Panel2, 176, Label39, "Cliente", TextBox20, 60, Label40)
        Fila(Panel2, 200, Label41, "Cobrador", TextBox21, 60, Label42)
        Fila(Panel2, 224, Label72, "Vendedor", TextBox26, 60, Label73)
        '
        'Panel3: IPS
        '
        Poner(Me, Panel3, "", 8, 140, 490, 340)
        Poner(Panel3, Label26, "Instituto de Previsión Social", 8, 8, 300)
        Fila(Panel3, 32, Label24, "Fecha de ingreso a IPS", Fecha4, 80)
        Fila(Panel3, 56, Label25, "Número de IPS", TextBox14, 150)
        Poner(Panel3, FlatCheckBox1, "Bonificación", 134, 80, 150)
        '
        'Panel4: hijos
        '
        Poner(Me, Panel4, "", 8, 140, 490, 340)
        Fila(Panel4, 8, Label43, "Cantidad de hijos", TextBox22, 40)
        Me.TextBox22.ReadOnly = True
        Poner(Panel4, LinkLabel1, "Agregar o modificar hijos", 200, 10, 200)
        Poner(Panel4, dgHijos, "", 0, 36, 490, 300)
        Me.dgHijos.BackgroundColor = System.Drawing.Color.Silver
        Me.dgHijos.CaptionText = "Hijos"
        Me.dgHijos.DataMember = ""
        Me.dgHijos.ReadOnly = True
        Me.Panel0.Visible = False
        Me.Panel2.Visible = False
        Me.Panel3.Visible = False
        Me.Panel4.Visible = False
        Me.Panel5.Visible = False
        Me.Panel6.Visible = False
        Me.Panel5.BringToFront()
        ' Each control takes the name of its field.
        For Each campo As System.Reflection.PropertyInfo In GetType(Empleado).GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.DeclaredOnly)
            If GetType(System.Windows.Forms.Control).IsAssignableFrom(campo.PropertyType) Then CType(campo.GetValue(Me, Nothing), System.Windows.Forms.Control).Name = campo.Name
        Next
        '
        'Empleado
        '
        Me.ClientSize = New System.Drawing.Size(860, 490)
        Me.KeyPreview = True
        Me.Name = "Empleado"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Empleados"
        CType(Me.dgHijos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    ' Adds c to padre at (x, y); the order of the calls gives the tab order.
    Private Sub Poner(ByVal padre As System.Windows.Forms.Control, ByVal c As System.Windows.Forms.Control, ByVal texto As String, ByVal x As Integer, ByVal y As Integer, ByVal ancho As Integer, Optional ByVal alto As Integer = 20)
        c.Location = New System.Drawing.Point(x, y)
        c.Size = New System.Drawing.Size(ancho, alto)
        c.Text = texto
        c.TabIndex = padre.Controls.Count
        If TypeOf c Is System.Windows.Forms.Label OrElse TypeOf c Is System.Windows.Forms.Panel OrElse TypeOf c Is System.Windows.Forms.CheckBox Then c.BackColor = System.Drawing.Color.Transparent
        If TypeOf c Is System.Windows.Forms.TextBox Then CType(c, System.Windows.Forms.TextBox).BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        If TypeOf c Is System.Windows.Forms.Button Then
            c.BackColor = System.Drawing.Color.Transparent
            c.ForeColor = System.Drawing.Color.SteelBlue
            CType(c, System.Windows.Forms.Button).FlatStyle = System.Windows.Forms.FlatStyle.Popup
        End If
        padre.Controls.Add(c)
    End Sub

    ' One row of a panel: the caption on the left, the field, and the label of its description.
    Private Sub Fila(ByVal padre As System.Windows.Forms.Control, ByVal y As Integer, ByVal titulo As System.Windows.Forms.Label, ByVal texto As String, ByVal campo As System.Windows.Forms.Control, ByVal ancho As Integer, Optional ByVal descripcion As System.Windows.Forms.Label = Nothing, Optional ByVal anchoTitulo As Integer = 130)
        Poner(padre, titulo, texto, 0, y, anchoTitulo)
        titulo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Poner(padre, campo, "", anchoTitulo + 4, y, ancho)
        If Not descripcion Is Nothing Then
            Poner(padre, descripcion, "", anchoTitulo + ancho + 8, y, padre.Width - anchoTitulo - ancho - 12)
            descripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        End If
    End Sub
End Class
