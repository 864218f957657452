' Holds one contract catalog entry: an Id, a description, a file text, a key, a category number,
' two numbered text pairs, an information number and a Contrato_Sat text. Each is a pass-through
' property over a private field with no validation. FieldNames gives each property its string key.
Namespace EntityObjects
Public Class CLS_CatalogoContratosInfo
    Private _Id As Int32
    Private _Descripcion As String
    Private _Archivo As String
    Private _Clave As String
    ''' <summary>
    ''' Categoria and Informacion are Int32, so an unset value reads 0 and cannot be told apart from
    ''' an explicit 0.
    ''' </summary>
    Private _Categoria As Int32

    ''' <summary>
    ''' The four fields form two numbered pairs, Testigo1 with Direccion1 and Testigo2 with
    ''' Direccion2, and nothing requires both members of a pair to be set.
    ''' </summary>
    Private _Testigo1 As String
    Private _Direccion1 As String
    Private _Testigo2 As String
    Private _Direccion2 As String
    Private _Informacion As Int32
    Private _Contrato_Sat As String

    ''' <summary>
    ''' Id, Descripcion, Archivo and Clave use coded keys, while Categoria and every later key equal
    ''' their property names exactly, so renaming one of those properties leaves its key unchanged.
    ''' </summary>
    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt29"
        Public Const Archivo As String = "txt30"
        Public Const Clave As String = "cve40"
        Public Const Categoria As String = "Categoria"

        Public Const Testigo1 As String = "Testigo1"
        Public Const Direccion1 As String = "Direccion1"
        Public Const Testigo2 As String = "Testigo2"
        Public Const Direccion2 As String = "Direccion2"
        Public Const Informacion As String = "Informacion"
        Public Const Contrato_Sat As String = "Contrato_Sat"
    End Class

    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            _Descripcion = value
        End Set
    End Property

    ''' <summary>
    ''' Archivo is held as plain text; nothing here checks or opens it.
    ''' </summary>
    Property Archivo As String
        Get
            Return _Archivo
        End Get
        Set(value As String)
            _Archivo = value
        End Set
    End Property

    Property Clave As String
        Get
            Return _Clave
        End Get
        Set(value As String)
            _Clave = value
        End Set
    End Property

    Property Categoria As Int32
        Get
            Return _Categoria
        End Get
        Set(value As Int32)
            _Categoria = value
        End Set
    End Property
    Property Testigo1 As String
        Get
            Return _Testigo1
        End Get
        Set(value As String)
            _Testigo1 = value
        End Set
    End Property

    Property Direccion1 As String
        Get
            Return _Direccion1
        End Get
        Set(value As String)
            _Direccion1 = value
        End Set
    End Property

    Property Testigo2 As String
        Get
            Return _Testigo2
        End Get
        Set(value As String)
            _Testigo2 = value
        End Set
    End Property

    Property Direccion2 As String
        Get
            Return _Direccion2
        End Get
        Set(value As String)
            _Direccion2 = value
        End Set
    End Property

    Property Informacion As Int32
        Get
            Return _Informacion
        End Get
        Set(value As Int32)
            _Informacion = value
        End Set
    End Property

    ''' <summary>
    ''' Contrato_Sat uses a key of the same spelling, underscore included.
    ''' </summary>
    Property Contrato_Sat As String
        Get
            Return _Contrato_Sat
        End Get
        Set(value As String)
            _Contrato_Sat = value
        End Set
    End Property
End Class
End Namespace
