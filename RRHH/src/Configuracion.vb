''' <summary>
''' The company's configuration (menu Stock › Configuración › Sistema), shown modally: decimals of
''' amounts and quantities, main and second currency (by their number), font size and date format,
''' read and saved through SentConfiguracion.Configuracion. The columns this screen does not show
''' are saved back as they were read.
''' </summary>
Public Class Configuracion
    Dim sentConfiguracion As New SentConfiguracion.Configuracion
    ' The company's configuration row, Nothing while the company has none.
    Dim fila As DataRow

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub Configuracion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Dim ds As DataSet = sentConfiguracion.DsRecorrerDescripcion(0, EmpCodigo)
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
            TextBox5.Text = 8
            TextBox6.Text = "dd/MM/yyyy"
            Exit Sub
        End If
        fila = ds.Tables(0).Rows(0)
        TextBox1.Text = fila("CANDECIMALESIMPORTE")
        TextBox2.Text = fila("CANDECIMALESCANTIDAD")
        TextBox3.Text = fila("MONEDA1")
        TextBox4.Text = fila("MONEDA2")
        TextBox5.Text = fila("TAMANO1")
        TextBox6.Text = fila("FORMATOFECHA").ToString
    End Sub

    ' The value of a column the screen does not show: as read, or v when there is no row yet.
    Private Function Dato(ByVal columna As String, Optional ByVal v As String = "0") As String
        If fila Is Nothing Then Return v
        Return fila(columna).ToString.Trim
    End Function

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        ' The currencies are typed by their number; the configuration keeps their CODMONEDA.
        Dim moneda1 As Long = funcion.Validar_Tabla("CODMONEDA", "MONEDA", "NUMMONEDA", TextBox3.Text.Trim, EmpCodigo)
        Dim moneda2 As Long = funcion.Validar_Tabla("CODMONEDA", "MONEDA", "NUMMONEDA", TextBox4.Text.Trim, EmpCodigo)
        If moneda1 = 0 Or (TextBox4.Text.Trim <> "" And moneda2 = 0) Then
            Mensaje("La moneda no existe")
            Exit Sub
        End If
        If Not IsNumeric(TextBox1.Text) Or Not IsNumeric(TextBox2.Text) Or Not IsNumeric(TextBox5.Text) Then
            Mensaje("Ingrese los decimales y el tamaño de letra")
            Exit Sub
        End If
        Dim bien As Boolean
        If fila Is Nothing Then
            bien = sentConfiguracion.Insertar(0, UsuCodigo, EmpCodigo, Val(TextBox1.Text), Val(TextBox2.Text), moneda1, moneda2, _
                Dato("PRODUCTO1", ""), Dato("PRODUCTO2", ""), Dato("PRODUCTO3", ""), Dato("PRODUCTO4", ""), Dato("PRODUCTO5", ""), Dato("CALCIVA"), Dato("CALCDESC"), Dato("PORCENDESC"), Dato("COSTOPP"), Dato("COSTOUC"), _
                Dato("COLOR1", ""), Dato("COLOR2", ""), Dato("COLOR3", ""), Dato("COLOR4", ""), Dato("COLOR5", ""), Dato("COLOR6", ""), Dato("COLOR7", ""), Dato("COLOR8", ""), Dato("COLOR9", ""), Dato("COLOR10", ""), _
                Val(TextBox5.Text), Dato("TAMANO2", "8"), Dato("TAMANO3", "8"), Dato("TAMANO4", "8"), Dato("TAMANO5", "8"), Dato("TAMANO6", "8"), TextBox6.Text.Trim, _
                Dato("CONCOMPRAS"), Dato("CONVENTAS"), Dato("CONCAJA"), Dato("CONCOBROS"), Dato("CONPAGOS"), Dato("CONBANCOS"), Dato("CONDEVO"), Dato("CONTRANSFER"), Dato("CONAJUSTE"), Dato("CONTARJE"), _
                Dato("CONNDEBITO"), Dato("CONNCREDITO"), Dato("CONRETENPRO"), Dato("CONRETENCLI"), Dato("CUEDIFCAMPAGO"), Dato("CUEDIFCAMCOBRO")) > 0
        Else
            bien = sentConfiguracion.Modificar(fila("CODCONFIGURACION"), UsuCodigo, EmpCodigo, Val(TextBox1.Text), Val(TextBox2.Text), moneda1, moneda2, _
                Dato("PRODUCTO1"), Dato("PRODUCTO2"), Dato("PRODUCTO3"), Dato("PRODUCTO4"), Dato("PRODUCTO5"), Dato("CALCIVA"), Dato("CALCDESC"), Dato("PORCENDESC"), Dato("COSTOPP"), Dato("COSTOUC"), _
                Dato("COLOR1"), Dato("COLOR2"), Dato("COLOR3"), Dato("COLOR4"), Dato("COLOR5"), Dato("COLOR6"), Dato("COLOR7"), Dato("COLOR8"), Dato("COLOR9"), Dato("COLOR10"), _
                Val(TextBox5.Text), Dato("TAMANO2"), Dato("TAMANO3"), Dato("TAMANO4"), Dato("TAMANO5"), Dato("TAMANO6"), TextBox6.Text.Trim, _
                Dato("CONCOMPRAS"), Dato("CONVENTAS"), Dato("CONCAJA"), Dato("CONCOBROS"), Dato("CONPAGOS"), Dato("CONBANCOS"), Dato("CONDEVO"), Dato("CONTRANSFER"), Dato("CONAJUSTE"), Dato("CONTARJE"), _
                Dato("CONNDEBITO"), Dato("CONNCREDITO"), Dato("CONRETENPRO"), Dato("CONRETENCLI"), Dato("CUEDIFCAMPAGO"), Dato("CUEDIFCAMCOBRO"))
        End If
        If Not bien Then
            Mensaje("El registro no se ha guardado")
            Exit Sub
        End If
        ' The program's own copies of the configuration take the new values at once.
        CANDECIMALESIMPORTE = Val(TextBox1.Text)
        TAMANO1 = Val(TextBox5.Text)
        Mensaje("Registro guardado correctamente")
        Me.Close()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub

End Class
