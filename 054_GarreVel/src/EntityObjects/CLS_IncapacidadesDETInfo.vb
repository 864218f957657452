' Holds one detail row of a disability record: two dates, two text values, a number, a type and
' classification pair, and a folio text. Five properties carry the raw names of their external
' fields: txt201, fha200, fha325, txt202 and num107. In FieldNames those five map to themselves,
' while the descriptively named properties map to coded keys.
Namespace EntityObjects
Public Class CLS_IncapacidadesDETInfo
    Private _Id As Integer
    Private _txt201 As String
    ''' <summary>
    ''' fha200 and fha325 default to Date.MinValue when unset, and nothing here checks their order.
    ''' </summary>
    Private _fha200 As Date
    Private _fha325 As Date
    Private _txt202 As String
    ''' <summary>
    ''' TipoIncapacidad and Clasificacion are stored as plain text. In FieldNames they map to
    ''' cve-prefixed keys, the prefix other classes here use for key fields.
    ''' </summary>
    Private _TipoIncapacidad As String
    Private _Clasificacion As String
    ''' <summary>
    ''' num107 is a Double and defaults to 0 when never set.
    ''' </summary>
    Private _num107 As Double
    Private _FoliodeIncapacidad As String

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property txt201 As String
        Get
            Return _txt201
        End Get
        Set(ByVal value As String)
            _txt201 = value
        End Set
    End Property
    Public Property fha200 As Date
        Get
            Return _fha200
        End Get
        Set(ByVal value As Date)
            _fha200 = value
        End Set
    End Property
    Public Property fha325 As Date
        Get
            Return _fha325
        End Get
        Set(ByVal value As Date)
            _fha325 = value
        End Set
    End Property
    Public Property txt202 As String
        Get
            Return _txt202
        End Get
        Set(ByVal value As String)
            _txt202 = value
        End Set
    End Property
    Public Property TipoIncapacidad As String
        Get
            Return _TipoIncapacidad
        End Get
        Set(ByVal value As String)
            _TipoIncapacidad = value
        End Set
    End Property
    Public Property Clasificacion As String
        Get
            Return _Clasificacion
        End Get
        Set(ByVal value As String)
            _Clasificacion = value
        End Set
    End Property
    Public Property num107 As Double
        Get
            Return _num107
        End Get
        Set(ByVal value As Double)
            _num107 = value
        End Set
    End Property
    Public Property FoliodeIncapacidad As String
        Get
            Return _FoliodeIncapacidad
        End Get
        Set(ByVal value As String)
            _FoliodeIncapacidad = value
        End Set
    End Property

    ''' <summary>
    ''' For the raw-named properties, each constant equals its own property name, so the property
    ''' name and the field name string are the same. Only Id, TipoIncapacidad, Clasificacion and
    ''' FoliodeIncapacidad map to different strings.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const txt201 = "txt201"
        Public Const fha200 = "fha200"
        Public Const fha325 = "fha325"
        Public Const txt202 = "txt202"
        Public Const TipoIncapacidad = "cve267"
        Public Const Clasificacion = "cve268"
        Public Const num107 = "num107"
        Public Const FoliodeIncapacidad = "txt530"
    End Class
End Class
End Namespace
