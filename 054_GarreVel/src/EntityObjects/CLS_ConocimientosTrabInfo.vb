' Holds a header with an Id, one value named Descripcion0 and a list of
' CLS_ConocimientosTrabDETInfo rows. The header and the rows use the same key text "Num_Doc" for
' Id.
Namespace EntityObjects
Public Class CLS_ConocimientosTrabInfo

    Private _Id As Integer
    Private _Descripcion0 As String
    ''' <summary>
    ''' This field stays Nothing until Detalle is set.
    ''' </summary>
    Private _Detalle As List(Of CLS_ConocimientosTrabDETInfo)

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Descripcion0 As String
        Get
            Return _Descripcion0 
        End Get
        Set(ByVal value As String)
            _Descripcion0 = value
        End Set
    End Property

    Public Property Detalle As List(Of CLS_ConocimientosTrabDETInfo)
        Get
            Return _Detalle 
        End Get
        Set(ByVal value As List(Of CLS_ConocimientosTrabDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Unlike the Descripcion keys of the other classes, this one has a cve prefix rather than
        ''' a txt prefix.
        ''' </summary>
        Public Const Descripcion0 As String = "cve195"

    End Class

End Class
End Namespace
