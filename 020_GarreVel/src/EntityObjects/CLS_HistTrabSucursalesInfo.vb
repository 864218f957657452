' Holds the header record of a worker's branch history: branch, entry and contract-end dates,
' movement type, worker key and company key, with CLS_HistTrabSucursalesDETInfo rows in Detalle.
' Its FieldNames give the stored name of each scalar property, and four of those strings reappear
' as property names in the detail class.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistTrabSucursales.
''' </summary>
''' <remarks>
'''<para>Historial de Sucursales por Trabajador</para>
'''</remarks>
Public Class CLS_HistTrabSucursalesInfo
    Private _Id As Integer
    Private _Sucursal As String
    Private _FechaIngreso As Date
    Private _FechaFinContrato As Date
    Private _TipoDeMovimiento As String
    ''' <summary>
    ''' Named ClaveTrabajador without "De", unlike ClaveDeTrabajador in the department header, so
    ''' code that reads either header must use the right spelling.
    ''' </summary>
    Private _ClaveTrabajador As String
    Private _ClaveEmpresa As String
    ''' <summary>
    ''' Left Nothing by default, so callers must assign a list before adding rows. Because the
    ''' getter returns the stored list, changes made through it are seen by every holder of that
    ''' reference.
    ''' </summary>
    Private _Detalle As List(Of CLS_HistTrabSucursalesDETInfo)

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Sucursal() As String
        Get
            Return _Sucursal
        End Get
        Set(ByVal value As String)
            _Sucursal = value
        End Set
    End Property

    Public Property FechaIngreso() As Date
        Get
            Return _FechaIngreso
        End Get
        Set(ByVal value As Date)
            _FechaIngreso = value
        End Set
    End Property

    Public Property FechaFinContrato() As Date
        Get
            Return _FechaFinContrato
        End Get
        Set(ByVal value As Date)
            _FechaFinContrato = value
        End Set
    End Property

    Public Property TipoDeMovimiento() As String
        Get
            Return _TipoDeMovimiento
        End Get
        Set(ByVal value As String)
            _TipoDeMovimiento = value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return _ClaveEmpresa
        End Get
        Set(ByVal value As String)
            _ClaveEmpresa = value
        End Set
    End Property

    Public Property Detalle() As List(Of CLS_HistTrabSucursalesDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_HistTrabSucursalesDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Sucursal As String = "txt288"
        Public Const FechaIngreso As String = "fha289"
        Public Const FechaFinContrato As String = "fha290"
        Public Const TipoDeMovimiento As String = "txt291"
        ''' <summary>
        ''' Each history header uses its own worker-key field: "cve176" here, "cve177" for positions
        ''' and "cve178" for departments.
        ''' </summary>
        Public Const ClaveTrabajador As String = "cve176"
        Public Const ClaveEmpresa As String = "clave_empresa"
    End Class

End Class
End Namespace
