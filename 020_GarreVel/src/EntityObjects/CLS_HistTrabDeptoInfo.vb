' Holds the header record of a worker's department history, tied to a worker key and a company
' key, with its CLS_HistTrabDeptoDETInfo rows in Detalle. Header and detail both carry ClaveDepto,
' FechaIngreso, FechaFinContrato and Movimiento, but under different field names ("txt297" here
' against "cve263" in the detail for ClaveDepto, for example), so the two FieldNames classes
' cannot be swapped for each other.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistTrabDepto.
''' </summary>
''' <remarks>
'''<para>Historial de Departamentos por Trabajador</para>
'''</remarks>
Public Class CLS_HistTrabDeptoInfo
    Private _Id As Integer
    Private _ClaveDepto As String
    Private _FechaIngreso As Date
    Private _FechaFinContrato As Date
    Private _Movimiento As String
    Private _ClaveDeTrabajador As String
    Private _ClaveEmpresa As String
    ''' <summary>
    ''' FieldNames has entries only for the scalar properties, not for Detalle. The list stays
    ''' Nothing until assigned, and the getter returns that same instance.
    ''' </summary>
    Private _Detalle As List(Of CLS_HistTrabDeptoDETInfo)


    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClaveDepto() As String
        Get
            Return _ClaveDepto
        End Get
        Set(ByVal value As String)
            _ClaveDepto = value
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

    Public Property Movimiento() As String
        Get
            Return _Movimiento
        End Get
        Set(ByVal value As String)
            _Movimiento = value
        End Set
    End Property

    ''' <summary>
    ''' Visual Basic names ignore case, so this is the same identifier as ClavedeTrabajador in the
    ''' position header. The branch header instead calls it ClaveTrabajador, so code working across
    ''' the three histories must use that spelling there.
    ''' </summary>
    Public Property ClaveDeTrabajador() As String
        Get
            Return _ClaveDeTrabajador
        End Get
        Set(ByVal value As String)
            _ClaveDeTrabajador = value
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

    Public Property Detalle() As List(Of CLS_HistTrabDeptoDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_HistTrabDeptoDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveDepto As String = "txt297"
        Public Const FechaIngreso As String = "fha298"
        Public Const FechaFinContrato As String = "fha299"
        Public Const Movimiento As String = "txt300"
        Public Const ClaveDeTrabajador As String = "cve178"
        ''' <summary>
        ''' "clave_empresa" is the company field name in all three history headers.
        ''' </summary>
        Public Const ClaveEmpresa As String = "clave_empresa"
    End Class

End Class
End Namespace
