Option Strict Off
Option Explicit On

Partial Public Class DsBalance
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DetalleDataTable
        Inherits Global.System.Data.DataTable
        
        Private columnCampo1 As Global.System.Data.DataColumn
        
        Private columnCampo2 As Global.System.Data.DataColumn
        
        Private columnCampo3 As Global.System.Data.DataColumn
        
        Private columnCampo4 As Global.System.Data.DataColumn
        
        Private columnCampo5 As Global.System.Data.DataColumn
        
        Private columnCampo6 As Global.System.Data.DataColumn
        
        Private columnCampo7 As Global.System.Data.DataColumn
        
        Private columnCampo8 As Global.System.Data.DataColumn
        
        Private columnCampo9 As Global.System.Data.DataColumn
        
        Private columnCampo10 As Global.System.Data.DataColumn
        
        Private columnCampo11 As Global.System.Data.DataColumn
        
        Private columnCampo12 As Global.System.Data.DataColumn
        
        Private columnCampo13 As Global.System.Data.DataColumn
        
        Private columnCampo14 As Global.System.Data.DataColumn
        
        Private columnCampo15 As Global.System.Data.DataColumn
        
        Private columnCampo16 As Global.System.Data.DataColumn
        
        Private columnCampo17 As Global.System.Data.DataColumn
        
        Private columnCampo18 As Global.System.Data.DataColumn
        
        Private columnCampo19 As Global.System.Data.DataColumn
        
        Private columnCampo20 As Global.System.Data.DataColumn
        
        Private columnCampo21 As Global.System.Data.DataColumn
        
        Private columnCampo22 As Global.System.Data.DataColumn
        
        Private columnCampo23 As Global.System.Data.DataColumn
        
        Private columnCampo24 As Global.System.Data.DataColumn
        
        Private columnCampo25 As Global.System.Data.DataColumn
        
        Private columnCampo26 As Global.System.Data.DataColumn
        
        Private columnCampo27 As Global.System.Data.DataColumn
        
        Private columnCampo28 As Global.System.Data.DataColumn
        
        Private columnCampo29 As Global.System.Data.DataColumn
        
        Private columnCampo30 As Global.System.Data.DataColumn
        
        Private columnNumero1 As Global.System.Data.DataColumn
        
        Private columnNumero2 As Global.System.Data.DataColumn
        
        Private columnNumero3 As Global.System.Data.DataColumn
        
        Private columnNumero4 As Global.System.Data.DataColumn
        
        Private columnNumero5 As Global.System.Data.DataColumn
        
        Private columnNumero6 As Global.System.Data.DataColumn
        
        Private columnNumero7 As Global.System.Data.DataColumn
        
        Private columnNumero8 As Global.System.Data.DataColumn
        
        Private columnNumero9 As Global.System.Data.DataColumn
        
        Private columnNumero10 As Global.System.Data.DataColumn
        
        Private columnNumero11 As Global.System.Data.DataColumn
        
        Private columnNumero12 As Global.System.Data.DataColumn
        
        Private columnNumero13 As Global.System.Data.DataColumn
        
        Private columnNumero14 As Global.System.Data.DataColumn
        
        Private columnNumero15 As Global.System.Data.DataColumn
        
        Private columnNumero16 As Global.System.Data.DataColumn
        
        Private columnNumero17 As Global.System.Data.DataColumn
        
        Private columnNumero18 As Global.System.Data.DataColumn
        
        Private columnNumero19 As Global.System.Data.DataColumn
        
        Private columnNumero20 As Global.System.Data.DataColumn
        
        Private columnNumero21 As Global.System.Data.DataColumn
        
        Private columnNumero22 As Global.System.Data.DataColumn
        
        Private columnNumero23 As Global.System.Data.DataColumn
        
        Private columnNumero24 As Global.System.Data.DataColumn
        
        Private columnNumero25 As Global.System.Data.DataColumn
        
        Private columnNumero26 As Global.System.Data.DataColumn
        
        Private columnNumero27 As Global.System.Data.DataColumn
        
        Private columnNumero28 As Global.System.Data.DataColumn
        
        Private columnNumero29 As Global.System.Data.DataColumn
        
        Private columnNumero30 As Global.System.Data.DataColumn
        
        Private columnImagen1 As Global.System.Data.DataColumn
        
        Private columnImagen2 As Global.System.Data.DataColumn
        
        Private columnCheck1 As Global.System.Data.DataColumn
        
        Friend Sub New()
            MyBase.New("Detalle")
            Me.InitClass
        End Sub
        
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New(table.TableName)
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub
        
        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        Friend ReadOnly Property Campo1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo1
            End Get
        End Property
        
        Friend ReadOnly Property Campo2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo2
            End Get
        End Property
        
        Friend ReadOnly Property Campo3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo3
            End Get
        End Property
        
        Friend ReadOnly Property Campo4Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo4
            End Get
        End Property
        
        Friend ReadOnly Property Campo5Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo5
            End Get
        End Property
        
        Friend ReadOnly Property Campo6Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo6
            End Get
        End Property
        
        Friend ReadOnly Property Campo7Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo7
            End Get
        End Property
        
        Friend ReadOnly Property Campo8Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo8
            End Get
        End Property
        
        Friend ReadOnly Property Campo9Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo9
            End Get
        End Property
        
        Friend ReadOnly Property Campo10Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo10
            End Get
        End Property
        
        Friend ReadOnly Property Campo11Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo11
            End Get
        End Property
        
        Friend ReadOnly Property Campo12Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo12
            End Get
        End Property
        
        Friend ReadOnly Property Campo13Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo13
            End Get
        End Property
        
        Friend ReadOnly Property Campo14Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo14
            End Get
        End Property
        
        Friend ReadOnly Property Campo15Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo15
            End Get
        End Property
        
        Friend ReadOnly Property Campo16Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo16
            End Get
        End Property
        
        Friend ReadOnly Property Campo17Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo17
            End Get
        End Property
        
        Friend ReadOnly Property Campo18Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo18
            End Get
        End Property
        
        Friend ReadOnly Property Campo19Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo19
            End Get
        End Property
        
        Friend ReadOnly Property Campo20Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo20
            End Get
        End Property
        
        Friend ReadOnly Property Campo21Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo21
            End Get
        End Property
        
        Friend ReadOnly Property Campo22Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo22
            End Get
        End Property
        
        Friend ReadOnly Property Campo23Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo23
            End Get
        End Property
        
        Friend ReadOnly Property Campo24Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo24
            End Get
        End Property
        
        Friend ReadOnly Property Campo25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo25
            End Get
        End Property
        
        Friend ReadOnly Property Campo26Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo26
            End Get
        End Property
        
        Friend ReadOnly Property Campo27Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo27
            End Get
        End Property
        
        Friend ReadOnly Property Campo28Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo28
            End Get
        End Property
        
        Friend ReadOnly Property Campo29Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo29
            End Get
        End Property
        
        Friend ReadOnly Property Campo30Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo30
            End Get
        End Property
        
        Friend ReadOnly Property Numero1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero1
            End Get
        End Property
        
        Friend ReadOnly Property Numero2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero2
            End Get
        End Property
        
        Friend ReadOnly Property Numero3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero3
            End Get
        End Property
        
        Friend ReadOnly Property Numero4Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero4
            End Get
        End Property
        
        Friend ReadOnly Property Numero5Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero5
            End Get
        End Property
        
        Friend ReadOnly Property Numero6Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero6
            End Get
        End Property
        
        Friend ReadOnly Property Numero7Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero7
            End Get
        End Property
        
        Friend ReadOnly Property Numero8Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero8
            End Get
        End Property
        
        Friend ReadOnly Property Numero9Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero9
            End Get
        End Property
        
        Friend ReadOnly Property Numero10Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero10
            End Get
        End Property
        
        Friend ReadOnly Property Numero11Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero11
            End Get
        End Property
        
        Friend ReadOnly Property Numero12Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero12
            End Get
        End Property
        
        Friend ReadOnly Property Numero13Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero13
            End Get
        End Property
        
        Friend ReadOnly Property Numero14Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero14
            End Get
        End Property
        
        Friend ReadOnly Property Numero15Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero15
            End Get
        End Property
        
        Friend ReadOnly Property Numero16Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero16
            End Get
        End Property
        
        Friend ReadOnly Property Numero17Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero17
            End Get
        End Property
        
        Friend ReadOnly Property Numero18Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero18
            End Get
        End Property
        
        Friend ReadOnly Property Numero19Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero19
            End Get
        End Property
        
        Friend ReadOnly Property Numero20Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero20
            End Get
        End Property
        
        Friend ReadOnly Property Numero21Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero21
            End Get
        End Property
        
        Friend ReadOnly Property Numero22Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero22
            End Get
        End Property
        
        Friend ReadOnly Property Numero23Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero23
            End Get
        End Property
        
        Friend ReadOnly Property Numero24Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero24
            End Get
        End Property
        
        Friend ReadOnly Property Numero25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero25
            End Get
        End Property
        
        Friend ReadOnly Property Numero26Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero26
            End Get
        End Property
        
        Friend ReadOnly Property Numero27Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero27
            End Get
        End Property
        
        Friend ReadOnly Property Numero28Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero28
            End Get
        End Property
        
        Friend ReadOnly Property Numero29Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero29
            End Get
        End Property
        
        Friend ReadOnly Property Numero30Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero30
            End Get
        End Property
        
        Friend ReadOnly Property Imagen1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnImagen1
            End Get
        End Property
        
        Friend ReadOnly Property Imagen2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnImagen2
            End Get
        End Property
        
        Friend ReadOnly Property Check1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCheck1
            End Get
        End Property
        
        Default Public ReadOnly Property Item(ByVal index As Integer) As DetalleRow
            Get
                Return CType(Me.Rows(index),DetalleRow)
            End Get
        End Property
        
        Public Event DetalleRowChanging As DetalleRowChangeEventHandler
        
        Public Event DetalleRowChanged As DetalleRowChangeEventHandler
        
        Public Event DetalleRowDeleting As DetalleRowChangeEventHandler
        
        Public Event DetalleRowDeleted As DetalleRowChangeEventHandler
        
        Public Overloads Sub AddDetalleRow(ByVal row As DetalleRow)
            Me.Rows.Add(row)
        End Sub
        
        Public Overloads Function AddDetalleRow(ByVal Campo1 As String, ByVal Campo2 As String, ByVal Campo3 As String, ByVal Campo4 As String, ByVal Campo5 As String, ByVal Campo6 As String, ByVal Campo7 As String, ByVal Campo8 As String, ByVal Campo9 As String, ByVal Campo10 As String, ByVal Campo11 As String, ByVal Campo12 As String, ByVal Campo13 As String, ByVal Campo14 As String, ByVal Campo15 As String, ByVal Campo16 As String, ByVal Campo17 As String, ByVal Campo18 As String, ByVal Campo19 As String, ByVal Campo20 As String, ByVal Campo21 As String, ByVal Campo22 As String, ByVal Campo23 As String, ByVal Campo24 As String, ByVal Campo25 As String, ByVal Campo26 As String, ByVal Campo27 As String, ByVal Campo28 As String, ByVal Campo29 As String, ByVal Campo30 As String, ByVal Numero1 As Decimal, ByVal Numero2 As Decimal, ByVal Numero3 As Decimal, ByVal Numero4 As Decimal, ByVal Numero5 As Decimal, ByVal Numero6 As Decimal, ByVal Numero7 As Decimal, ByVal Numero8 As Decimal, ByVal Numero9 As Decimal, ByVal Numero10 As Decimal, ByVal Numero11 As Decimal, ByVal Numero12 As Decimal, ByVal Numero13 As Decimal, ByVal Numero14 As Decimal, ByVal Numero15 As Decimal, ByVal Numero16 As Decimal, ByVal Numero17 As Decimal, ByVal Numero18 As Decimal, ByVal Numero19 As Decimal, ByVal Numero20 As Decimal, ByVal Numero21 As Decimal, ByVal Numero22 As Decimal, ByVal Numero23 As Decimal, ByVal Numero24 As Decimal, ByVal Numero25 As Decimal, ByVal Numero26 As Decimal, ByVal Numero27 As Decimal, ByVal Numero28 As Decimal, ByVal Numero29 As Decimal, ByVal Numero30 As Decimal, ByVal Imagen1 As Byte(), ByVal Imagen2 As Byte(), ByVal Check1 As Boolean) As DetalleRow
            Dim rowDetalleRow As DetalleRow = CType(Me.NewRow,DetalleRow)
            rowDetalleRow.ItemArray = New Object() {Campo1, Campo2, Campo3, Campo4, Campo5, Campo6, Campo7, Campo8, Campo9, Campo10, Campo11, Campo12, Campo13, Campo14, Campo15, Campo16, Campo17, Campo18, Campo19, Campo20, Campo21, Campo22, Campo23, Campo24, Campo25, Campo26, Campo27, Campo28, Campo29, Campo30, Numero1, Numero2, Numero3, Numero4, Numero5, Numero6, Numero7, Numero8, Numero9, Numero10, Numero11, Numero12, Numero13, Numero14, Numero15, Numero16, Numero17, Numero18, Numero19, Numero20, Numero21, Numero22, Numero23, Numero24, Numero25, Numero26, Numero27, Numero28, Numero29, Numero30, Imagen1, Imagen2, Check1}
            Me.Rows.Add(rowDetalleRow)
            Return rowDetalleRow
        End Function
        
        Public Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As DetalleDataTable = CType(MyBase.Clone,DetalleDataTable)
            cln.InitVars
            Return cln
        End Function
        
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New DetalleDataTable
        End Function
        
        Friend Sub InitVars()
            Me.columnCampo1 = MyBase.Columns("Campo1")
            Me.columnCampo2 = MyBase.Columns("Campo2")
            Me.columnCampo3 = MyBase.Columns("Campo3")
            Me.columnCampo4 = MyBase.Columns("Campo4")
            Me.columnCampo5 = MyBase.Columns("Campo5")
            Me.columnCampo6 = MyBase.Columns("Campo6")
            Me.columnCampo7 = MyBase.Columns("Campo7")
            Me.columnCampo8 = MyBase.Columns("Campo8")
            Me.columnCampo9 = MyBase.Columns("Campo9")
            Me.columnCampo10 = MyBase.Columns("Campo10")
            Me.columnCampo11 = MyBase.Columns("Campo11")
            Me.columnCampo12 = MyBase.Columns("Campo12")
            Me.columnCampo13 = MyBase.Columns("Campo13")
            Me.columnCampo14 = MyBase.Columns("Campo14")
            Me.columnCampo15 = MyBase.Columns("Campo15")
            Me.columnCampo16 = MyBase.Columns("Campo16")
            Me.columnCampo17 = MyBase.Columns("Campo17")
            Me.columnCampo18 = MyBase.Columns("Campo18")
            Me.columnCampo19 = MyBase.Columns("Campo19")
            Me.columnCampo20 = MyBase.Columns("Campo20")
            Me.columnCampo21 = MyBase.Columns("Campo21")
            Me.columnCampo22 = MyBase.Columns("Campo22")
            Me.columnCampo23 = MyBase.Columns("Campo23")
            Me.columnCampo24 = MyBase.Columns("Campo24")
            Me.columnCampo25 = MyBase.Columns("Campo25")
            Me.columnCampo26 = MyBase.Columns("Campo26")
            Me.columnCampo27 = MyBase.Columns("Campo27")
            Me.columnCampo28 = MyBase.Columns("Campo28")
            Me.columnCampo29 = MyBase.Columns("Campo29")
            Me.columnCampo30 = MyBase.Columns("Campo30")
            Me.columnNumero1 = MyBase.Columns("Numero1")
            Me.columnNumero2 = MyBase.Columns("Numero2")
            Me.columnNumero3 = MyBase.Columns("Numero3")
            Me.columnNumero4 = MyBase.Columns("Numero4")
            Me.columnNumero5 = MyBase.Columns("Numero5")
            Me.columnNumero6 = MyBase.Columns("Numero6")
            Me.columnNumero7 = MyBase.Columns("Numero7")
            Me.columnNumero8 = MyBase.Columns("Numero8")
            Me.columnNumero9 = MyBase.Columns("Numero9")
            Me.columnNumero10 = MyBase.Columns("Numero10")
            Me.columnNumero11 = MyBase.Columns("Numero11")
            Me.columnNumero12 = MyBase.Columns("Numero12")
            Me.columnNumero13 = MyBase.Columns("Numero13")
            Me.columnNumero14 = MyBase.Columns("Numero14")
            Me.columnNumero15 = MyBase.Columns("Numero15")
            Me.columnNumero16 = MyBase.Columns("Numero16")
            Me.columnNumero17 = MyBase.Columns("Numero17")
            Me.columnNumero18 = MyBase.Columns("Numero18")
            Me.columnNumero19 = MyBase.Columns("Numero19")
            Me.columnNumero20 = MyBase.Columns("Numero20")
            Me.columnNumero21 = MyBase.Columns("Numero21")
            Me.columnNumero22 = MyBase.Columns("Numero22")
            Me.columnNumero23 = MyBase.Columns("Numero23")
            Me.columnNumero24 = MyBase.Columns("Numero24")
            Me.columnNumero25 = MyBase.Columns("Numero25")
            Me.columnNumero26 = MyBase.Columns("Numero26")
            Me.columnNumero27 = MyBase.Columns("Numero27")
            Me.columnNumero28 = MyBase.Columns("Numero28")
            Me.columnNumero29 = MyBase.Columns("Numero29")
            Me.columnNumero30 = MyBase.Columns("Numero30")
            Me.columnImagen1 = MyBase.Columns("Imagen1")
            Me.columnImagen2 = MyBase.Columns("Imagen2")
            Me.columnCheck1 = MyBase.Columns("Check1")
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class CabeceraRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As CabeceraRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        Public Sub New(ByVal row As CabeceraRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        Public ReadOnly Property Row() As CabeceraRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
