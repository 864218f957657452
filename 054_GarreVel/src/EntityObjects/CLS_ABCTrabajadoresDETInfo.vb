' Holds one worker detail record as plain fields: an Integer Id, a date, a text note, two Double
' amounts and a period string. Each has a get/set property with no validation or conversion. The
' nested FieldNames class gives the column text for each property.
Namespace EntityObjects
Public Class CLS_ABCTrabajadoresDETInfo
    Private _Id As Integer
    Private _Fecha As Date
    Private _Observaciones As String
    Private _Percepciones As Double
    Private _DatosBase As Double
    Private _Periodo As String
    Public Overloads Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    ''' <summary>
    ''' Fecha is a Date value type, so an unset Fecha reads as Date.MinValue, never Nothing. Callers
    ''' cannot tell an unassigned date from that value.
    ''' </summary>
    Public Property Fecha() As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property
    Public Property Observaciones() As String
        Get
            Return Me._Observaciones
        End Get
        Set(value As String)
            Me._Observaciones = value
        End Set
    End Property
    Public Overloads Property Percepciones() As Double
        Get
            Return _Percepciones
        End Get
        Set(value As Double)
            _Percepciones = value
        End Set
    End Property
    Public Overloads Property DatosBase() As Double
        Get
            Return _DatosBase
        End Get
        Set(value As Double)
            _DatosBase = value
        End Set
    End Property
    Public Property Periodo() As String
        Get
            Return _Periodo
        End Get
        Set(value As String)
            _Periodo = value
        End Set
    End Property
    ''' <summary>
    ''' Each column text here differs from its property name, so a row can be matched to this class
    ''' only through these constants. Only Id's "Num_Doc" also appears in other classes of this
    ''' namespace.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha251"
        Public Const Observaciones As String = "txt252"
        Public Const Percepciones As String = "num123"
        Public Const DatosBase As String = "num124"
        Public Const Periodo As String = "cve232"
    End Class
End Class
End Namespace
