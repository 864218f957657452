' Holds an integer Id with a Descripcion string and a Clave string, each a plain field wrapper,
' and FieldNames gives the external key of each.
Namespace ZALBENO.EntityObjects
    Public Class CLS_SiNoInfo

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

        Private _Clave As String
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal value As String)
                _Clave = value
            End Set
        End Property

        Public Class FieldNames
            ''' <summary>
            ''' The Id key here is written num_doc in lower case, unlike Num_Doc in the other
            ''' classes. Any lookup that compares keys case-sensitively must use this constant
            ''' rather than reuse another class's.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt15"
            Public Const Clave As String = "cve22"
        End Class

    End Class

End Namespace
