' Header of a worker's shift history: a worker key plus a Detalle list of
' CLS_HistTrabTurnosDETInfo rows, each one a shift with its date range.
Namespace EntityObjects
Public Class CLS_HistTrabTurnosInfo
    Private _Id As Integer
    Private _ClaveTrabajador As String
    ''' <summary>
    ''' Starts as Nothing. A caller must assign a list before adding rows, or Detalle.Add throws a
    ''' NullReferenceException.
    ''' </summary>
    Private _Detalle As List(Of CLS_HistTrabTurnosDETInfo)
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property ClaveTrabajador As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property
    Public Property Detalle As List(Of CLS_HistTrabTurnosDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_HistTrabTurnosDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const ClaveTrabajador = "cve353"
    End Class
End Class
End Namespace
