' Holds one record of the children table: an Id, a name and a list of CLS_HijosDETInfo detail
' rows, with a nested FieldNames class giving the stored field name for each scalar property.
Namespace EntityObjects
''' <summary>
''' Represents Consoft table CLS_Hijos.
''' </summary>
''' <remarks>
'''<para>Tabla Para Registrar los Hijos del Trabajador</para>
'''</remarks>
Public Class CLS_HijosInfo
    Private _Id As Integer
    Private _Nombre As String
    ''' <summary>
    ''' Stays Nothing until a list is assigned, and the getter returns that same list rather than a
    ''' copy, so a caller who adds to it changes this object.
    ''' </summary>
    Private _Detalle As List(Of CLS_HijosDETInfo)

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return _Nombre
        End Get
        Set(ByVal value As String)
            _Nombre = value
        End Set
    End Property

    Public Property Detalle() As List(Of CLS_HijosDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_HijosDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Nombre As String = "txt465"
    End Class

End Class
End Namespace
