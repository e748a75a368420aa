Imports System.Reflection

''' <summary>
''' Drives a screen as its user does: sets Principal's globals as a host does, shows the form,
''' clicks its controls, and answers its dialogs from a timer (MsgBox texts are kept in Mensajes).
''' </summary>
Public Module Pantalla
    Public Mensajes As New List(Of String)
    ' What to do with a dialog that opens, by the name of its form's class.
    Public Respuestas As New Dictionary(Of String, Action(Of Form))
    Private WithEvents reloj As Timer
    Private contestados As New HashSet(Of Form)

    ' Company emp starts empty; user 1 works on it; frmMensaje is answered Sí.
    Public Sub Preparar(ByVal emp As Long)
        For Each tabla As String In {"LEGAJO", "HORARIO", "DOCUMENTO", "DIASHABILESPORMES", "ESCALAVACACIONES", "SALARIOSMINIMOS", "EMPLEADO", "MONEDA"}
            Ejecutar("DELETE FROM " & tabla & " WHERE CODEMPRESA = " & emp)
        Next
        RRHH.Principal.EmpCodigo = emp
        RRHH.Principal.UsuCodigo = 1
        Mensajes.Clear()
        Respuestas.Clear()
        Respuestas("frmMensaje") = Sub(f) Pulsar(f, "cmdSi")
        If reloj Is Nothing Then reloj = New Timer With {.Interval = 100}
        reloj.Start()
    End Sub

    Public Sub Ejecutar(ByVal sql As String)
        Using cn As New SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("BD").ConnectionString)
            cn.Open()
            Call New SqlCommand(sql, cn).ExecuteNonQuery()
        End Using
    End Sub

    ' A new employee of company emp; returns its CODEMPLEADO.
    Public Function Empleado(ByVal emp As Long, ByVal numero As String, ByVal apellido As String) As Long
        Ejecutar("INSERT INTO EMPLEADO(CODEMPLEADO, NUMEMPLEADO, APELLIDO, NOMBRE, CODEMPRESA) SELECT ISNULL(MAX(CODEMPLEADO), 0) + 1, '" & numero & "', '" & apellido & "', 'ANA', " & emp & " FROM EMPLEADO")
        Return CLng(Valor("SELECT CODEMPLEADO FROM EMPLEADO WHERE NUMEMPLEADO = '" & numero & "' AND CODEMPRESA = " & emp))
    End Function

    Public Function Abrir(ByVal f As Form) As Form
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Public Function Ctl(ByVal f As Form, ByVal nombre As String) As Control
        Return f.Controls.Find(nombre, True)(0)
    End Function

    ' A click, also on the hidden picture of a pair that shows only under the mouse.
    Public Sub Pulsar(ByVal f As Form, ByVal nombre As String)
        Dim c As Control = Ctl(f, nombre)
        Assert.True(c.Enabled, nombre & " is disabled")
        Invocar(c, "OnClick", EventArgs.Empty)
    End Sub

    Public Sub Tecla(ByVal c As Control, ByVal tecla As Char)
        Invocar(c, "OnKeyPress", New KeyPressEventArgs(tecla))
    End Sub

    ' A click with the mouse on the grid's row.
    Public Sub Fila(ByVal f As Form, ByVal grilla As String, ByVal fila As Integer)
        Dim g As DataGrid = CType(Ctl(f, grilla), DataGrid)
        Dim r As Rectangle = g.GetCellBounds(fila, 0)
        Invocar(g, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, r.X + 2, r.Y + 2, 0))
    End Sub

    Private Sub Invocar(ByVal c As Control, ByVal metodo As String, ByVal e As EventArgs)
        c.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
        Application.DoEvents()
    End Sub

    ' The rows the report window of Principal.Ver shows.
    Public Function FilasDelInforme() As Integer
        Dim grilla As DataGridView = CType(Ctl(RRHH.Principal.Ver, "MyCrystalReportViewer1").Controls(0), DataGridView)
        Dim n As Integer = grilla.Rows.Count
        RRHH.Principal.Ver.Close()
        Return n
    End Function

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        For Each f As Form In New ArrayList(Application.OpenForms)
            If f.GetType().Name = "MessageBoxForm" Then
                Mensajes.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                f.Close()
            ElseIf Respuestas.ContainsKey(f.GetType().Name) AndAlso f.Visible Then
                If contestados.Add(f) Then Respuestas(f.GetType().Name)(f)
            End If
        Next
    End Sub
End Module
