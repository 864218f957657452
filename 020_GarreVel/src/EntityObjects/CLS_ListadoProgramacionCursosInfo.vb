' Holds a list header: an Id and one description, both named in FieldNames, plus
' CLS_ListadoProgramacionCursosDETInfo rows in Detalle.
Namespace EntityObjects
    Public Class CLS_ListadoProgramacionCursosInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion0 As String = "txt468"
        End Class
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Private _Descripcion0 As String
        Public Property Descripcion0() As String
            Get
                Return _Descripcion0
            End Get
            Set(ByVal Value As String)
                _Descripcion0 = Value
            End Set
        End Property
        ''' <summary>
        ''' Detalle starts as Nothing. The setter keeps the caller's list instance, so later edits
        ''' to that list show here.
        ''' </summary>
        Private _Detalle As List(Of CLS_ListadoProgramacionCursosDETInfo)
        Public Property Detalle() As List(Of CLS_ListadoProgramacionCursosDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal Value As List(Of CLS_ListadoProgramacionCursosDETInfo))
                _Detalle = Value
            End Set
        End Property
    End Class
End Namespace
