' Holds a header with an Id, a Descripcion and a list of CLS_ConocimientosCursoDETInfo rows.
' Nothing here fills, sorts or checks that list, so a caller assigns the header values and the
' rows.
Namespace EntityObjects
Public Class CLS_ConocimientosCursoInfo

    Private _Id As Integer
    Private _Descripcion As String
    ''' <summary>
    ''' This field stays Nothing until Detalle is set, so callers must check it before iterating.
    ''' </summary>
    Private _Detalle As List(Of CLS_ConocimientosCursoDETInfo)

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

    Public Property Detalle As List(Of CLS_ConocimientosCursoDETInfo)
        Get
            Return _Detalle 
        End Get
        Set(ByVal value As List(Of CLS_ConocimientosCursoDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt437"

    End Class

End Class
End Namespace
