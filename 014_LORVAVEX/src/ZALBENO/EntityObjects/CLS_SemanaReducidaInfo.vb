' Pairs an integer Id with a single Descripcion text, stored without checks, and FieldNames names
' their external keys Num_Doc and txt121.
Namespace ZALBENO.EntityObjects
    Public Class CLS_SemanaReducidaInfo

        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal value As String)
                _Descripcion = value
            End Set
        End Property

        ''' <summary>
        ''' Descripcion here uses txt121, which differs from the Descripcion key in CLS_SiNoInfo, so
        ''' the two constants are not interchangeable.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt121"
        End Class

    End Class

End Namespace
