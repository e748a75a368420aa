Option Strict Off
Option Explicit On 
Imports SentEmpleado
Imports LaMarvin.Windows.Forms
Imports System.IO
Partial Public Class Empleado
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' VB names are case-insensitive, so this field and the imported SentEmpleado namespace share a
    ''' name. Inside this class, an unqualified SentEmpleado in an expression resolves to the field,
    ''' not to the namespace.
    ''' </summary>
    Dim sentEmpleado As New SentEmpleado.Empleado
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' The tables stay Nothing until they are filled. Reading Rows before then throws.
    ''' </summary>
    Dim dtCodigo As DataTable
    Dim dtDescripcion As DataTable
    Dim dtHijos As DataTable


#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' InitializeComponent has to run after MyBase.New and before any control field is read. Until
    ''' it runs, every WithEvents control below is Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents FlatCheckBox1 As vbWindowsUI.FlatCheckBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox18 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmdReporte As System.Windows.Forms.Button
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents cmdEliminar As System.Windows.Forms.Button
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents cmdModificar As System.Windows.Forms.Button
    Friend WithEvents cmdNuevo As System.Windows.Forms.Button
    Friend WithEvents cmdGrabar As System.Windows.Forms.Button
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdUltimo As System.Windows.Forms.Button
    Friend WithEvents cmdSiguiente As System.Windows.Forms.Button
    Friend WithEvents Tool1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdAnterior As System.Windows.Forms.Button
    Friend WithEvents Fecha5 As Fecha
    Friend WithEvents Fecha2 As Fecha
    Friend WithEvents Fecha4 As Fecha
    Friend WithEvents Fecha3 As Fecha
    Friend WithEvents Fecha1 As Fecha
    Friend WithEvents cmdPrimero As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Components are released only when disposing is True. On the finalizer path (disposing False)
    ''' other managed objects must not be touched. MyBase.Dispose runs in both cases, and runs last.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region


    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' These start as an empty string rather than Nothing, so calling Length or comparing them
    ''' before a path is set does not throw.
    ''' </summary>
    Dim direccionImagen As String = ""
    Dim direccionTemporal As String = ""

    ''' <summary>
    ''' This stays Nothing until a stream is assigned, so any member call before that throws
    ''' NullReferenceException.
    ''' </summary>
    Dim MemoryFile As IO.MemoryStream

    ''' <summary>
    ''' This array is Nothing until it is assigned. Checking Length on it before then throws, so
    ''' test for Nothing first.
    ''' </summary>
    Dim datos() As Byte

    ''' <summary>
    ''' An Integer field defaults to 0 until it is first assigned.
    ''' </summary>
    Dim estadoDetalle As Integer

    Dim linea As Integer
    ''' <summary>
    ''' This holds Nothing until a row is created. Adding it to a table before then fails.
    ''' </summary>
    Dim newRow1 As DataRow
    ''' <summary>
    ''' Being a form-level field, this counter is shared by every method that uses it. A method that
    ''' loops on it and calls another method that also uses it will have its loop position
    ''' overwritten.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' LTRIM strips only leading spaces, so an empty APELLIDO with NOMBRE "Ana" gives "Ana", but
    ''' APELLIDO "Perez" with an empty NOMBRE keeps the trailing space and gives "Perez ". Any
    ''' comparison against this expression has to allow for that space.
    ''' </summary>
    Private busqueda As String = "LTRIM(APELLIDO +' '+NOMBRE)"

End Class
