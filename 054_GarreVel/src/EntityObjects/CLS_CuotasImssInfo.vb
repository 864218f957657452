' Holds one dated set of values: a Fecha plus sixteen Double values. Most of them are paired as a
' Pat or Patron value and a Trab or Trabajado value; InvyVidaSalTope and CesyVejezSalTope are
' single values that follow their pairs. Each property returns exactly what was last assigned, so
' this class computes no totals, roundings or splits between the two sides. FieldNames maps each
' property to its column key: the Double keys run from num26 to num40 in declaration order, and
' AporPatronalINF uses num335.
Namespace EntityObjects
Public Class CLS_CuotasImssInfo

    Private _Id As Integer
    ''' <summary>
    ''' Fecha is the only date in this class; an unset instance reads Date.MinValue, which sorts
    ''' before any real date.
    ''' </summary>
    Private _Fecha As Date
    ''' <summary>
    ''' All rate fields are Double, and values like 0.1 cannot be held exactly in binary floating
    ''' point. Sums of several rates may therefore differ from the decimal total in the last digits;
    ''' for example, 0.1 + 0.2 gives 0.30000000000000004.
    ''' </summary>
    Private _CuotaFPatron As Double
    ''' <summary>
    ''' CuotaPropPatron and CuotaPropTrabajado are stored separately; the class neither adds them
    ''' nor checks their sum.
    ''' </summary>
    Private _CuotaPropPatron As Double
    Private _CuotaPropTrabajado As Double
    Private _CReserPenPatron As Double
    Private _CReserPenTrab As Double
    Private _PresenDPatron As Double
    Private _PresenDTrab As Double
    Private _InvalidezVidaPat As Double
    Private _InvalidezVidaTrab As Double
    ''' <summary>
    ''' InvyVidaSalTope follows the InvalidezVida pair and is a single Double that is not split by
    ''' side.
    ''' </summary>
    Private _InvyVidaSalTope As Double
    Private _Guarderia As Double
    Private _Retiro As Double
    Private _CesantiaVejezPat As Double
    ''' <summary>
    ''' The name is spelled CesaniaVejezTrab, so any code using it must use that exact name, and its
    ''' FieldNames constant has the same spelling.
    ''' </summary>
    Private _CesaniaVejezTrab As Double
    ''' <summary>
    ''' CesyVejezSalTope is likewise a single value following its pair.
    ''' </summary>
    Private _CesyVejezSalTope As Double
    ''' <summary>
    ''' AporPatronalINF has no Trab counterpart in this class.
    ''' </summary>
    Private _AporPatronalINF As Double

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Fecha As Date
        Get
            Return _Fecha 
        End Get
        Set(ByVal value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property CuotaFPatron As Double
        Get
            Return _CuotaFPatron 
        End Get
        Set(ByVal value As Double)
            _CuotaFPatron = value
        End Set
    End Property

    Public Property CuotaPropPatron As Double
        Get
            Return _CuotaPropPatron 
        End Get
        Set(ByVal value As Double)
            _CuotaPropPatron = value
        End Set
    End Property

    Public Property CuotaPropTrabajado As Double
        Get
            Return _CuotaPropTrabajado 
        End Get
        Set(ByVal value As Double)
            _CuotaPropTrabajado = value
        End Set
    End Property

    Public Property CReserPenPatron As Double
        Get
            Return _CReserPenPatron 
        End Get
        Set(ByVal value As Double)
            _CReserPenPatron = value
        End Set
    End Property

    Public Property CReserPenTrab As Double
        Get
            Return _CReserPenTrab 
        End Get
        Set(ByVal value As Double)
            _CReserPenTrab = value
        End Set
    End Property

    Public Property PresenDPatron As Double
        Get
            Return _PresenDPatron 
        End Get
        Set(ByVal value As Double)
            _PresenDPatron = value
        End Set
    End Property

    Public Property PresenDTrab As Double
        Get
            Return _PresenDTrab 
        End Get
        Set(ByVal value As Double)
            _PresenDTrab = value
        End Set
    End Property

    Public Property InvalidezVidaPat As Double
        Get
            Return _InvalidezVidaPat 
        End Get
        Set(ByVal value As Double)
            _InvalidezVidaPat = value
        End Set
    End Property

    Public Property InvalidezVidaTrab As Double
        Get
            Return _InvalidezVidaTrab 
        End Get
        Set(ByVal value As Double)
            _InvalidezVidaTrab = value
        End Set
    End Property

    Public Property InvyVidaSalTope As Double
        Get
            Return _InvyVidaSalTope 
        End Get
        Set(ByVal value As Double)
            _InvyVidaSalTope = value
        End Set
    End Property

    Public Property Guarderia As Double
        Get
            Return _Guarderia 
        End Get
        Set(ByVal value As Double)
            _Guarderia = value
        End Set
    End Property

    Public Property Retiro As Double
        Get
            Return _Retiro 
        End Get
        Set(ByVal value As Double)
            _Retiro = value
        End Set
    End Property

    Public Property CesantiaVejezPat As Double
        Get
            Return _CesantiaVejezPat 
        End Get
        Set(ByVal value As Double)
            _CesantiaVejezPat = value
        End Set
    End Property

    Public Property CesaniaVejezTrab As Double
        Get
            Return _CesaniaVejezTrab 
        End Get
        Set(ByVal value As Double)
            _CesaniaVejezTrab = value
        End Set
    End Property

    Public Property CesyVejezSalTope As Double
        Get
            Return _CesyVejezSalTope 
        End Get
        Set(ByVal value As Double)
            _CesyVejezSalTope = value
        End Set
    End Property

    Public Property AporPatronalINF As Double
        Get
            Return _AporPatronalINF 
        End Get
        Set(ByVal value As Double)
            _AporPatronalINF = value
        End Set
    End Property

    Public Class FieldNames

        ''' <summary>
        ''' This key is lower case "num_doc", as in CLS_ConocimientosInfo, while other classes use
        ''' "Num_Doc".
        ''' </summary>
        Public Const Id As String = "num_doc"
        ''' <summary>
        ''' Fecha's key is the only fha-prefixed one here; every other key after Id is num-prefixed,
        ''' matching the Double type of its property.
        ''' </summary>
        Public Const Fecha As String = "fha20"
        Public Const CuotaFPatron As String = "num26"
        Public Const CuotaPropPatron As String = "num27"
        Public Const CuotaPropTrabajado As String = "num28"
        Public Const CReserPenPatron As String = "num29"
        Public Const CReserPenTrab As String = "num30"
        Public Const PresenDPatron As String = "num31"
        Public Const PresenDTrab As String = "num32"
        Public Const InvalidezVidaPat As String = "num33"
        Public Const InvalidezVidaTrab As String = "num34"
        Public Const InvyVidaSalTope As String = "num35"
        Public Const Guarderia As String = "num36"
        Public Const Retiro As String = "num37"
        Public Const CesantiaVejezPat As String = "num38"
        Public Const CesaniaVejezTrab As String = "num39"
        Public Const CesyVejezSalTope As String = "num40"
        ''' <summary>
        ''' This key breaks the consecutive num26 to num40 run that the other Double properties
        ''' follow in declaration order.
        ''' </summary>
        Public Const AporPatronalINF As String = "num335"

    End Class

End Class
End Namespace
