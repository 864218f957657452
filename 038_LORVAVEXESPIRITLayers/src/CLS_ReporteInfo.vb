''' <summary>
''' Carries one report's settings as plain mutable state, with each property reading or writing its
''' own private field and no validation. Datos holds the DataTable that goes with the report.
''' </summary>
Public Class CLS_ReporteInfo
    Private m_ID As Int32 = 0
    Private m_nombre As String = ""
    Private m_rptName As String = ""
    Private m_filtroCompania As String
    Private m_filtroSucursal As String
    Private m_filtroCentro As String
    Private m_filtroDepto As String
    Private m_filtroPuesto As String
    Private m_filtroFactor As String
    Private m_filtro As String
    Private m_query As String
    ''' <summary>
    ''' Created as an empty DataTable, so Datos returns an object on a fresh instance. The setter
    ''' stores the reference it is given, including Nothing, without copying the table.
    ''' </summary>
    Private m_DATA As DataTable = New DataTable

    Public Property Id() As Int32
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Int32)
            m_ID = Value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return m_nombre
        End Get
        Set(ByVal Value As String)
            m_nombre = Value
        End Set
    End Property

    Public Property RptName() As String
        Get
            Return m_rptName
        End Get
        Set(ByVal Value As String)
            m_rptName = Value
        End Set
    End Property
    Public Property Filtro() As String
        Get
            Return m_filtro
        End Get
        Set(ByVal Value As String)
            m_filtro = Value
        End Set
    End Property

    Public Property Datos() As DataTable
        Get
            Return m_DATA
        End Get
        Set(ByVal Value As DataTable)
            m_DATA = Value
        End Set
    End Property
End Class
