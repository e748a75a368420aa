Option Strict Off
Option Explicit On

Partial Public Class DsBalance
    Inherits Global.System.Data.DataSet
    
    Partial Public Class CabeceraRow
        Inherits Global.System.Data.DataRow
        
        Public Property Campo31() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo31Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo31Column) = value
            End Set
        End Property
        
        Public Property Campo32() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo32Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo32Column) = value
            End Set
        End Property
        
        Public Property Campo33() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo33Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo33Column) = value
            End Set
        End Property
        
        Public Property Campo34() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo34Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo34Column) = value
            End Set
        End Property
        
        Public Property Campo35() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo35Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo35Column) = value
            End Set
        End Property
        
        Public Property Campo36() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo36Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo36Column) = value
            End Set
        End Property
        
        Public Property Campo37() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo37Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo37Column) = value
            End Set
        End Property
        
        Public Property Campo38() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo38Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo38Column) = value
            End Set
        End Property
        
        Public Property Campo39() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo39Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo39Column) = value
            End Set
        End Property
        
        Public Property Campo40() As String
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Campo40Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Campo40Column) = value
            End Set
        End Property
        
        Public Property Numero1() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero1Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero1Column) = value
            End Set
        End Property
        
        Public Property Numero2() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero2Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero2Column) = value
            End Set
        End Property
        
        Public Property Numero3() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero3Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero3Column) = value
            End Set
        End Property
        
        Public Property Numero4() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero4Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero4Column) = value
            End Set
        End Property
        
        Public Property Numero5() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero5Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero5Column) = value
            End Set
        End Property
        
        Public Property Numero6() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero6Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero6Column) = value
            End Set
        End Property
        
        Public Property Numero7() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero7Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero7Column) = value
            End Set
        End Property
        
        Public Property Numero8() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero8Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero8Column) = value
            End Set
        End Property
        
        Public Property Numero9() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero9Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero9Column) = value
            End Set
        End Property
        
        Public Property Numero10() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero10Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero10Column) = value
            End Set
        End Property
        
        Public Property Numero11() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero11Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero11Column) = value
            End Set
        End Property
        
        Public Property Numero12() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero12Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero12Column) = value
            End Set
        End Property
        
        Public Property Numero13() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero13Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero13Column) = value
            End Set
        End Property
        
        Public Property Numero14() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero14Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero14Column) = value
            End Set
        End Property
        
        Public Property Numero15() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero15Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero15Column) = value
            End Set
        End Property
        
        Public Property Numero16() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero16Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero16Column) = value
            End Set
        End Property
        
        Public Property Numero17() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero17Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero17Column) = value
            End Set
        End Property
        
        Public Property Numero18() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero18Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero18Column) = value
            End Set
        End Property
        
        Public Property Numero19() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero19Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero19Column) = value
            End Set
        End Property
        
        Public Property Numero20() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableCabecera.Numero20Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCabecera.Numero20Column) = value
            End Set
        End Property
        
        Public Function IsCampo1Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo1Column)
        End Function
        
        Public Sub SetCampo1Null()
            Me(Me.tableCabecera.Campo1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo2Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo2Column)
        End Function
        
        Public Sub SetCampo2Null()
            Me(Me.tableCabecera.Campo2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo3Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo3Column)
        End Function
        
        Public Sub SetCampo3Null()
            Me(Me.tableCabecera.Campo3Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo4Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo4Column)
        End Function
        
        Public Sub SetCampo4Null()
            Me(Me.tableCabecera.Campo4Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo5Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo5Column)
        End Function
        
        Public Sub SetCampo5Null()
            Me(Me.tableCabecera.Campo5Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo6Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo6Column)
        End Function
        
        Public Sub SetCampo6Null()
            Me(Me.tableCabecera.Campo6Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo7Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo7Column)
        End Function
        
        Public Sub SetCampo7Null()
            Me(Me.tableCabecera.Campo7Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo8Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo8Column)
        End Function
        
        Public Sub SetCampo8Null()
            Me(Me.tableCabecera.Campo8Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo9Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo9Column)
        End Function
        
        Public Sub SetCampo9Null()
            Me(Me.tableCabecera.Campo9Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo10Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo10Column)
        End Function
        
        Public Sub SetCampo10Null()
            Me(Me.tableCabecera.Campo10Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo11Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo11Column)
        End Function
        
        Public Sub SetCampo11Null()
            Me(Me.tableCabecera.Campo11Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo12Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo12Column)
        End Function
        
        Public Sub SetCampo12Null()
            Me(Me.tableCabecera.Campo12Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo13Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo13Column)
        End Function
        
        Public Sub SetCampo13Null()
            Me(Me.tableCabecera.Campo13Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo14Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo14Column)
        End Function
        
        Public Sub SetCampo14Null()
            Me(Me.tableCabecera.Campo14Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo15Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo15Column)
        End Function
        
        Public Sub SetCampo15Null()
            Me(Me.tableCabecera.Campo15Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo16Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo16Column)
        End Function
        
        Public Sub SetCampo16Null()
            Me(Me.tableCabecera.Campo16Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo17Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo17Column)
        End Function
        
        Public Sub SetCampo17Null()
            Me(Me.tableCabecera.Campo17Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo18Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo18Column)
        End Function
        
        Public Sub SetCampo18Null()
            Me(Me.tableCabecera.Campo18Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo19Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo19Column)
        End Function
        
        Public Sub SetCampo19Null()
            Me(Me.tableCabecera.Campo19Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo20Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo20Column)
        End Function
        
        Public Sub SetCampo20Null()
            Me(Me.tableCabecera.Campo20Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo21Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo21Column)
        End Function
        
        Public Sub SetCampo21Null()
            Me(Me.tableCabecera.Campo21Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo22Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo22Column)
        End Function
        
        Public Sub SetCampo22Null()
            Me(Me.tableCabecera.Campo22Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo23Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo23Column)
        End Function
        
        Public Sub SetCampo23Null()
            Me(Me.tableCabecera.Campo23Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo24Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo24Column)
        End Function
        
        Public Sub SetCampo24Null()
            Me(Me.tableCabecera.Campo24Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo25Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo25Column)
        End Function
        
        Public Sub SetCampo25Null()
            Me(Me.tableCabecera.Campo25Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo26Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo26Column)
        End Function
        
        Public Sub SetCampo26Null()
            Me(Me.tableCabecera.Campo26Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo27Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo27Column)
        End Function
        
        Public Sub SetCampo27Null()
            Me(Me.tableCabecera.Campo27Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo28Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo28Column)
        End Function
        
        Public Sub SetCampo28Null()
            Me(Me.tableCabecera.Campo28Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo29Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo29Column)
        End Function
        
        Public Sub SetCampo29Null()
            Me(Me.tableCabecera.Campo29Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo30Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo30Column)
        End Function
        
        Public Sub SetCampo30Null()
            Me(Me.tableCabecera.Campo30Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo31Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo31Column)
        End Function
        
        Public Sub SetCampo31Null()
            Me(Me.tableCabecera.Campo31Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo32Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo32Column)
        End Function
        
        Public Sub SetCampo32Null()
            Me(Me.tableCabecera.Campo32Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo33Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo33Column)
        End Function
        
        Public Sub SetCampo33Null()
            Me(Me.tableCabecera.Campo33Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo34Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo34Column)
        End Function
        
        Public Sub SetCampo34Null()
            Me(Me.tableCabecera.Campo34Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo35Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo35Column)
        End Function
        
        Public Sub SetCampo35Null()
            Me(Me.tableCabecera.Campo35Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo36Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo36Column)
        End Function
        
        Public Sub SetCampo36Null()
            Me(Me.tableCabecera.Campo36Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo37Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo37Column)
        End Function
        
        Public Sub SetCampo37Null()
            Me(Me.tableCabecera.Campo37Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo38Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo38Column)
        End Function
        
        Public Sub SetCampo38Null()
            Me(Me.tableCabecera.Campo38Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo39Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo39Column)
        End Function
        
        Public Sub SetCampo39Null()
            Me(Me.tableCabecera.Campo39Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCampo40Null() As Boolean
            Return Me.IsNull(Me.tableCabecera.Campo40Column)
        End Function
        
        Public Sub SetCampo40Null()
            Me(Me.tableCabecera.Campo40Column) = Global.System.Convert.DBNull
        End Sub
        
    End Class
    
End Class
