' Detail row carried in the Detalle list of CLS_HijosInfo; its Id maps to the same "Num_Doc" field
' as the header.
Namespace EntityObjects
Public Class CLS_HijosDETInfo
    Public Property Id As Integer
    Public Property Nombre As String
    ''' <summary>
    ''' Edad is stored as a Double, not an integer.
    ''' </summary>
    Public Property Edad As Double
    Public Property FechaNacimiento As Date

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Nombre As String = "txt466"
        Public Const Edad As String = "num247"
        Public Const FechaNacimiento As String = "fha467"
    End Class
End Class
End Namespace
