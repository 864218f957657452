' Holds one detail row of contract data: identifiers, name parts, contract dates, a duration, a
' state text and an accumulated day count. Each is a plain get/set property over a private field,
' with no checks or conversions. The nested FieldNames class pairs every property with an external
' field name, so callers can use a constant instead of a literal. Instances are collected in the
' Detalle list of CLS_AcomulaContratosInfo.
Namespace EntityObjects

#Region " CLS_AcomulaContratosDET.vb "

	Public Class CLS_AcomulaContratosDETInfo
		Private _Id As Int32
		Private _Clave As String
		Private _Paterno As String
		Private _Materno As String
		Private _Nombre As String
		''' <summary>
		''' Date fields that are never set hold Date.MinValue, not Nothing, so code reading them
		''' must compare against that value to spot a missing date.
		''' </summary>
		Private _UltimoContrato As Date
		Private _Duracion As Double
		Private _FechaFin As Date
		Private _Estado As String
		''' <summary>
		''' Kept as a Double like Duracion, so fractional day counts pass through without rounding;
		''' unset values read as 0.
		''' </summary>
		Private _DiasAcomulados As Double
		Private _FechaUltimoContrato As Date

		Public Property Id() As Int32
			Get
				Return _Id
			End Get
			Set(ByVal value As Int32)
				_Id = value
			End Set
		End Property
		Public Property Clave() As String
			Get
				Return _Clave
			End Get
			Set(ByVal value As String)
				_Clave = value
			End Set
		End Property
		Public Property Paterno() As String
			Get
				Return _Paterno
			End Get
			Set(ByVal value As String)
				_Paterno = value
			End Set
		End Property
		Public Property Materno() As String
			Get
				Return _Materno
			End Get
			Set(ByVal value As String)
				_Materno = value
			End Set
		End Property
		Public Property Nombre() As String
			Get
				Return _Nombre
			End Get
			Set(ByVal value As String)
				_Nombre = value
			End Set
		End Property
		Public Property UltimoContrato() As Date
			Get
				Return _UltimoContrato
			End Get
			Set(ByVal value As Date)
				_UltimoContrato = value
			End Set
		End Property
		Public Property Duracion() As Double
			Get
				Return _Duracion
			End Get
			Set(ByVal value As Double)
				_Duracion = value
			End Set
		End Property
		Public Property FechaFin() As Date
			Get
				Return _FechaFin
			End Get
			Set(ByVal value As Date)
				_FechaFin = value
			End Set
		End Property
		Public Property Estado() As String
			Get
				Return _Estado
			End Get
			Set(ByVal value As String)
				_Estado = value
			End Set
		End Property
		Public Property DiasAcomulados() As Double
			Get
				Return _DiasAcomulados
			End Get
			Set(ByVal value As Double)
				_DiasAcomulados = value
			End Set
		End Property
		Public Property FechaUltimoContrato() As Date
			Get
				Return _FechaUltimoContrato
			End Get
			Set(ByVal value As Date)
				_FechaUltimoContrato = value
			End Set
		End Property

        ''' <summary>
        ''' Id uses the same Num_Doc name as the FieldNames class of CLS_AcomulaContratosInfo. The
        ''' other strings are field codes that must match the fields they name exactly.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve214"
            Public Const Paterno As String = "txt391"
            Public Const Materno As String = "txt392"
            Public Const Nombre As String = "txt393"
            Public Const UltimoContrato As String = "fha394"
            Public Const Duracion As String = "num214"
            Public Const FechaFin As String = "fha395"
            Public Const Estado As String = "txt396"
            Public Const DiasAcomulados As String = "num215"
            Public Const FechaUltimoContrato As String = "fha397"
        End Class
	End Class
#End Region


End Namespace
