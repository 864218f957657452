' Holds the header of a worker's absence record: name parts, worker and company keys, and a
' Detalle list of CLS_AusentismoTrabajadorDETInfo rows. Every member is a pass-through property
' over a private field. FieldNames gives each scalar property a string key, and Detalle has no
' key.
Namespace EntityObjects
Public Class CLS_AusentismoTrabajadorInfo
    Private _Id As Int32
    Private _Paterno As String
    Private _Materno As String
    Private _Nombre As String
    Private _ClaveTrabajador As String
    Private _ClaveEmpresa As String
    ''' <summary>
    ''' _Detalle starts as Nothing, so a list must be assigned before rows are added, or calling Add
    ''' on it throws a NullReferenceException.
    ''' </summary>
    Private _Detalle As List(Of CLS_AusentismoTrabajadorDETInfo)

    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Paterno As String = "txt191"
        Public Const Materno As String = "txt192"
        Public Const Nombre As String = "txt193"
        Public Const ClaveTrabajador As String = "cve146"
        Public Const ClaveEmpresa As String = "clave_empresa"
    End Class

    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    Property Paterno As String
        Get
            Return _Paterno
        End Get
        Set(value As String)
            _Paterno = value
        End Set
    End Property

    Property Materno As String
        Get
            Return _Materno
        End Get
        Set(value As String)
            _Materno = value
        End Set
    End Property

    Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            _Nombre = value
        End Set
    End Property

    Property ClaveTrabajador As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Property ClaveEmpresa As String
        Get
            Return _ClaveEmpresa
        End Get
        Set(value As String)
            _ClaveEmpresa = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the list reference it is given, so later changes to that list object also
    ''' show through this property.
    ''' </summary>
    Property Detalle As List(Of CLS_AusentismoTrabajadorDETInfo)
        Get
            Return _Detalle
        End Get
        Set(value As List(Of CLS_AusentismoTrabajadorDETInfo))
            _Detalle = value
        End Set
    End Property
End Class
End Namespace
