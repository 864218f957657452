' Holds one detail row of a worker's branch history and is the element type of
' CLS_HistTrabSucursalesInfo.Detalle. Besides its own dates, branch, movement type, reason and
' description, it has four properties named txt288, fha289, fha290 and txt291. Their FieldNames
' strings are the same as those of the header's Sucursal, FechaIngreso, FechaFinContrato and
' TipoDeMovimiento. A row can therefore hold the header's values and its own side by side, each
' pair stored separately.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistTrabSucursalesDET.
''' </summary>
''' <remarks>
'''<para>Detalle de Historial de Sucursales por Trabajador</para>
'''</remarks>
Public Class CLS_HistTrabSucursalesDETInfo
    Private _Id As Integer
    ''' <summary>
    ''' Nothing links these to the header object: setting Sucursal on the header does not change
    ''' txt288 here, and setting txt288 does not change the header.
    ''' </summary>
    Private _txt288 As String
    Private _fha289 As Date
    Private _fha290 As Date
    Private _txt291 As String
    ''' <summary>
    ''' This row's own dates map to "fha516" and "fha517", which are separate from fha289 and fha290
    ''' above. Each reads as Date.MinValue until set.
    ''' </summary>
    Private _FechaIngreso As Date
    Private _FechaFinContrato As Date
    Private _Sucursal As String
    ''' <summary>
    ''' TipoDeMovimiento here maps to "cve266". The header's TipoDeMovimiento maps to "txt291",
    ''' which in this class is the txt291 property instead.
    ''' </summary>
    Private _TipoDeMovimiento As String
    Private _MotivoDeCambio As String
    Private _Descripcion As String


    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property txt288() As String
        Get
            Return _txt288
        End Get
        Set(ByVal value As String)
            _txt288 = value
        End Set
    End Property

    Public Property fha289() As Date
        Get
            Return _fha289
        End Get
        Set(ByVal value As Date)
            _fha289 = value
        End Set
    End Property

    Public Property fha290() As Date
        Get
            Return _fha290
        End Get
        Set(ByVal value As Date)
            _fha290 = value
        End Set
    End Property

    Public Property txt291() As String
        Get
            Return _txt291
        End Get
        Set(ByVal value As String)
            _txt291 = value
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

    Public Property Sucursal() As String
        Get
            Return _Sucursal
        End Get
        Set(ByVal value As String)
            _Sucursal = value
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

    Public Property MotivoDeCambio() As String
        Get
            Return _MotivoDeCambio
        End Get
        Set(ByVal value As String)
            _MotivoDeCambio = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property


    ''' <summary>
    ''' Property and constant names match one to one, so for example FieldNames.txt288 is simply
    ''' "txt288" and FieldNames.Sucursal is "cve265".
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const txt288 As String = "txt288"
        Public Const fha289 As String = "fha289"
        Public Const fha290 As String = "fha290"
        Public Const txt291 As String = "txt291"
        Public Const FechaIngreso As String = "fha516"
        Public Const FechaFinContrato As String = "fha517"
        Public Const Sucursal As String = "cve265"
        Public Const TipoDeMovimiento As String = "cve266"
        Public Const MotivoDeCambio As String = "txt581"
        Public Const Descripcion As String = "descripcion"
    End Class

End Class
End Namespace
