' Carries a header that holds a worker key and a list of dated text entries, each exposed as a
' get/set property over a private field. Nested FieldNames constants give the storage column
' behind every property, and both classes use Num_Doc for Id.
Namespace EntityObjects
Public Class CLS_NotasTrabajadorDETInfo
	Private _Id As Integer
	Private _Fecha As Date
	Private _Descripcion As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' fha305 and txt306 reuse numbers that also appear as cve305 and cve306 in the parameter
        ''' record, so the letter prefix is part of the column name and cannot be dropped.
        ''' </summary>
        Public Const Fecha As String = "fha305"
        Public Const Descripcion As String = "txt306"
    End Class

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            _Descripcion = value
        End Set
    End Property
End Class

Public Class CLS_NotasTrabajadorInfo
	Private _Id As Integer
	Private _ClaveTrabajador As String
	''' <summary>
	''' This is Nothing until a caller assigns a list, because no constructor here creates one.
	''' </summary>
	Private _Detalle As List(Of CLS_NotasTrabajadorDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve180"
    End Class

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClaveTrabajador As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property Detalle As List(Of EntityObjects.CLS_NotasTrabajadorDETInfo)
        Get
            Return _Detalle
        End Get
        Set(value As List(Of EntityObjects.CLS_NotasTrabajadorDETInfo))
            _Detalle = value
        End Set
    End Property
End Class

End Namespace
