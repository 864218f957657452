' Holds one detail row of a worker's position history and is the element type of
' CLS_HistTrabPuestosInfo.Detalle. Besides the fields the department detail has, it adds
' ClaveCambio, and FieldNames maps each property to a stored name.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistTrabPuestosDET.
''' </summary>
''' <remarks>
'''<para>Detalle de Historial de Puestos por Trabajador</para>
'''</remarks>
Public Class CLS_HistTrabPuestosDETInfo
    Private _Id As Integer
    ''' <summary>
    ''' As in the other histories, unset dates read as Date.MinValue, and the setters do not require
    ''' FechaIngreso to come before FechaFinContrato.
    ''' </summary>
    Private _FechaIngreso As Date
    Private _FechaFinContrato As Date
    Private _ClavePuesto As String
    Private _ClaveCambio As String
    Private _Movimiento As String
    Private _MotivodeCambio As String
    Private _Descripcion As String


    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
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

    Public Property ClavePuesto() As String
        Get
            Return _ClavePuesto
        End Get
        Set(ByVal value As String)
            _ClavePuesto = value
        End Set
    End Property

    Public Property ClaveCambio() As String
        Get
            Return _ClaveCambio
        End Get
        Set(ByVal value As String)
            _ClaveCambio = value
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
    ''' Visual Basic names ignore case, so MotivodeCambio is the same identifier a caller would
    ''' write as MotivoDeCambio, matching the department detail.
    ''' </summary>
    Public Property MotivodeCambio() As String
        Get
            Return _MotivodeCambio
        End Get
        Set(ByVal value As String)
            _MotivodeCambio = value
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
    ''' Each constant has the same name as its property, so FieldNames.ClavePuesto gives the stored
    ''' name for ClavePuesto.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaIngreso As String = "fha521"
        Public Const FechaFinContrato As String = "fha522"
        Public Const ClavePuesto As String = "cve260"
        ''' <summary>
        ''' "cve261" belongs only to this detail's ClaveCambio; the header's ClavedeCambio uses
        ''' "txt293".
        ''' </summary>
        Public Const ClaveCambio As String = "cve261"
        Public Const Movimiento As String = "cve262"
        Public Const MotivodeCambio As String = "txt582"
        Public Const Descripcion As String = "descripcion"
    End Class

End Class
End Namespace
