' Holds one detail row with an Id, a Puesto code and five Double values, P100 through P10, each a
' plain property over a private field. FieldNames gives their keys num11 to num15 in the same
' order.
Namespace EntityObjects
Public Class CLS_DepartamentosDETInfo

    Private _Id As Integer
    Private _Puesto As String
    ''' <summary>
    ''' The five Doubles are independent. Nothing enforces any ordering among them, and each
    ''' defaults to 0.
    ''' </summary>
    Private _P100 As Double
    Private _P75 As Double
    Private _P50 As Double
    Private _P25 As Double
    Private _P10 As Double

    Public Class FieldNames
        ''' <summary>
        ''' Spelled NUM_DOC in upper case, unlike the Num_Doc of the other classes. Keep this exact
        ''' spelling when using the key.
        ''' </summary>
        Public Const Id As String = "NUM_DOC"
        Public Const Puesto As String = "cve12"
        Public Const P100 As String = "num11"
        Public Const P75 As String = "num12"
        Public Const P50 As String = "num13"
        Public Const P25 As String = "num14"
        Public Const P10 As String = "num15"
    End Class

#Region "Propiedades"
    ''' <summary>
    ''' Setters store values unchanged, with no range check on the Double columns.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get

        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property Puesto() As String
        Get
            Return _Puesto
        End Get

        Set(ByVal value As String)
            _Puesto = value
        End Set
    End Property
    Public Property P100() As Double
        Get
            Return _P100
        End Get

        Set(ByVal value As Double)
            _P100 = value
        End Set
    End Property
    Public Property P75() As Double
        Get
            Return _P75
        End Get

        Set(ByVal value As Double)
            _P75 = value
        End Set
    End Property
    Public Property P50() As Double
        Get
            Return _P50
        End Get

        Set(ByVal value As Double)
            _P50 = value
        End Set
    End Property
    Public Property P25() As Double
        Get
            Return _P25
        End Get

        Set(ByVal value As Double)
            _P25 = value
        End Set
    End Property
    Public Property P10() As Double
        Get
            Return _P10
        End Get

        Set(ByVal value As Double)
            _P10 = value
        End Set
    End Property

#End Region
End Class
End Namespace
