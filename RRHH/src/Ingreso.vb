''' <summary>
''' The login: the company and branch to work on, and the user with its password, checked against
''' USUARIO. On success it leaves them in Principal's globals and closes with OK.
''' </summary>
Public Class Ingreso

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Dim sentUsuario As New sentUsuario.Usuario

    Private Sub Ingreso_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboEmpresa.DisplayMember = "DESCRIPCION"
        cboEmpresa.ValueMember = "CODIGO"
        cboSucursal.DisplayMember = "DESCRIPCION"
        cboSucursal.ValueMember = "CODIGO"
        cboEmpresa.DataSource = sentUsuario.DsRecorrerEmpresas().Tables(0)
    End Sub

    Private Sub cboEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEmpresa.SelectedIndexChanged
        If cboEmpresa.SelectedIndex < 0 Then Exit Sub
        cboSucursal.DataSource = sentUsuario.DsRecorrerSucursales(cboEmpresa.SelectedValue).Tables(0)
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        If cboEmpresa.SelectedIndex < 0 Or cboSucursal.SelectedIndex < 0 Then
            Mensaje("Elija la empresa y la sucursal")
            Exit Sub
        End If
        Dim dt As DataTable = sentUsuario.Ingresar(txtUsuario.Text.Trim, txtContrasena.Text, cboEmpresa.SelectedValue).Tables(0)
        If dt.Rows.Count = 0 Then
            MsgBox("Usuario o contraseña incorrectos", MsgBoxStyle.Critical, "Control de Acceso")
            txtContrasena.Text = ""
            txtContrasena.Focus()
            Exit Sub
        End If
        UsuCodigo = dt.Rows(0)("CODUSUARIO")
        UsuDescripcion = dt.Rows(0)("DESUSUARIO")
        UsuNivel = dt.Rows(0)("NIVELCUENTA")
        EmpCodigo = cboEmpresa.SelectedValue
        EmpDescripcion = cboEmpresa.Text
        SucCodigo = cboSucursal.SelectedValue
        DialogResult = DialogResult.OK
    End Sub

End Class
