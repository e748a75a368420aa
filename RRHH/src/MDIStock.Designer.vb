Partial Class MDIStock
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents VsNetMenuProvider1 As vbWindowsUI.VSNetMenuProvider
    Friend WithEvents MenuConfiguracion As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMadre As System.Windows.Forms.MenuItem
    Friend WithEvents MenuUsuarios As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEmp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEmpresa As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents MenuArchivos As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMovimientos As System.Windows.Forms.MenuItem
    Friend WithEvents MenuProcesos As System.Windows.Forms.MenuItem
    Friend WithEvents MenuInformes As System.Windows.Forms.MenuItem
    Friend WithEvents MenuVentana As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCerrar As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOrganizar As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCascada As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMosaico As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHorizontal As System.Windows.Forms.MenuItem
    Friend WithEvents MenuVertical As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAyuda As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAcercaDe As System.Windows.Forms.MenuItem
    Friend WithEvents MenuContenido As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMonedas As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrincipalSueldos As System.Windows.Forms.MainMenu
    Friend WithEvents MenuSueldos As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents WinPopup1 As WinPopup.WinPopup
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem39 As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents MenuItem51 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MDIStock))
        Me.VsNetMenuProvider1 = New vbWindowsUI.VSNetMenuProvider(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuSueldos = New System.Windows.Forms.MenuItem
        Me.MenuItem39 = New System.Windows.Forms.MenuItem
        Me.MenuConfiguracion = New System.Windows.Forms.MenuItem
        Me.MenuMadre = New System.Windows.Forms.MenuItem
        Me.MenuUsuarios = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuEmp = New System.Windows.Forms.MenuItem
        Me.MenuEmpresa = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuSalir = New System.Windows.Forms.MenuItem
        Me.MenuArchivos = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuMovimientos = New System.Windows.Forms.MenuItem
        Me.MenuProcesos = New System.Windows.Forms.MenuItem
        Me.MenuMonedas = New System.Windows.Forms.MenuItem
        Me.MenuInformes = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.MenuItem31 = New System.Windows.Forms.MenuItem
        Me.MenuItem51 = New System.Windows.Forms.MenuItem
        Me.MenuVentana = New System.Windows.Forms.MenuItem
        Me.MenuCerrar = New System.Windows.Forms.MenuItem
        Me.MenuOrganizar = New System.Windows.Forms.MenuItem
        Me.MenuCascada = New System.Windows.Forms.MenuItem
        Me.MenuMosaico = New System.Windows.Forms.MenuItem
        Me.MenuHorizontal = New System.Windows.Forms.MenuItem
        Me.MenuVertical = New System.Windows.Forms.MenuItem
        Me.MenuAyuda = New System.Windows.Forms.MenuItem
        Me.MenuAcercaDe = New System.Windows.Forms.MenuItem
        Me.MenuContenido = New System.Windows.Forms.MenuItem
        Me.MenuPrincipalSueldos = New System.Windows.Forms.MainMenu
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.WinPopup1 = New WinPopup.WinPopup
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'VsNetMenuProvider1
        '
        Me.VsNetMenuProvider1.ImageList = Me.ImageList1
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'MenuSueldos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuSueldos, -1)
        Me.MenuSueldos.Index = 0
        Me.MenuSueldos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem39, Me.MenuMadre, Me.MenuUsuarios, Me.MenuItem2, Me.MenuEmp, Me.MenuEmpresa, Me.MenuItem3, Me.MenuSalir})
        Me.MenuSueldos.OwnerDraw = True
        Me.MenuSueldos.Text = "Stock"
        '
        'MenuItem39
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem39, 1)
        Me.MenuItem39.Index = 0
        Me.MenuItem39.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuConfiguracion})
        Me.MenuItem39.OwnerDraw = True
        Me.MenuItem39.Text = "Configuración"
        '
        'MenuConfiguracion
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuConfiguracion, -1)
        Me.MenuConfiguracion.Index = 0
        Me.MenuConfiguracion.OwnerDraw = True
        Me.MenuConfiguracion.Text = "Sistema"
        '
        'MenuMadre
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuMadre, 14)
        Me.MenuMadre.Index = 1
        Me.MenuMadre.OwnerDraw = True
        Me.MenuMadre.Text = "Madre"
        '
        'MenuUsuarios
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuUsuarios, 9)
        Me.MenuUsuarios.Index = 2
        Me.MenuUsuarios.OwnerDraw = True
        Me.MenuUsuarios.Text = "Usuarios"
        '
        'MenuItem2
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem2, -1)
        Me.MenuItem2.Index = 3
        Me.MenuItem2.OwnerDraw = True
        Me.MenuItem2.Text = "-"
        '
        'MenuEmp
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuEmp, -1)
        Me.MenuEmp.Index = 4
        Me.MenuEmp.OwnerDraw = True
        Me.MenuEmp.Text = "Empresa"
        '
        'MenuEmpresa
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuEmpresa, -1)
        Me.MenuEmpresa.Index = 5
        Me.MenuEmpresa.OwnerDraw = True
        Me.MenuEmpresa.Text = "Cambiar de Empresa"
        '
        'MenuItem3
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem3, -1)
        Me.MenuItem3.Index = 6
        Me.MenuItem3.OwnerDraw = True
        Me.MenuItem3.Text = "-"
        '
        'MenuSalir
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuSalir, 13)
        Me.MenuSalir.Index = 7
        Me.MenuSalir.OwnerDraw = True
        Me.MenuSalir.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.MenuSalir.Text = "Salir"
        '
        'MenuArchivos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuArchivos, -1)
        Me.MenuArchivos.Index = 1
        Me.MenuArchivos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7})
        Me.MenuArchivos.OwnerDraw = True
        Me.MenuArchivos.Text = "&Archivos"
        '
        'MenuItem7
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem7, -1)
        Me.MenuItem7.Index = 0
        Me.MenuItem7.OwnerDraw = True
        Me.MenuItem7.Text = "Tablas"
        '
        'MenuMovimientos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuMovimientos, -1)
        Me.MenuMovimientos.Index = 2
        Me.MenuMovimientos.OwnerDraw = True
        Me.MenuMovimientos.Text = "&Movimientos"
        '
        'MenuProcesos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuProcesos, -1)
        Me.MenuProcesos.Index = 3
        Me.MenuProcesos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuMonedas})
        Me.MenuProcesos.OwnerDraw = True
        Me.MenuProcesos.Text = "&Procesos"
        '
        'MenuMonedas
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuMonedas, -1)
        Me.MenuMonedas.Index = 0
        Me.MenuMonedas.OwnerDraw = True
        Me.MenuMonedas.Text = "Monedas y Cotización"
        '
        'MenuInformes
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuInformes, -1)
        Me.MenuInformes.Index = 4
        Me.MenuInformes.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem29, Me.MenuItem51})
        Me.MenuInformes.OwnerDraw = True
        Me.MenuInformes.Text = "&Informes"
        '
        'MenuItem29
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem29, 3)
        Me.MenuItem29.Index = 0
        Me.MenuItem29.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem31})
        Me.MenuItem29.OwnerDraw = True
        Me.MenuItem29.Text = "Rangos"
        '
        'MenuItem31
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem31, -1)
        Me.MenuItem31.Index = 0
        Me.MenuItem31.OwnerDraw = True
        Me.MenuItem31.Text = "Monedas y Cotizaciones"
        '
        'MenuItem51
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem51, 10)
        Me.MenuItem51.Index = 1
        Me.MenuItem51.OwnerDraw = True
        Me.MenuItem51.Text = "Resumen"
        '
        'MenuVentana
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuVentana, -1)
        Me.MenuVentana.Index = 5
        Me.MenuVentana.MdiList = True
        Me.MenuVentana.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCerrar, Me.MenuOrganizar})
        Me.MenuVentana.OwnerDraw = True
        Me.MenuVentana.Text = "&Ventana"
        '
        'MenuCerrar
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuCerrar, -1)
        Me.MenuCerrar.Index = 0
        Me.MenuCerrar.OwnerDraw = True
        Me.MenuCerrar.Text = "Cerrar Todas"
        '
        'MenuOrganizar
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuOrganizar, -1)
        Me.MenuOrganizar.Index = 1
        Me.MenuOrganizar.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCascada, Me.MenuMosaico})
        Me.MenuOrganizar.OwnerDraw = True
        Me.MenuOrganizar.Text = "Organizar"
        '
        'MenuCascada
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuCascada, -1)
        Me.MenuCascada.Index = 0
        Me.MenuCascada.OwnerDraw = True
        Me.MenuCascada.Text = "Cascada"
        '
        'MenuMosaico
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuMosaico, -1)
        Me.MenuMosaico.Index = 1
        Me.MenuMosaico.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHorizontal, Me.MenuVertical})
        Me.MenuMosaico.OwnerDraw = True
        Me.MenuMosaico.Text = "Mosaico"
        '
        'MenuHorizontal
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuHorizontal, -1)
        Me.MenuHorizontal.Index = 0
        Me.MenuHorizontal.OwnerDraw = True
        Me.MenuHorizontal.Text = "Horizontal"
        '
        'MenuVertical
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuVertical, -1)
        Me.MenuVertical.Index = 1
        Me.MenuVertical.OwnerDraw = True
        Me.MenuVertical.Text = "Vertical"
        '
        'MenuAyuda
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuAyuda, -1)
        Me.MenuAyuda.Index = 6
        Me.MenuAyuda.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuAcercaDe, Me.MenuContenido})
        Me.MenuAyuda.OwnerDraw = True
        Me.MenuAyuda.Text = "A&yuda"
        '
        'MenuAcercaDe
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuAcercaDe, -1)
        Me.MenuAcercaDe.Index = 0
        Me.MenuAcercaDe.OwnerDraw = True
        Me.MenuAcercaDe.Text = "Acerca de..."
        '
        'MenuContenido
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuContenido, -1)
        Me.MenuContenido.Index = 1
        Me.MenuContenido.OwnerDraw = True
        Me.MenuContenido.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.MenuContenido.Text = "Contenido"
        '
        'MenuPrincipalSueldos
        '
        Me.MenuPrincipalSueldos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuSueldos, Me.MenuArchivos, Me.MenuMovimientos, Me.MenuProcesos, Me.MenuInformes, Me.MenuVentana, Me.MenuAyuda})
        '
        'WinPopup1
        '
        Me.WinPopup1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPopup1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.WinPopup1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WinPopup1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.WinPopup1.Location = New System.Drawing.Point(552, 456)
        Me.WinPopup1.Name = "WinPopup1"
        Me.WinPopup1.Size = New System.Drawing.Size(230, 100)
        Me.WinPopup1.TabIndex = 293
        Me.WinPopup1.Visible = False
        Me.WinPopup1.WinPopupAutoHide = False
        Me.WinPopup1.WinPopupAutoShow = False
        Me.WinPopup1.WinPopupGosth = False
        Me.WinPopup1.WinPopupGosthSpeed = 25
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.ProgressBar1)
        Me.Panel1.Location = New System.Drawing.Point(201, 548)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 8)
        Me.Panel1.TabIndex = 295
        Me.Panel1.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 0)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(392, 8)
        Me.ProgressBar1.TabIndex = 297
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(472, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(320, 48)
        Me.Panel2.TabIndex = 297
        Me.Panel2.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(313, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(313, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'MDIStock
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(794, 568)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.WinPopup1)
        Me.Controls.Add(Me.Panel1)
        Me.IsMdiContainer = True
        Me.Menu = Me.MenuPrincipalSueldos
        Me.Name = "MDIStock"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
