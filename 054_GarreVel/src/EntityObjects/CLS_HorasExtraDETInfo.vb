' Holds one detail row of an overtime record: a date, a week number, numeric amounts for overtime,
' rest days and holidays, and three whole-number fields. CLS_HorasExtraInfo keeps these rows in
' its Detalle list, and FieldNames lists the external field name for each property.
Namespace EntityObjects
Public Class CLS_HorasExtraDETInfo
    Private _Id As Integer
    Private _Fecha As Date
    ''' <summary>
    ''' NumerodeSemana, TiempoExtra, Descansos and Festivo are Double, so fractional values such as
    ''' 1.5 are kept as given. Nothing here rounds them or checks their range.
    ''' </summary>
    Private _NumerodeSemana As Double
    Private _TiempoExtra As Double
    Private _Descansos As Double
    Private _Festivo As Double
    ''' <summary>
    ''' Ejercicio, ExtraFijos and CuartosExtras are Integer, so they hold only whole numbers. All
    ''' three default to 0 when never set.
    ''' </summary>
    Private _Ejercicio As Integer
    Private _ExtraFijos As Integer
    Private _CuartosExtras As Integer

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    ''' <summary>
    ''' Fecha defaults to Date.MinValue (1/1/0001) if never assigned. Nothing ties it to
    ''' NumerodeSemana or Ejercicio, so keeping the three consistent is up to the caller.
    ''' </summary>
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(ByVal value As Date)
            _Fecha = value
        End Set
    End Property
    Public Property NumerodeSemana As Double
        Get
            Return _NumerodeSemana
        End Get
        Set(ByVal value As Double)
            _NumerodeSemana = value
        End Set
    End Property
    Public Property TiempoExtra As Double
        Get
            Return _TiempoExtra
        End Get
        Set(ByVal value As Double)
            _TiempoExtra = value
        End Set
    End Property
    Public Property Descansos As Double
        Get
            Return _Descansos
        End Get
        Set(ByVal value As Double)
            _Descansos = value
        End Set
    End Property
    Public Property Festivo As Double
        Get
            Return _Festivo
        End Get
        Set(ByVal value As Double)
            _Festivo = value
        End Set
    End Property

    Public Property Ejercicio As Integer
        Get
            Return _Ejercicio
        End Get
        Set(ByVal value As Integer)
            _Ejercicio = value
        End Set
    End Property
    Public Property ExtraFijos As Integer
        Get
            Return _ExtraFijos
        End Get
        Set(ByVal value As Integer)
            _ExtraFijos = value
        End Set
    End Property
    Public Property CuartosExtras As Integer
        Get
            Return _CuartosExtras
        End Get
        Set(ByVal value As Integer)
            _CuartosExtras = value
        End Set
    End Property

    ''' <summary>
    ''' The keys are copied exactly as written. The last three are descriptive names such as
    ''' "extra_fijos", not the prefix-and-number form of the others, so they cannot be derived from
    ''' a pattern and must be taken from here.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const Fecha = "fha579"
        Public Const NumerodeSemana = "num303"
        Public Const TiempoExtra = "num304"
        Public Const Descansos = "num314"
        Public Const Festivo = "num315"
        Public Const Ejercicio = "EJERCICIO"
        Public Const ExtraFijos = "extra_fijos"
        Public Const CuartosExtras = "cuartos_extras"
    End Class
End Class
End Namespace
