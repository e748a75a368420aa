Partial Public Class DsBalance
    Inherits Global.System.Data.DataSet
    
	Partial Public Class DetalleRow
		Inherits Global.System.Data.DataRow
		
		Public Property Campo30() As String
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Campo30Column),String)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Campo30Column) = value
			End Set
		End Property
		
		Public Property Numero1() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero1Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero1Column) = value
			End Set
		End Property
		
		Public Property Numero2() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero2Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero2Column) = value
			End Set
		End Property
		
		Public Property Numero3() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero3Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero3Column) = value
			End Set
		End Property
		
		Public Property Numero4() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero4Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero4Column) = value
			End Set
		End Property
		
		Public Property Numero5() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero5Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero5Column) = value
			End Set
		End Property
		
		Public Property Numero6() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero6Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero6Column) = value
			End Set
		End Property
		
		Public Property Numero7() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero7Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero7Column) = value
			End Set
		End Property
		
		Public Property Numero8() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero8Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero8Column) = value
			End Set
		End Property
		
		Public Property Numero9() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero9Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero9Column) = value
			End Set
		End Property
		
		Public Property Numero10() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero10Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero10Column) = value
			End Set
		End Property
		
		Public Property Numero11() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero11Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero11Column) = value
			End Set
		End Property
		
		Public Property Numero12() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero12Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero12Column) = value
			End Set
		End Property
		
		Public Property Numero13() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero13Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero13Column) = value
			End Set
		End Property
		
		Public Property Numero14() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero14Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero14Column) = value
			End Set
		End Property
		
		Public Property Numero15() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero15Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero15Column) = value
			End Set
		End Property
		
		Public Property Numero16() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero16Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero16Column) = value
			End Set
		End Property
		
		Public Property Numero17() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero17Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero17Column) = value
			End Set
		End Property
		
		Public Property Numero18() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero18Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero18Column) = value
			End Set
		End Property
		
		Public Property Numero19() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero19Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero19Column) = value
			End Set
		End Property
		
		Public Property Numero20() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero20Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero20Column) = value
			End Set
		End Property
		
		Public Property Numero21() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero21Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero21Column) = value
			End Set
		End Property
		
		Public Property Numero22() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero22Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero22Column) = value
			End Set
		End Property
		
		Public Property Numero23() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero23Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero23Column) = value
			End Set
		End Property
		
		Public Property Numero24() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero24Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero24Column) = value
			End Set
		End Property
		
		Public Property Numero25() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero25Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero25Column) = value
			End Set
		End Property
		
		Public Property Numero26() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero26Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero26Column) = value
			End Set
		End Property
		
		Public Property Numero27() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero27Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero27Column) = value
			End Set
		End Property
		
		Public Property Numero28() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero28Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero28Column) = value
			End Set
		End Property
		
		Public Property Numero29() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero29Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero29Column) = value
			End Set
		End Property
		
		Public Property Numero30() As Decimal
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Numero30Column),Decimal)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Numero30Column) = value
			End Set
		End Property
		
		Public Property Imagen1() As Byte()
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Imagen1Column),Byte())
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Imagen1Column) = value
			End Set
		End Property
		
		Public Property Imagen2() As Byte()
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Imagen2Column),Byte())
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Imagen2Column) = value
			End Set
		End Property
		
		Public Property Check1() As Boolean
			Get
				Try 
					Return CType(Me(Me.tableDetalle.Check1Column),Boolean)
				Catch e As Global.System.InvalidCastException
					Throw New Global.System.Data.StrongTypingException("No se puede obtener el valor porque es DBNull.", e)
				End Try
			End Get
			Set
				Me(Me.tableDetalle.Check1Column) = value
			End Set
		End Property
		
		Public Function IsCampo1Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo1Column)
		End Function
		
		Public Sub SetCampo1Null()
			Me(Me.tableDetalle.Campo1Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo2Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo2Column)
		End Function
		
		Public Sub SetCampo2Null()
			Me(Me.tableDetalle.Campo2Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo3Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo3Column)
		End Function
		
		Public Sub SetCampo3Null()
			Me(Me.tableDetalle.Campo3Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo4Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo4Column)
		End Function
		
		Public Sub SetCampo4Null()
			Me(Me.tableDetalle.Campo4Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo5Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo5Column)
		End Function
		
		Public Sub SetCampo5Null()
			Me(Me.tableDetalle.Campo5Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo6Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo6Column)
		End Function
		
		Public Sub SetCampo6Null()
			Me(Me.tableDetalle.Campo6Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo7Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo7Column)
		End Function
		
		Public Sub SetCampo7Null()
			Me(Me.tableDetalle.Campo7Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo8Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo8Column)
		End Function
		
		Public Sub SetCampo8Null()
			Me(Me.tableDetalle.Campo8Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo9Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo9Column)
		End Function
		
		Public Sub SetCampo9Null()
			Me(Me.tableDetalle.Campo9Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo10Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo10Column)
		End Function
		
		Public Sub SetCampo10Null()
			Me(Me.tableDetalle.Campo10Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo11Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo11Column)
		End Function
		
		Public Sub SetCampo11Null()
			Me(Me.tableDetalle.Campo11Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo12Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo12Column)
		End Function
		
		Public Sub SetCampo12Null()
			Me(Me.tableDetalle.Campo12Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo13Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo13Column)
		End Function
		
		Public Sub SetCampo13Null()
			Me(Me.tableDetalle.Campo13Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo14Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo14Column)
		End Function
		
		Public Sub SetCampo14Null()
			Me(Me.tableDetalle.Campo14Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo15Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo15Column)
		End Function
		
		Public Sub SetCampo15Null()
			Me(Me.tableDetalle.Campo15Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo16Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo16Column)
		End Function
		
		Public Sub SetCampo16Null()
			Me(Me.tableDetalle.Campo16Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo17Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo17Column)
		End Function
		
		Public Sub SetCampo17Null()
			Me(Me.tableDetalle.Campo17Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo18Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo18Column)
		End Function
		
		Public Sub SetCampo18Null()
			Me(Me.tableDetalle.Campo18Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo19Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo19Column)
		End Function
		
		Public Sub SetCampo19Null()
			Me(Me.tableDetalle.Campo19Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo20Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo20Column)
		End Function
		
		Public Sub SetCampo20Null()
			Me(Me.tableDetalle.Campo20Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo21Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo21Column)
		End Function
		
		Public Sub SetCampo21Null()
			Me(Me.tableDetalle.Campo21Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo22Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo22Column)
		End Function
		
		Public Sub SetCampo22Null()
			Me(Me.tableDetalle.Campo22Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo23Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo23Column)
		End Function
		
		Public Sub SetCampo23Null()
			Me(Me.tableDetalle.Campo23Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo24Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo24Column)
		End Function
		
		Public Sub SetCampo24Null()
			Me(Me.tableDetalle.Campo24Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo25Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo25Column)
		End Function
		
		Public Sub SetCampo25Null()
			Me(Me.tableDetalle.Campo25Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo26Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo26Column)
		End Function
		
		Public Sub SetCampo26Null()
			Me(Me.tableDetalle.Campo26Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo27Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo27Column)
		End Function
		
		Public Sub SetCampo27Null()
			Me(Me.tableDetalle.Campo27Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo28Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo28Column)
		End Function
		
		Public Sub SetCampo28Null()
			Me(Me.tableDetalle.Campo28Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo29Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo29Column)
		End Function
		
		Public Sub SetCampo29Null()
			Me(Me.tableDetalle.Campo29Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsCampo30Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Campo30Column)
		End Function
		
		Public Sub SetCampo30Null()
			Me(Me.tableDetalle.Campo30Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsNumero1Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Numero1Column)
		End Function
		
		Public Sub SetNumero1Null()
			Me(Me.tableDetalle.Numero1Column) = Global.System.Convert.DBNull
		End Sub
		
		Public Function IsNumero2Null() As Boolean
			Return Me.IsNull(Me.tableDetalle.Numero2Column)
		End Function
		
	End Class
	
End Class
