' Holds one detail row of three text properties and a FechaNacimiento date with an Id; FieldNames
' gives each property's stored field name.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_FamiliaresTrabDETInfo
    Public Property Id As Integer
    Public Property Nombre As String
    Public Property Parentesco As String
    Public Property Sexo As String
    ''' <summary>
    ''' Date is a value type, so an unset row holds the default Date rather than Nothing.
    ''' </summary>
    Public Property FechaNacimiento As Date

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Nombre As String = "txt364"
        Public Const Parentesco As String = "txt365"
        Public Const Sexo As String = "txt366"
        Public Const FechaNacimiento As String = "fha367"
    End Class
End Class

End Namespace
