' Holds one detail row of a worker's department history: entry and contract-end dates, department
' key, movement, reason for change and description. Instances are the element type of
' CLS_HistTrabDeptoInfo.Detalle, and FieldNames maps each property to its stored field name.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_HistTrabDeptoDET.
''' </summary>
''' <remarks>
'''<para>Detalle del Historial de Departamentos por Trabajador</para>
'''</remarks>
Public Class CLS_HistTrabDeptoDETInfo
    Private _Id As Integer
    ''' <summary>
    ''' Date fields read as Date.MinValue (#1/1/0001#) when never set, and no setter checks that
    ''' FechaFinContrato falls after FechaIngreso.
    ''' </summary>
    Private _FechaIngreso As Date
    Private _FechaFinContrato As Date
    Private _ClaveDepto As String
    Private _Movimiento As String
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

    Public Property ClaveDepto() As String
        Get
            Return _ClaveDepto
        End Get
        Set(ByVal value As String)
            _ClaveDepto = value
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
    ''' These are Const values, which are compiled into the calling code, so a changed string takes
    ''' effect in another assembly only after that assembly is rebuilt.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' "Num_Doc" is the Id field name in every entity class here, so the string alone does not
        ''' tell which table an Id came from.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const FechaIngreso As String = "fha524"
        Public Const FechaFinContrato As String = "fha525"
        Public Const ClaveDepto As String = "cve263"
        Public Const Movimiento As String = "cve264"
        Public Const MotivoDeCambio As String = "txt583"
        ''' <summary>
        ''' The lowercase "descripcion" name is also used by the position and branch detail classes.
        ''' </summary>
        Public Const Descripcion As String = "descripcion"
    End Class

End Class
End Namespace
