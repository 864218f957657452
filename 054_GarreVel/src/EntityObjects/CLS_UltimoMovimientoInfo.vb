' Holds the header of a last-movement record: a worker key, four salary amounts and a Detalle list
' of CLS_UltimoMovimientoDETInfo rows, each behind a read/write property with no logic. The header
' and its rows share salary property names but not keys, so code that copies values between them
' must use each class's own FieldNames constants.
Imports System.Collections.Generic
Imports Minetra.Common

Namespace EntityObjects
Public Class CLS_UltimoMovimientoInfo
    Private _Id As Integer
    Private _ClaveTrabajador As String
    Private _SueldoDiario As Double
    Private _SueldoVariable As Double
    Private _SueldoIntegrado As Double
    Private _SueldoIntReal As Double
    ''' <summary>
    ''' _Detalle has no initializer, so it is Nothing until a list is assigned through Detalle.
    ''' Callers must assign a list before adding rows.
    ''' </summary>
    Private _Detalle As List(Of CLS_UltimoMovimientoDETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Every key here starts with "Num_Doc" for Id, and the four salary keys follow in sequence
        ''' after ClaveTrabajador's "cve236".
        ''' </summary>
        Public Const ClaveTrabajador As String = "cve236"
        Public Const SueldoDiario As String = "num259"
        Public Const SueldoVariable As String = "num260"
        Public Const SueldoIntegrado As String = "num261"
        Public Const SueldoIntReal As String = "num262"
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
    Public Property ClaveTrabajador() As String
        Get
            Return Me._ClaveTrabajador
        End Get
        Set(ByVal Value As String)
            Me._ClaveTrabajador = Value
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
    ''' <summary>
    ''' The setter stores the caller's list reference rather than a copy, so later changes to that
    ''' list are seen through this property, and the reverse.
    ''' </summary>
    Public Property Detalle() As List(Of CLS_UltimoMovimientoDETInfo)
        Get
            Return Me._Detalle
        End Get
        Set(ByVal Value As List(Of CLS_UltimoMovimientoDETInfo))
            Me._Detalle = Value
        End Set
    End Property
End Class
End Namespace
