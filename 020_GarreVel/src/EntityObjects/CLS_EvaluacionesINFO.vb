' Header with a list of detail rows, where each row holds a key, a name, an approval text, a
' numeric grade and a note. FieldNames in each class lists the external field name for every
' property, and Id uses Num_Doc at both levels.
Namespace EntityObjects
    Public Class CLS_EvaluacionesDETInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property CveTrabajador As String
        Public Property Nombre As String
        Public Property Aprobado As String
        ''' <summary>
        ''' Calificacion is a non-nullable Double, so a row with no grade set holds 0 rather than
        ''' Nothing.
        ''' </summary>
        Public Property Calificacion As Double
        Public Property Nota As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const CveTrabajador As String = "cve241"
            Public Const Nombre As String = "txt495"
            Public Const Aprobado As String = "txt490"
            Public Const Calificacion As String = "num270"
            Public Const Nota As String = "txt491"
        End Class
    End Class

    Public Class CLS_EvaluacionesInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property PresioneF9 As String
        ''' <summary>
        ''' The constructor leaves this list unset, so it is Nothing until a list is assigned.
        ''' </summary>
        Public Property Detalle As List(Of CLS_EvaluacionesDETInfo)
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const PresioneF9 As String = "cve240"
        End Class
    End Class
End Namespace
