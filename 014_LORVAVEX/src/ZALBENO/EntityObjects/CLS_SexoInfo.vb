' Holds an integer Id and two String values, each a plain field wrapper, and FieldNames gives
' their external keys. The namespace is spelled Zalbeno, which Visual Basic treats as the same
' namespace as ZALBENO.
Namespace Zalbeno.EntityObjects
    Public Class CLS_SexoInfo

        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _DescripcionSexo As String
        Public Property DescripcionSexo() As String
            Get
                Return _DescripcionSexo
            End Get
            Set(ByVal value As String)
                _DescripcionSexo = value
            End Set
        End Property

        ''' <summary>
        ''' ClaveSexo is free text with no restriction on allowed values, and it reads as Nothing
        ''' until assigned.
        ''' </summary>
        Private _ClaveSexo As String
        Public Property ClaveSexo() As String
            Get
                Return _ClaveSexo
            End Get
            Set(ByVal value As String)
                _ClaveSexo = value
            End Set
        End Property

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const DescripcionSexo As String = "txt151"
            Public Const ClaveSexo As String = "cve190"
        End Class

    End Class

End Namespace
