Partial Public Class DsBalance
    Inherits System.Data.DataSet
    
    Partial Public Class DetalleDataTable
        Inherits System.Data.DataTable
        Implements System.Collections.IEnumerable
        
        Private Sub InitClass()
            Me.columnCampo1 = New System.Data.DataColumn("Campo1", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo1)
            Me.columnCampo2 = New System.Data.DataColumn("Campo2", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo2)
            Me.columnCampo3 = New System.Data.DataColumn("Campo3", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo3)
            Me.columnCampo4 = New System.Data.DataColumn("Campo4", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo4)
            Me.columnCampo5 = New System.Data.DataColumn("Campo5", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo5)
            Me.columnCampo6 = New System.Data.DataColumn("Campo6", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo6)
            Me.columnCampo7 = New System.Data.DataColumn("Campo7", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo7)
            Me.columnCampo8 = New System.Data.DataColumn("Campo8", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo8)
            Me.columnCampo9 = New System.Data.DataColumn("Campo9", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo9)
            Me.columnCampo10 = New System.Data.DataColumn("Campo10", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo10)
            Me.columnCampo11 = New System.Data.DataColumn("Campo11", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo11)
            Me.columnCampo12 = New System.Data.DataColumn("Campo12", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo12)
            Me.columnCampo13 = New System.Data.DataColumn("Campo13", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo13)
            Me.columnCampo14 = New System.Data.DataColumn("Campo14", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo14)
            Me.columnCampo15 = New System.Data.DataColumn("Campo15", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo15)
            Me.columnCampo16 = New System.Data.DataColumn("Campo16", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo16)
            Me.columnCampo17 = New System.Data.DataColumn("Campo17", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo17)
            Me.columnCampo18 = New System.Data.DataColumn("Campo18", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo18)
            Me.columnCampo19 = New System.Data.DataColumn("Campo19", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo19)
            Me.columnCampo20 = New System.Data.DataColumn("Campo20", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo20)
            Me.columnCampo21 = New System.Data.DataColumn("Campo21", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo21)
            Me.columnCampo22 = New System.Data.DataColumn("Campo22", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo22)
            Me.columnCampo23 = New System.Data.DataColumn("Campo23", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo23)
            Me.columnCampo24 = New System.Data.DataColumn("Campo24", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo24)
            Me.columnCampo25 = New System.Data.DataColumn("Campo25", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo25)
            Me.columnCampo26 = New System.Data.DataColumn("Campo26", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo26)
            Me.columnCampo27 = New System.Data.DataColumn("Campo27", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo27)
            Me.columnCampo28 = New System.Data.DataColumn("Campo28", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo28)
            Me.columnCampo29 = New System.Data.DataColumn("Campo29", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo29)
            Me.columnCampo30 = New System.Data.DataColumn("Campo30", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCampo30)
            Me.columnNumero1 = New System.Data.DataColumn("Numero1", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero1)
            Me.columnNumero2 = New System.Data.DataColumn("Numero2", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero2)
            Me.columnNumero3 = New System.Data.DataColumn("Numero3", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero3)
            Me.columnNumero4 = New System.Data.DataColumn("Numero4", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero4)
            Me.columnNumero5 = New System.Data.DataColumn("Numero5", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero5)
            Me.columnNumero6 = New System.Data.DataColumn("Numero6", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero6)
            Me.columnNumero7 = New System.Data.DataColumn("Numero7", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero7)
            Me.columnNumero8 = New System.Data.DataColumn("Numero8", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero8)
            Me.columnNumero9 = New System.Data.DataColumn("Numero9", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero9)
            Me.columnNumero10 = New System.Data.DataColumn("Numero10", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero10)
            Me.columnNumero11 = New System.Data.DataColumn("Numero11", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero11)
            Me.columnNumero12 = New System.Data.DataColumn("Numero12", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero12)
            Me.columnNumero13 = New System.Data.DataColumn("Numero13", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero13)
            Me.columnNumero14 = New System.Data.DataColumn("Numero14", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero14)
            Me.columnNumero15 = New System.Data.DataColumn("Numero15", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero15)
            Me.columnNumero16 = New System.Data.DataColumn("Numero16", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero16)
            Me.columnNumero17 = New System.Data.DataColumn("Numero17", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero17)
            Me.columnNumero18 = New System.Data.DataColumn("Numero18", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero18)
            Me.columnNumero19 = New System.Data.DataColumn("Numero19", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero19)
            Me.columnNumero20 = New System.Data.DataColumn("Numero20", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero20)
            Me.columnNumero21 = New System.Data.DataColumn("Numero21", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero21)
            Me.columnNumero22 = New System.Data.DataColumn("Numero22", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero22)
            Me.columnNumero23 = New System.Data.DataColumn("Numero23", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero23)
            Me.columnNumero24 = New System.Data.DataColumn("Numero24", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero24)
            Me.columnNumero25 = New System.Data.DataColumn("Numero25", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero25)
            Me.columnNumero26 = New System.Data.DataColumn("Numero26", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero26)
            Me.columnNumero27 = New System.Data.DataColumn("Numero27", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero27)
            Me.columnNumero28 = New System.Data.DataColumn("Numero28", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero28)
            Me.columnNumero29 = New System.Data.DataColumn("Numero29", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero29)
            Me.columnNumero30 = New System.Data.DataColumn("Numero30", GetType(Decimal), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumero30)
            Me.columnImagen1 = New System.Data.DataColumn("Imagen1", GetType(Byte()), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnImagen1)
            Me.columnImagen2 = New System.Data.DataColumn("Imagen2", GetType(Byte()), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnImagen2)
            Me.columnCheck1 = New System.Data.DataColumn("Check1", GetType(Boolean), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCheck1)
        End Sub
        
        Public Function NewDetalleRow() As DetalleRow
            Dim rowDetalleRow As DetalleRow = CType(Me.NewRow,DetalleRow)
            Return rowDetalleRow
        End Function
        
        Protected Overrides Function NewRowFromBuilder(ByVal builder As System.Data.DataRowBuilder) As System.Data.DataRow
            Return New DetalleRow(builder)
        End Function
        
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(DetalleRow)
        End Function
        
        Protected Overrides Sub OnRowChanged(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent DetalleRowChanged(Me, New DetalleRowChangeEvent(CType(e.Row,DetalleRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowChanging(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent DetalleRowChanging(Me, New DetalleRowChangeEvent(CType(e.Row,DetalleRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowDeleted(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent DetalleRowDeleted(Me, New DetalleRowChangeEvent(CType(e.Row,DetalleRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowDeleting(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent DetalleRowDeleting(Me, New DetalleRowChangeEvent(CType(e.Row,DetalleRow), e.Action))
        End Sub
        
        Public Sub RemoveDetalleRow(ByVal row As DetalleRow)
            Me.Rows.Remove(row)
        End Sub
        
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()>  _
    Partial Public Class DetalleRow
        Inherits System.Data.DataRow
        
        Private tableDetalle As DetalleDataTable
        
        Friend Sub New(ByVal rb As System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableDetalle = CType(Me.Table,DetalleDataTable)
        End Sub
        
        Public Property Campo1() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo1Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo1Column) = value
            End Set
        End Property
        
        Public Property Campo2() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo2Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo2Column) = value
            End Set
        End Property
        
        Public Property Campo3() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo3Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo3Column) = value
            End Set
        End Property
        
        Public Property Campo4() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo4Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo4Column) = value
            End Set
        End Property
        
        Public Property Campo5() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo5Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo5Column) = value
            End Set
        End Property
        
        Public Property Campo6() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo6Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo6Column) = value
            End Set
        End Property
        
        Public Property Campo7() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo7Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo7Column) = value
            End Set
        End Property
        
        Public Property Campo8() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo8Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo8Column) = value
            End Set
        End Property
        
        Public Property Campo9() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo9Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo9Column) = value
            End Set
        End Property
        
        Public Property Campo10() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo10Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo10Column) = value
            End Set
        End Property
        
        Public Property Campo11() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo11Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo11Column) = value
            End Set
        End Property
        
        Public Property Campo12() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo12Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo12Column) = value
            End Set
        End Property
        
        Public Property Campo13() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo13Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo13Column) = value
            End Set
        End Property
        
        Public Property Campo14() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo14Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo14Column) = value
            End Set
        End Property
        
        Public Property Campo15() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo15Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo15Column) = value
            End Set
        End Property
        
        Public Property Campo16() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo16Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo16Column) = value
            End Set
        End Property
        
        Public Property Campo17() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo17Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo17Column) = value
            End Set
        End Property
        
        Public Property Campo18() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo18Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo18Column) = value
            End Set
        End Property
        
        Public Property Campo19() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo19Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo19Column) = value
            End Set
        End Property
        
        Public Property Campo20() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo20Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo20Column) = value
            End Set
        End Property
        
        Public Property Campo21() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo21Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo21Column) = value
            End Set
        End Property
        
        Public Property Campo22() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo22Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo22Column) = value
            End Set
        End Property
        
        Public Property Campo23() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo23Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo23Column) = value
            End Set
        End Property
        
        Public Property Campo24() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo24Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo24Column) = value
            End Set
        End Property
        
        Public Property Campo25() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo25Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo25Column) = value
            End Set
        End Property
        
        Public Property Campo26() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo26Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo26Column) = value
            End Set
        End Property
        
        Public Property Campo27() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo27Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo27Column) = value
            End Set
        End Property
        
        Public Property Campo28() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo28Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo28Column) = value
            End Set
        End Property
        
        Public Property Campo29() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo29Column),String)
                Catch e As System.InvalidCastException
                    Throw New System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo29Column) = value
            End Set
        End Property
        
    End Class
    
End Class
