' Holds the header record of a worker's position history: position and change keys, entry and
' contract-end dates, movement, worker key and company key, with the detail rows in Detalle. It
' has the same shape as the department and branch headers plus ClavedeCambio, and its FieldNames
' constants give each scalar property's stored name.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistTrabPuestos.
''' </summary>
''' <remarks>
'''<para>Historial de Puestos por Trabajador</para>
'''</remarks>
Public Class CLS_HistTrabPuestosInfo
    Private _Id As Integer
    Private _ClavedePuesto As String
    Private _ClavedeCambio As String
    Private _FechaIngreso As Date
    Private _FechaFinContrato As Date
    Private _Movimiento As String
    Private _ClavedeTrabajador As String
    ''' <summary>
    ''' The underscore makes Clave_Empresa a different identifier from ClaveEmpresa in the
    ''' department and branch headers, even though all three map to "clave_empresa".
    ''' </summary>
    Private _Clave_Empresa As String
    ''' <summary>
    ''' Stays Nothing until a caller assigns a list, so reading Detalle.Count on a new instance
    ''' throws NullReferenceException. The getter returns the stored instance, not a copy.
    ''' </summary>
    Private _Detalle As List(Of CLS_HistTrabPuestosDETInfo)

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClavedePuesto() As String
        Get
            Return _ClavedePuesto
        End Get
        Set(ByVal value As String)
            _ClavedePuesto = value
        End Set
    End Property

    Public Property ClavedeCambio() As String
        Get
            Return _ClavedeCambio
        End Get
        Set(ByVal value As String)
            _ClavedeCambio = value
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

    Public Property ClavedeTrabajador() As String
        Get
            Return _ClavedeTrabajador
        End Get
        Set(ByVal value As String)
            _ClavedeTrabajador = value
        End Set
    End Property

    Public Property Clave_Empresa() As String
        Get
            Return _Clave_Empresa
        End Get
        Set(ByVal value As String)
            _Clave_Empresa = value
        End Set
    End Property

    Public Property Detalle() As List(Of CLS_HistTrabPuestosDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_HistTrabPuestosDETInfo))
            _Detalle = value
        End Set
    End Property

    ''' <summary>
    ''' Header and detail share no field name apart from "Num_Doc". For example, FechaIngreso is
    ''' "fha294" here and "fha521" in CLS_HistTrabPuestosDETInfo.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClavedePuesto As String = "txt292"
        Public Const ClavedeCambio As String = "txt293"
        Public Const FechaIngreso As String = "fha294"
        Public Const FechaFinContrato As String = "fha295"
        Public Const Movimiento As String = "txt296"
        Public Const ClavedeTrabajador As String = "cve177"
        Public Const Clave_Empresa As String = "clave_empresa"
    End Class

End Class
End Namespace
