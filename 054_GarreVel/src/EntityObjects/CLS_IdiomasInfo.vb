' Holds one language catalog entry: an Id, a key and a description, each a plain pass-through to
' its backing field. FieldNames gives the external field name string for each property.
Namespace EntityObjects
Public Class CLS_IdiomasInfo

    Private _Id As Integer
    Private _Descripcion As String
    Private _Clave As String

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property
    Public Property Clave As String
        Get
            Return _Clave
        End Get
        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property

    ''' <summary>
    ''' Clave uses a cve-prefixed key and Descripcion a txt-prefixed one, the same split the other
    ''' classes here use for key and text properties.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const Descripcion = "txt27"
        Public Const Clave = "cve38"
    End Class
End Class
End Namespace
