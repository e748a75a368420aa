Option Strict Off
Option Explicit On

Partial Public Class DsBalance
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DetalleRow
        Inherits Global.System.Data.DataRow
        
        Public Sub SetNumero2Null()
            Me(Me.tableDetalle.Numero2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero3Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero3Column)
        End Function
        
        Public Sub SetNumero3Null()
            Me(Me.tableDetalle.Numero3Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero4Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero4Column)
        End Function
        
        Public Sub SetNumero4Null()
            Me(Me.tableDetalle.Numero4Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero5Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero5Column)
        End Function
        
        Public Sub SetNumero5Null()
            Me(Me.tableDetalle.Numero5Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero6Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero6Column)
        End Function
        
        Public Sub SetNumero6Null()
            Me(Me.tableDetalle.Numero6Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero7Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero7Column)
        End Function
        
        Public Sub SetNumero7Null()
            Me(Me.tableDetalle.Numero7Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero8Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero8Column)
        End Function
        
        Public Sub SetNumero8Null()
            Me(Me.tableDetalle.Numero8Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero9Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero9Column)
        End Function
        
        Public Sub SetNumero9Null()
            Me(Me.tableDetalle.Numero9Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero10Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero10Column)
        End Function
        
        Public Sub SetNumero10Null()
            Me(Me.tableDetalle.Numero10Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero11Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero11Column)
        End Function
        
        Public Sub SetNumero11Null()
            Me(Me.tableDetalle.Numero11Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero12Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero12Column)
        End Function
        
        Public Sub SetNumero12Null()
            Me(Me.tableDetalle.Numero12Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero13Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero13Column)
        End Function
        
        Public Sub SetNumero13Null()
            Me(Me.tableDetalle.Numero13Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero14Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero14Column)
        End Function
        
        Public Sub SetNumero14Null()
            Me(Me.tableDetalle.Numero14Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero15Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero15Column)
        End Function
        
        Public Sub SetNumero15Null()
            Me(Me.tableDetalle.Numero15Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero16Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero16Column)
        End Function
        
        Public Sub SetNumero16Null()
            Me(Me.tableDetalle.Numero16Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero17Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero17Column)
        End Function
        
        Public Sub SetNumero17Null()
            Me(Me.tableDetalle.Numero17Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero18Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero18Column)
        End Function
        
        Public Sub SetNumero18Null()
            Me(Me.tableDetalle.Numero18Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero19Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero19Column)
        End Function
        
        Public Sub SetNumero19Null()
            Me(Me.tableDetalle.Numero19Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero20Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero20Column)
        End Function
        
        Public Sub SetNumero20Null()
            Me(Me.tableDetalle.Numero20Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero21Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero21Column)
        End Function
        
        Public Sub SetNumero21Null()
            Me(Me.tableDetalle.Numero21Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero22Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero22Column)
        End Function
        
        Public Sub SetNumero22Null()
            Me(Me.tableDetalle.Numero22Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero23Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero23Column)
        End Function
        
        Public Sub SetNumero23Null()
            Me(Me.tableDetalle.Numero23Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero24Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero24Column)
        End Function
        
        Public Sub SetNumero24Null()
            Me(Me.tableDetalle.Numero24Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero25Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero25Column)
        End Function
        
        Public Sub SetNumero25Null()
            Me(Me.tableDetalle.Numero25Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero26Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero26Column)
        End Function
        
        Public Sub SetNumero26Null()
            Me(Me.tableDetalle.Numero26Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero27Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero27Column)
        End Function
        
        Public Sub SetNumero27Null()
            Me(Me.tableDetalle.Numero27Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero28Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero28Column)
        End Function
        
        Public Sub SetNumero28Null()
            Me(Me.tableDetalle.Numero28Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero29Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero29Column)
        End Function
        
        Public Sub SetNumero29Null()
            Me(Me.tableDetalle.Numero29Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsNumero30Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Numero30Column)
        End Function
        
        Public Sub SetNumero30Null()
            Me(Me.tableDetalle.Numero30Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsImagen1Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Imagen1Column)
        End Function
        
        Public Sub SetImagen1Null()
            Me(Me.tableDetalle.Imagen1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsImagen2Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Imagen2Column)
        End Function
        
        Public Sub SetImagen2Null()
            Me(Me.tableDetalle.Imagen2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCheck1Null() As Boolean
            Return Me.IsNull(Me.tableDetalle.Check1Column)
        End Function
        
        Public Sub SetCheck1Null()
            Me(Me.tableDetalle.Check1Column) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class DetalleRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As DetalleRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        Public Sub New(ByVal row As DetalleRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        Public ReadOnly Property Row() As DetalleRow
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
    
    Public Delegate Sub CabeceraRowChangeEventHandler(ByVal sender As Object, ByVal e As DsBalance.CabeceraRowChangeEvent)
    
    Public Delegate Sub DetalleRowChangeEventHandler(ByVal sender As Object, ByVal e As DsBalance.DetalleRowChangeEvent)
End Class
