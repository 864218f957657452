' Holds one entry as an Id, a Descripcion and a Clave, all settable with no checks. FieldNames
' gives the column key text for each property under the same member name.
Namespace EntityObjects
Public Class CLS_ConocimientosInfo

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

    Public Class FieldNames

        ''' <summary>
        ''' This key is lower case, while most sibling classes use "Num_Doc"; the constant's value
        ''' is exactly this text.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt28"
        Public Const Clave As String = "cve39"

    End Class

End Class
End Namespace
