' Holds one detail row with CveTrabajador, Nombre, an Aprobado string, a Double Calificacion and a
' Nota; FieldNames gives each property's stored field name.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EvaluacionesDETInfo
    Public Property Id As Integer
    Public Property CveTrabajador As String
    Public Property Nombre As String
    ''' <summary>
    ''' Aprobado is a string, not a Boolean, so its value is whatever text the stored field holds.
    ''' </summary>
    Public Property Aprobado As String
    Public Property Calificacion As Double
    Public Property Nota As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const CveTrabajador As String = "cve241"
        Public Const Nombre As String = "txt495"
        Public Const Aprobado As String = "txt490"
        Public Const Calificacion As String = "num270"
        Public Const Nota As String = "txt491"
    End Class
End Class

End Namespace
