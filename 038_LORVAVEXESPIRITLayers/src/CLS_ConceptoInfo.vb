' Holds one line of amounts with a key, a description and several flags and settings. Every Double
' setter except Saldo rounds its input to two decimals through Decimal before storing it. The four
' backing fields _cap1 to _cap4 each sit behind two properties: Cap1 to Cap4, and the Dias, Horas,
' Monto and Porcentaje group. A write through either name is therefore seen through the other. The
' only other setter that changes its input is TipoConcepto, which trims it.
Imports System

''' <summary>
''' The class adds no logic beyond the setters, so sums such as Total, Exento and Gravado are never
''' computed or checked against each other here.
''' </summary>
Public Class CLS_ConceptoInfo

    Private _ID As Integer
    Private _CLAVE_CONCEPTO As String
    Private _descripcion As String
    ''' <summary>
    ''' Each of these four fields backs two properties, for example _cap1 behind both Cap1 and Dias.
    ''' Renaming or re-pointing one property without the other breaks that shared view.
    ''' </summary>
    Private _cap1 As Double
    Private _cap2 As Double
    Private _cap3 As Double
    Private _cap4 As Double
    Private _total As Double
    ''' <summary>
    ''' _saldo is the only Double stored without rounding, so Saldo can hold more than two decimals.
    ''' </summary>
    Private _saldo As Double
    Private _exento As Double
    Private _gravado As Double
    Private _tipo As String
    Private _capturado As Boolean
    Private _ordenInsert As Integer
    Private _frecuencia As String
    Private _reglamento As Integer
    Private _totaliza As Boolean
    Private _impresion As Boolean
    Private _is_manejaSaldo As Boolean
    Private _is_restaSaldo As Boolean

    ''' <summary>
    ''' The empty constructor leaves every number at 0, every string at Nothing and every Boolean at
    ''' False. Because of that, TipoConcepto returns Nothing until it is set.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "Property"

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _descripcion
        End Get
        Set(ByVal Value As String)
            _descripcion = Value
        End Set
    End Property

    Public Property Cap1() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            ' CDec turns the Double into a Decimal, and Math.Round(Decimal, 2) rounds half to
            ' even. For example, 2.345 becomes 2.34 and 2.355 becomes 2.36. NaN, infinity or a
            ' value beyond Decimal's range makes CDec throw OverflowException.
            _cap1 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Cap2() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Cap3() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Cap4() As Double
        Get
            Return _cap4
        End Get
        Set(ByVal Value As Double)
            _cap4 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Total() As Double
        Get
            Return _total
        End Get
        Set(ByVal Value As Double)
            _total = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property TipoConcepto() As String
        Get
            Return _tipo
        End Get
        Set(ByVal Value As String)
            ' Trim is called on the incoming value, so assigning Nothing throws
            ' NullReferenceException instead of storing it.
            _tipo = Value.Trim()
        End Set
    End Property

    Public Property Exento() As Double
        Get
            Return _exento
        End Get
        Set(ByVal Value As Double)
            _exento = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Gravado() As Double
        Get
            Return _gravado
        End Get
        Set(ByVal Value As Double)
            _gravado = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Saldo() As Double
        Get
            Return _saldo
        End Get
        Set(ByVal Value As Double)
            ' The value is stored as given, with no two-decimal rounding.
            _saldo = Value
        End Set
    End Property

    Public Property IsManejaSaldo() As Boolean
        Get
            Return _is_manejaSaldo
        End Get
        Set(ByVal value As Boolean)
            _is_manejaSaldo = value
        End Set
    End Property

    Public Property IsRestaSaldo() As Boolean
        Get
            Return _is_restaSaldo
        End Get
        Set(ByVal value As Boolean)
            _is_restaSaldo = value
        End Set
    End Property

    Public Property Orden() As Integer
        Get
            Return _ordenInsert
        End Get
        Set(ByVal Value As Integer)
            _ordenInsert = Value
        End Set
    End Property

    Public Property Capturado() As Boolean
        Get
            Return _capturado
        End Get
        Set(ByVal value As Boolean)
            _capturado = value
        End Set
    End Property

    Public Property Frecuencia() As String
        Get
            Return _frecuencia
        End Get
        Set(ByVal Value As String)
            _frecuencia = Value
        End Set
    End Property

    Public Property Reglamento() As Integer
        Get
            Return _reglamento
        End Get
        Set(ByVal Value As Integer)
            _reglamento = Value
        End Set
    End Property

    Public Property Impresion As Boolean
        Get
            Return _impresion
        End Get
        Set(ByVal value As Boolean)
            _impresion = value
        End Set
    End Property

    Public Property Totaliza As Boolean
        Get
            Return _totaliza
        End Get
        Set(ByVal value As Boolean)
            _totaliza = value
        End Set
    End Property

#Region "ObjetosGraficos"
    ''' <summary>
    ''' Dias, Horas, Monto and Porcentaje read and write the same fields as Cap1, Cap2, Cap3 and
    ''' Cap4, with the same rounding.
    ''' </summary>
    Public Property Dias() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            _cap1 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Horas() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Monto() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property

    Public Property Porcentaje() As Double
        Get
            Return _cap4
        End Get
        Set(ByVal Value As Double)
            _cap4 = CDbl(Math.Round(CDec(Value), 2))
        End Set
    End Property
#End Region

#End Region

End Class
