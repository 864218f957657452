' Holds one record as three mutable properties, each a plain get/set over a private field, with a
' nested set of string constants naming the field that pairs with each property.
Namespace EntityObjects
Public Class CLS_TipoPagoInfo

#Region " Field Names "
    ''' <summary>
    ''' Const strings are compiled into every caller that reads them, so changing a value here means
    ''' rebuilding those callers too, not just this assembly.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FormaPago As String = "txt132"
        Public Const CVE_METODO As String = "CVE_METODO"
    End Class
#End Region

#Region " Propiedades "
    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return (_Id)
        End Get
        Set(ByVal Value As Int32)
            _Id = Value
        End Set
    End Property

    Private _FormaPago As String
    Public Property FormaPago() As String
        Get
            Return (_FormaPago)
        End Get
        Set(ByVal Value As String)
            _FormaPago = Value
        End Set
    End Property

    Private _CVE_METODO As String
    Public Property CVE_METODO() As String
        Get
            Return (_CVE_METODO)
        End Get
        Set(ByVal Value As String)
            _CVE_METODO = Value
        End Set
    End Property

#End Region

#Region " Relaciones "

#End Region

End Class
End Namespace
