' Holds one row of a worker's language list: the language key, its description, and three text
' fields named for spoken, read and written ability. CLS_IdiomasTrabajadorInfo collects these rows
' in its Detalle list, and FieldNames maps each property to its external field name.
Namespace EntityObjects
Public Class CLS_IdiomasTrabajadorDETInfo
    Private _Id As Integer
    ''' <summary>
    ''' ClaveIdioma is not checked against the CLS_IdiomasInfo catalog, so a key missing from that
    ''' catalog is stored as given.
    ''' </summary>
    Private _ClaveIdioma As String
    Private _Descripcion As String
    ''' <summary>
    ''' Hablado, Leido and Escrito are free text, so any level scale is set by whoever fills them.
    ''' If never assigned they are Nothing.
    ''' </summary>
    Private _Hablado As String
    Private _Leido As String
    Private _Escrito As String

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property ClaveIdioma As String
        Get
            Return _ClaveIdioma
        End Get
        Set(ByVal value As String)
            _ClaveIdioma = value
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
    Public Property Hablado As String
        Get
            Return _Hablado
        End Get
        Set(ByVal value As String)
            _Hablado = value
        End Set
    End Property
    Public Property Leido As String
        Get
            Return _Leido
        End Get
        Set(ByVal value As String)
            _Leido = value
        End Set
    End Property
    Public Property Escrito As String
        Get
            Return _Escrito
        End Get
        Set(ByVal value As String)
            _Escrito = value
        End Set
    End Property

    ''' <summary>
    ''' Descripcion here maps to a different key string than Descripcion in CLS_IdiomasInfo, so the
    ''' two are not interchangeable.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const ClaveIdioma = "cve194"
        Public Const Descripcion = "txt357"
        Public Const Hablado = "txt358"
        Public Const Leido = "txt359"
        Public Const Escrito = "txt360"
    End Class
End Class
End Namespace
