' Header of a worker's language list: an Id, a description key and a Detalle list of
' CLS_IdiomasTrabajadorDETInfo rows.
Namespace EntityObjects
Public Class CLS_IdiomasTrabajadorInfo
    Private _Id As Integer
    Private _Descripcion As String
    ''' <summary>
    ''' Stays Nothing until a list is assigned, so assign one before adding rows.
    ''' </summary>
    Private _Detalle As List(Of CLS_IdiomasTrabajadorDETInfo)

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
    Public Property Detalle As List(Of CLS_IdiomasTrabajadorDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_IdiomasTrabajadorDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id = "Num_Doc"
        ''' <summary>
        ''' Despite its name, Descripcion maps to a cve-prefixed key, the prefix the other classes
        ''' use for key properties such as ClaveIdioma.
        ''' </summary>
        Public Const Descripcion = "cve193"
    End Class
End Class
End Namespace
