' General data record keyed by Id, with FieldNames pairing each property to the field string held
' in the constant of the same name.
Namespace EntityObjects
Public Class CLS_GeneralesTrabajadorInfo
    Public Property Id As Integer

    Public Property Casa As String

    Public Property NombredelConyuge As String

    ''' <summary>
    ''' FechaNacimiento is a non-nullable Date, so an unassigned value reads as the Date default,
    ''' not Nothing.
    ''' </summary>
    Public Property FechaNacimiento As Date

    Public Property EdadConyuge As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Casa As String = "txt368"
        Public Const NombredelConyuge As String = "txt369"
        Public Const FechaNacimiento As String = "fha370"
        Public Const EdadConyuge As String = "txt371"
    End Class
End Class
End Namespace
