' Header of an overtime record: employee key, period text and company key, with a Detalle list of
' CLS_HorasExtraDETInfo rows. The header identifies whose record it is, and each detail row
' carries a dated set of amounts.
Namespace EntityObjects
Public Class CLS_HorasExtraInfo
    Private _Id As Integer
    Private _ClaveEmpleado As String
    ''' <summary>
    ''' Periodo is plain text with no format enforced, so any comparison or ordering on it is
    ''' string-based.
    ''' </summary>
    Private _Periodo As String
    Private _ClaveEmpresa As String
    ''' <summary>
    ''' Stays Nothing until a list is assigned. Create a new List before adding detail rows.
    ''' </summary>
    Private _Detalle As List(Of CLS_HorasExtraDETInfo)

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property ClaveEmpleado As String
        Get
            Return _ClaveEmpleado
        End Get
        Set(ByVal value As String)
            _ClaveEmpleado = value
        End Set
    End Property
    Public Property Periodo As String
        Get
            Return _Periodo
        End Get
        Set(ByVal value As String)
            _Periodo = value
        End Set
    End Property
    Public Property ClaveEmpresa As String
        Get
            Return _ClaveEmpresa
        End Get
        Set(ByVal value As String)
            _ClaveEmpresa = value
        End Set
    End Property
    Public Property Detalle As List(Of CLS_HorasExtraDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_HorasExtraDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const ClaveEmpleado = "cve312"
        Public Const Periodo = "cve313"
        ''' <summary>
        ''' This key is a descriptive name, unlike the coded keys above it.
        ''' </summary>
        Public Const ClaveEmpresa = "clave_empresa"
    End Class
End Class
End Namespace
