' Holds one entry of the minimum-wage history: a date, values for zones A, B and C, and a Tope
' value, with FieldNames giving each property's stored field name.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistorialMinimos.
''' </summary>
''' <remarks>
'''<para>Tabla Para Registrar el Historial de Movimientos en los Salarios Minimos</para>
'''</remarks>
Public Class CLS_HistorialMinimosInfo
    Private _Id As Integer
    ''' <summary>
    ''' Fecha reads as Date.MinValue until set. Nothing in the class keeps entries unique per date,
    ''' so two objects may carry the same Fecha.
    ''' </summary>
    Private _Fecha As Date
    ''' <summary>
    ''' The Double fields start at 0 and accept any Double, including negative values or NaN. No
    ''' setter compares the zones with each other or with Tope.
    ''' </summary>
    Private _ZonaA As Double
    Private _ZonaB As Double
    Private _ZonaC As Double
    Private _Tope As Double

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Fecha() As Date
        Get
            Return _Fecha
        End Get
        Set(ByVal value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property ZonaA() As Double
        Get
            Return _ZonaA
        End Get
        Set(ByVal value As Double)
            _ZonaA = value
        End Set
    End Property

    Public Property ZonaB() As Double
        Get
            Return _ZonaB
        End Get
        Set(ByVal value As Double)
            _ZonaB = value
        End Set
    End Property

    Public Property ZonaC() As Double
        Get
            Return _ZonaC
        End Get
        Set(ByVal value As Double)
            _ZonaC = value
        End Set
    End Property

    Public Property Tope() As Double
        Get
            Return _Tope
        End Get
        Set(ByVal value As Double)
            _Tope = value
        End Set
    End Property


    Public Class FieldNames
        ''' <summary>
        ''' As in every class here, Id maps to "Num_Doc".
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha17"
        Public Const ZonaA As String = "num17"
        Public Const ZonaB As String = "num18"
        Public Const ZonaC As String = "num19"
        Public Const Tope As String = "num20"
    End Class

End Class
End Namespace
