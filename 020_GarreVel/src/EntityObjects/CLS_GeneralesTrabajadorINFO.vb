' Data holder for an Id, three text values and a date, each paired in FieldNames with its external
' field name.
Namespace EntityObjects
    Public Class CLS_GeneralesTrabajadorInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Casa As String
        Public Property NombredelConyuge As String
        Public Property FechaNacimiento As DateTime
        ''' <summary>
        ''' EdadConyuge is held as a String, unlike the numeric Edad in CLS_HijosDETInfo, so no
        ''' numeric range is enforced on it.
        ''' </summary>
        Public Property EdadConyuge As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Casa As String = "txt368"
            Public Const NombredelConyuge As String = "txt369"
            Public Const FechaNacimiento As String = "fha370"
            Public Const EdadConyuge As String = "txt371"
        End Class
    End Class
End Namespace
