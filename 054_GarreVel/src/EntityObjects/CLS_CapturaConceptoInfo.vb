' Holds a capture concept record with an integer Id, a ClaveCaptura and a Captura text, each a
' pass-through property. FieldNames supplies their string keys, with Id under "Num_Doc" as in the
' other entity classes.
Namespace EntityObjects
Public Class CLS_CapturaConceptoInfo

    Private _Id As Int32
    Private _ClaveCaptura As String
    Private _Captura As String

    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveCaptura As String = "cve348"
        Public Const Captura As String = "txt570"
    End Class


    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' ClaveCaptura and Captura are stored separately, so setting one never updates the other.
    ''' </summary>
    Property ClaveCaptura As String
        Get
            Return _ClaveCaptura
        End Get
        Set(value As String)
            _ClaveCaptura = value
        End Set
    End Property

    Property Captura As String
        Get
            Return _Captura
        End Get
        Set(value As String)
            _Captura = value
        End Set
    End Property

End Class
End Namespace
