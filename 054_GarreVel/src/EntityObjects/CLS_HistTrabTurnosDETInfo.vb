' Holds one detail row of a worker's shift history: a shift key with the start and end dates it
' covers. CLS_HistTrabTurnosInfo collects these rows in its Detalle list. The nested FieldNames
' constants give the external field name string paired with each property.
Namespace EntityObjects
Public Class CLS_HistTrabTurnosDETInfo
    Private _Id As Integer
    Private _FechaInicio As Date
    Private _FechaFin As Date
    Private _ClaveTurno As String

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property FechaInicio As Date
        Get
            Return _FechaInicio
        End Get
        Set(ByVal value As Date)
            _FechaInicio = value
        End Set
    End Property
    Public Property FechaFin As Date
        Get
            Return _FechaFin
        End Get
        Set(ByVal value As Date)
            _FechaFin = value
        End Set
    End Property
    Public Property ClaveTurno As String
        Get
            Return _ClaveTurno
        End Get
        Set(ByVal value As String)
            _ClaveTurno = value
        End Set
    End Property

    ''' <summary>
    ''' Each constant has the same name as its property. Id maps to "Num_Doc", the same string the
    ''' header class uses for its Id, so header and detail share one identifier key.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const FechaInicio = "fha584"
        Public Const FechaFin = "fha585"
        Public Const ClaveTurno = "cve354"
    End Class
End Class
End Namespace
