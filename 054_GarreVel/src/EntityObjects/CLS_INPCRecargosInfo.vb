' Holds one row of an inflation index and its surcharge figure as plain properties with no checks.
' A nested FieldNames class gives the stored column name for each property of the same name.
' Nothing ties a constant to its property at compile time, so renaming either one means changing
' the other by hand.
Namespace EntityObjects
''' <summary>
''' One inflation-index and surcharge row. Mes and Ano are kept as Double, not Integer.
''' </summary>
Public Class CLS_INPCRecargosInfo
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Every property below has a constant here with the same name. Only Id's column, Num_Doc, is
    ''' shared with the other entity classes.
    ''' </summary>
    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const Clave = "cve160"
        Public Const Mes = "num115"
        Public Const Indice = "num116"
        Public Const Recargos = "num117"
        Public Const Ano = "num118"
    End Class
    ''' <summary>
    ''' The constructor sets nothing, so a new row has Id, Mes, Indice, Recargos and Ano at 0 and
    ''' Clave at Nothing.
    ''' </summary>
    Private _Id As Integer
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property
    Private _Clave As String
    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal Value As String)
            _Clave = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores any Double, and no month range is enforced here.
    ''' </summary>
    Private _Mes As Double
    Public Property Mes() As Double
        Get
            Return _Mes
        End Get
        Set(ByVal Value As Double)
            _Mes = Value
        End Set
    End Property
    Private _Indice As Double
    ''' <summary>
    ''' Indice and Recargos keep whatever Double is assigned; a Recargos of 1.47 stays 1.47 here,
    ''' with no rounding or percent conversion.
    ''' </summary>
    Public Property Indice() As Double
        Get
            Return _Indice
        End Get
        Set(ByVal Value As Double)
            _Indice = Value
        End Set
    End Property
    Private _Recargos As Double
    Public Property Recargos() As Double
        Get
            Return _Recargos
        End Get
        Set(ByVal Value As Double)
            _Recargos = Value
        End Set
    End Property
    Private _Ano As Double
    Public Property Ano() As Double
        Get
            Return _Ano
        End Get
        Set(ByVal Value As Double)
            _Ano = Value
        End Set
    End Property
End Class
End Namespace
