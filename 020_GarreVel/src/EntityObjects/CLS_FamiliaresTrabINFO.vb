' Header owning a list of detail rows, where each row holds a name, a relationship, a sex and a
' birth date. FieldNames in both classes maps each property to its external field name, with Id on
' Num_Doc at both levels.
Namespace EntityObjects
    Public Class CLS_FamiliaresTrabDETInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Nombre As String
        Public Property Parentesco As String
        Public Property Sexo As String
        ''' <summary>
        ''' DateTime is a value type, so an unset birth date is DateTime.MinValue, not Nothing.
        ''' </summary>
        Public Property FechaNacimiento As DateTime
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Nombre As String = "txt364"
            Public Const Parentesco As String = "txt365"
            Public Const Sexo As String = "txt366"
            Public Const FechaNacimiento As String = "fha367"
        End Class
    End Class

    Public Class CLS_FamiliaresTrabInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Descripcion0 As String
        ''' <summary>
        ''' Nothing after construction; a list must be assigned before rows can be added.
        ''' </summary>
        Public Property Detalle As List(Of CLS_FamiliaresTrabDETInfo)
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Descripcion0 As String = "cve199"
        End Class
    End Class
End Namespace
