' Detail row holding a name, an age and a birth date, each paired in FieldNames with its external
' field name.
Namespace EntityObjects
    Public Class CLS_HijosDETInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Nombre As String
        ''' <summary>
        ''' Edad is a Double stored independently of FechaNacimiento; nothing here derives one from
        ''' the other.
        ''' </summary>
        Public Property Edad As Double
        Public Property FechaNacimiento As DateTime
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Nombre As String = "txt466"
            Public Const Edad As String = "num247"
            Public Const FechaNacimiento As String = "fha467"
        End Class
    End Class
End Namespace
