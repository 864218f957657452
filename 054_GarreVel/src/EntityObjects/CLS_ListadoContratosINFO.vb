' Holds the header of one worker's contract list. It keeps the name parts and the worker key as
' plain string properties, each paired by name with a column in FieldNames. The contracts sit in a
' Detalle list of CLS_ListadoContratosDETInfo rows. The name stays split into three parts, and
' nothing here joins them.
Imports System.Reflection.Emit
Imports GarreVel.EntityObjects
Namespace EntityObjects
''' <summary>
''' The header of a worker's contract list. The contracts are in Detalle as
''' CLS_ListadoContratosDETInfo rows.
''' </summary>
Public Class CLS_ListadoContratosInfo

    Public Sub New()
    End Sub

    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const Nombre As String = "txt478"
        Public Const ApellidoPaterno As String = "txt479"
        Public Const ApellidoMaterno As String = "txt480"
        ''' <summary>
        ''' ClaveTrabajador maps to cve237. Id maps to Num_Doc, the same column name every entity
        ''' class here uses for its Id.
        ''' </summary>
        Public Const ClaveTrabajador As String = "cve237"

    End Class

    Private _Id As Integer
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property

    ''' <summary>
    ''' The name parts start as Nothing. For example, with Nombre "X", ApellidoPaterno "Y" and
    ''' ApellidoMaterno unset, joining them as Nombre &amp; " " &amp; ApellidoPaterno &amp; " "
    ''' &amp; ApellidoMaterno gives "X Y " with a trailing space, because &amp; treats Nothing as an
    ''' empty string.
    ''' </summary>
    Private _Nombre As String
    Public Property Nombre() As String
        Get
            Return _Nombre
        End Get
        Set(ByVal Value As String)
            _Nombre = Value
        End Set
    End Property
    Private _ApellidoPaterno As String
    Public Property ApellidoPaterno() As String
        Get
            Return _ApellidoPaterno
        End Get
        Set(ByVal Value As String)
            _ApellidoPaterno = Value
        End Set
    End Property
    Private _ApellidoMaterno As String
    Public Property ApellidoMaterno() As String
        Get
            Return _ApellidoMaterno
        End Get
        Set(ByVal Value As String)
            _ApellidoMaterno = Value
        End Set
    End Property
    Private _ClaveTrabajador As String
    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal Value As String)
            _ClaveTrabajador = Value
        End Set
    End Property
    ''' <summary>
    ''' Detalle is Nothing until a list is assigned, and FieldNames has no column for it.
    ''' </summary>
    Private _Detalle As List(Of CLS_ListadoContratosDETInfo)
    ''' <summary>
    ''' The getter hands back the stored list itself, not a copy, so callers that add or remove
    ''' contract rows change this header's Detalle directly.
    ''' </summary>
    Public Property Detalle() As List(Of CLS_ListadoContratosDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal Value As List(Of CLS_ListadoContratosDETInfo))
            _Detalle = Value
        End Set
    End Property

End Class
End Namespace
