' Holds a single record of range and option values, all as Strings except the Integer Id, with
' pass-through properties over private fields. The nested FieldNames class gives each property's
' storage column. Id uses Num_Doc, nine properties use the consecutive codes cve65 to cve73, and
' the last three use their own property names as column names. No property parses, orders or
' checks its value, so any comparison between initial and final bounds is up to the caller.
Namespace EntityObjects
Public Class CLS_ParametrosInfo
	Private _Id As Integer
	''' <summary>
	''' These bounds are Strings, so if they hold digits, a text comparison puts "10" before "9".
	''' Convert them to numbers before testing that an initial value is not after its final one.
	''' </summary>
	Private _MesInicial As String
	Private _MesFinal As String
	Private _AnoInicio As String
	Private _AnoFinal As String
	Private _BimestreInicial As String
	Private _BimestreFinal As String
	Private _Especial1 As String
	Private _Especial2 As String
	Private _MesAcomulacion As String
	Private _Mes_Contable As String
	''' <summary>
	''' Incluye_Bajas and Incluye_Ingresos are Strings rather than Booleans, so callers test them
	''' against the stored text. Either one is Nothing when never set.
	''' </summary>
	Private _Incluye_Bajas As String
	Private _Incluye_Ingresos As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' cve65 to cve73 are consecutive and follow declaration order, unlike the codes in the
        ''' parameter record.
        ''' </summary>
        Public Const MesInicial As String = "cve65"
        Public Const MesFinal As String = "cve66"
        Public Const AnoInicio As String = "cve67"
        Public Const AnoFinal As String = "cve68"
        Public Const BimestreInicial As String = "cve69"
        Public Const BimestreFinal As String = "cve70"
        Public Const Especial1 As String = "cve71"
        Public Const Especial2 As String = "cve72"
        Public Const MesAcomulacion As String = "cve73"
        ''' <summary>
        ''' These three constants hold the property names as literal text, so renaming a property
        ''' leaves its constant unchanged, and the constant must still match the stored column.
        ''' </summary>
        Public Const Mes_Contable As String = "Mes_Contable"
        Public Const Incluye_Bajas As String = "Incluye_Bajas"
        Public Const Incluye_Ingresos As String = "Incluye_Ingresos"
    End Class

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Public Property MesInicial As String
        Get
            Return _MesInicial
        End Get
        Set(value As String)
            _MesInicial = value
        End Set
    End Property

    Public Property MesFinal As String
        Get
            Return _MesFinal
        End Get
        Set(value As String)
            _MesFinal = value
        End Set
    End Property

    Public Property AnoInicio As String
        Get
            Return _AnoInicio
        End Get
        Set(value As String)
            _AnoInicio = value
        End Set
    End Property

    Public Property AnoFinal As String
        Get
            Return _AnoFinal
        End Get
        Set(value As String)
            _AnoFinal = value
        End Set
    End Property

    Public Property BimestreInicial As String
        Get
            Return _BimestreInicial
        End Get
        Set(value As String)
            _BimestreInicial = value
        End Set
    End Property

    Public Property BimestreFinal As String
        Get
            Return _BimestreFinal
        End Get
        Set(value As String)
            _BimestreFinal = value
        End Set
    End Property

    Public Property Especial1 As String
        Get
            Return _Especial1
        End Get
        Set(value As String)
            _Especial1 = value
        End Set
    End Property

    Public Property Especial2 As String
        Get
            Return _Especial2
        End Get
        Set(value As String)
            _Especial2 = value
        End Set
    End Property

    Public Property MesAcomulacion As String
        Get
            Return _MesAcomulacion
        End Get
        Set(value As String)
            _MesAcomulacion = value
        End Set
    End Property

    Public Property Mes_Contable As String
        Get
            Return _Mes_Contable
        End Get
        Set(value As String)
            _Mes_Contable = value
        End Set
    End Property

    Public Property Incluye_Bajas As String
        Get
            Return _Incluye_Bajas
        End Get
        Set(value As String)
            _Incluye_Bajas = value
        End Set
    End Property

    Public Property Incluye_Ingresos As String
        Get
            Return _Incluye_Ingresos
        End Get
        Set(value As String)
            _Incluye_Ingresos = value
        End Set
    End Property
End Class

End Namespace
