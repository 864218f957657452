' Holds one concept's accumulated amounts for each of the twelve months, plus its ClaveConcepto, a
' Descripcion text and an Integer Id. Every property only stores and returns its backing field, so
' no month total is derived from another and nothing validates the values. The nested FieldNames
' class pairs each property with a string key of the same member name, with Id mapped to Num_Doc
' as in the other accumulation classes.
Namespace ZALBENO.EntityObjects
Public Class CLS_AcumuladosMensualDETInfo

    Private _Id As Integer
    Private _ClaveConcepto As String
    ''' <summary>
    ''' Descripcion has no counterpart in the bimonthly or annual detail rows, so code copying rows
    ''' between these detail types has nothing to fill it from.
    ''' </summary>
    Private _Descripcion As String
    ''' <summary>
    ''' The twelve month fields are Doubles that default to 0, so a month that was never set reads
    ''' the same as a month whose amount really was zero.
    ''' </summary>
    Private _Enero As Double
    Private _Febrero As Double
    Private _Marzo As Double
    Private _Abril As Double
    Private _Mayo As Double
    Private _Junio As Double
    Private _Julio As Double
    Private _Agosto As Double
    Private _Septiembre As Double
    Private _Octubre As Double
    Private _Noviembre As Double
    Private _Diciembre As Double

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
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

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property

    ''' <summary>
    ''' Month properties use plain month names, unlike the Acum-prefixed names in
    ''' CLS_AcumuladosInfo. Mapping between the two classes pairs Enero with AcumEnero and so on by
    ''' hand, with Febrero pairing with the property spelled AcumFebreo.
    ''' </summary>
    Public Property Enero() As Double
        Get
            Return _Enero
        End Get
        Set(ByVal value As Double)
            _Enero = value
        End Set
    End Property

    Public Property Febrero() As Double
        Get
            Return _Febrero
        End Get
        Set(ByVal value As Double)
            _Febrero = value
        End Set
    End Property

    Public Property Marzo() As Double
        Get
            Return _Marzo
        End Get
        Set(ByVal value As Double)
            _Marzo = value
        End Set
    End Property

    Public Property Abril() As Double
        Get
            Return _Abril
        End Get
        Set(ByVal value As Double)
            _Abril = value
        End Set
    End Property

    Public Property Mayo() As Double
        Get
            Return _Mayo
        End Get
        Set(ByVal value As Double)
            _Mayo = value
        End Set
    End Property

    Public Property Junio() As Double
        Get
            Return _Junio
        End Get
        Set(ByVal value As Double)
            _Junio = value
        End Set
    End Property

    Public Property Julio() As Double
        Get
            Return _Julio
        End Get
        Set(ByVal value As Double)
            _Julio = value
        End Set
    End Property

    Public Property Agosto() As Double
        Get
            Return _Agosto
        End Get
        Set(ByVal value As Double)
            _Agosto = value
        End Set
    End Property

    Public Property Septiembre() As Double
        Get
            Return _Septiembre
        End Get
        Set(ByVal value As Double)
            _Septiembre = value
        End Set
    End Property

    Public Property Octubre() As Double
        Get
            Return _Octubre
        End Get
        Set(ByVal value As Double)
            _Octubre = value
        End Set
    End Property

    Public Property Noviembre() As Double
        Get
            Return _Noviembre
        End Get
        Set(ByVal value As Double)
            _Noviembre = value
        End Set
    End Property

    Public Property Diciembre() As Double
        Get
            Return _Diciembre
        End Get
        Set(ByVal value As Double)
            _Diciembre = value
        End Set
    End Property


    ''' <summary>
    ''' Month keys run num189 to num200 in calendar order; for example, Julio, the seventh month,
    ''' maps to num195, which is num189 plus 6. Descripcion uses txt562 while ClaveConcepto uses
    ''' cve209.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveConcepto As String = "cve209"
        Public Const Descripcion As String = "txt562"
        Public Const Enero As String = "num189"
        Public Const Febrero As String = "num190"
        Public Const Marzo As String = "num191"
        Public Const Abril As String = "num192"
        Public Const Mayo As String = "num193"
        Public Const Junio As String = "num194"
        Public Const Julio As String = "num195"
        Public Const Agosto As String = "num196"
        Public Const Septiembre As String = "num197"
        Public Const Octubre As String = "num198"
        Public Const Noviembre As String = "num199"
        Public Const Diciembre As String = "num200"

    End Class
End Class
End Namespace
