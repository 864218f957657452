Namespace EntityObjects

#Region " CLS_AcumuladosAnualDET.vb "

	Public Class CLS_AcumuladosAnualDETInfo
		Private _Id As Int32
		Private _ClaveConcepto As String
		''' <summary>
		''' The five amounts are independent: nothing here sums them or keeps them consistent, and
		''' unset ones read as 0.
		''' </summary>
		Private _Anual As Double
		Private _PTU As Double
		Private _Aguinaldo As Double
		Private _Finiquito As Double
		Private _Especial As Double

		Public Property Id() As Int32
			Get
				Return _Id
			End Get
			Set(ByVal value As Int32)
				_Id = value
			End Set
		End Property
		Public Property ClaveConcepto() As String
			Get
				Return _ClaveConcepto
			End Get
			Set(ByVal value As String)
				_ClaveConcepto = value
			End Set
		End Property
		Public Property Anual() As Double
			Get
				Return _Anual
			End Get
			Set(ByVal value As Double)
				_Anual = value
			End Set
		End Property
		Public Property PTU() As Double
			Get
				Return _PTU
			End Get
			Set(ByVal value As Double)
				_PTU = value
			End Set
		End Property
		Public Property Aguinaldo() As Double
			Get
				Return _Aguinaldo
			End Get
			Set(ByVal value As Double)
				_Aguinaldo = value
			End Set
		End Property
		Public Property Finiquito() As Double
			Get
				Return _Finiquito
			End Get
			Set(ByVal value As Double)
				_Finiquito = value
			End Set
		End Property
		Public Property Especial() As Double
			Get
				Return _Especial
			End Get
			Set(ByVal value As Double)
				_Especial = value
			End Set
		End Property
        
        ''' <summary>
        ''' Each constant must match its external field exactly, or a lookup by these names will not
        ''' find a renamed field.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveConcepto As String = "cve213"
            Public Const Anual As String = "num209"
            Public Const PTU As String = "num210"
            Public Const Aguinaldo As String = "num211"
            Public Const Finiquito As String = "num212"
            Public Const Especial As String = "num213"
        End Class
	End Class
#End Region


End Namespace
