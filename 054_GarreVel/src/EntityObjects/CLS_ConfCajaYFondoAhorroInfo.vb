' Carries an Int32 Id and four text settings as a mutable data object, with a nested FieldNames
' class that pairs each property with a string key. Setters store values unchanged, and the empty
' constructor leaves Id at 0 and each string at Nothing.
Namespace EntityObjects
Public Class CLS_ConfCajaYFondoAhorroInfo

#Region "Constructores y cerradores"

    Public Sub New()

    End Sub

#End Region

#Region "Propiedades"

    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return _Id
        End Get
        Set(ByVal value As Int32)
            _Id = value
        End Set
    End Property
    ''' <summary>
    ''' The four settings are independent strings, and none is checked against another.
    ''' </summary>
    Private _CajadeAhorro As String
    Public Property CajadeAhorro() As String
        Get
            Return _CajadeAhorro
        End Get
        Set(ByVal value As String)
            _CajadeAhorro = value
        End Set
    End Property
    Private _FondodeAhorro As String
    Public Property FondodeAhorro() As String
        Get
            Return _FondodeAhorro
        End Get
        Set(ByVal value As String)
            _FondodeAhorro = value
        End Set
    End Property
    Private _PrestamosdeCaja As String
    Public Property PrestamosdeCaja() As String
        Get
            Return _PrestamosdeCaja
        End Get
        Set(ByVal value As String)
            _PrestamosdeCaja = value
        End Set
    End Property
    Private _PrestamosdeFondo As String
    Public Property PrestamosdeFondo() As String
        Get
            Return _PrestamosdeFondo
        End Get
        Set(ByVal value As String)
            _PrestamosdeFondo = value
        End Set
    End Property

#End Region


#Region "Clase FieldNames"
    Public Class FieldNames
        ''' <summary>
        ''' Num_Doc differs in case from the num_doc key in CLS_ConceptosInfo, so case-sensitive
        ''' lookups must use this class's own constant.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const CajadeAhorro As String = "txt225"
        Public Const FondodeAhorro As String = "txt226"
        Public Const PrestamosdeCaja As String = "txt227"
        Public Const PrestamosdeFondo As String = "txt228"
    End Class
#End Region

End Class
End Namespace
