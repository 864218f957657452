' Holds one detail row of a last-movement record: an Id, four salary amounts as Doubles and a
' Fecha, each behind a read/write property with no logic, plus a FieldNames key for each.
' Instances are collected in the Detalle list of CLS_UltimoMovimientoInfo. This class has no field
' pointing back to its header, so the link exists only through that list.
Imports Minetra.Common

Namespace EntityObjects
Public Class CLS_UltimoMovimientoDETInfo
    Private _Id As Integer
    Private _SueldoDiario As Double
    Private _SueldoVariable As Double
    Private _SueldoIntegrado As Double
    Private _SueldoIntReal As Double
    ''' <summary>
    ''' Fecha defaults to Date.MinValue when not set. It is the only date in either movement class.
    ''' </summary>
    Private _Fecha As Date
    ''' <summary>
    ''' The salary keys here run from num263 to num266, while the header class uses num259 to
    ''' num262. The same property name therefore maps to a different key in each class.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const SueldoDiario As String = "num263"
        Public Const SueldoVariable As String = "num264"
        Public Const SueldoIntegrado As String = "num265"
        Public Const SueldoIntReal As String = "num266"
        Public Const Fecha As String = "fha476"
#Region "HEADER"
#End Region
    End Class
    Public Property Id() As Integer
        Get
            Return Me._Id
        End Get
        Set(ByVal Value As Integer)
            Me._Id = Value
        End Set
    End Property
    Public Property SueldoDiario() As Double
        Get
            Return Me._SueldoDiario
        End Get
        Set(ByVal Value As Double)
            Me._SueldoDiario = Value
        End Set
    End Property
    Public Property SueldoVariable() As Double
        Get
            Return Me._SueldoVariable
        End Get
        Set(ByVal Value As Double)
            Me._SueldoVariable = Value
        End Set
    End Property
    Public Property SueldoIntegrado() As Double
        Get
            Return Me._SueldoIntegrado
        End Get
        Set(ByVal Value As Double)
            Me._SueldoIntegrado = Value
        End Set
    End Property
    Public Property SueldoIntReal() As Double
        Get
            Return Me._SueldoIntReal
        End Get
        Set(ByVal Value As Double)
            Me._SueldoIntReal = Value
        End Set
    End Property
    Public Property Fecha() As Date
        Get
            Return Me._Fecha
        End Get
        Set(ByVal Value As Date)
            Me._Fecha = Value
        End Set
    End Property
End Class
End Namespace
