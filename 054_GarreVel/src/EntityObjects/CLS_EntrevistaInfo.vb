' Holds one record of three text fields and a Clave key alongside its Id; FieldNames gives the
' stored field name for each of the five properties, using the property name as the constant name.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EntrevistaInfo
    Public Property Id As Integer
    Public Property TratodeJefe As String
    Public Property CursodeInduccion As String
    Public Property MotivodeSalida As String
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const TratodeJefe As String = "txt503"
        Public Const CursodeInduccion As String = "txt504"
        Public Const MotivodeSalida As String = "txt505"
        Public Const Clave As String = "cve257"
    End Class
End Class

End Namespace
