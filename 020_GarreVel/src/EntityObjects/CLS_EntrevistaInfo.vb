' Plain data holder for an Id and four text values, with FieldNames giving each property's
' external field name as a constant.
Namespace EntityObjects
    Public Class CLS_EntrevistaInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property TratodeJefe As String
        Public Property CursodeInduccion As String
        Public Property MotivodeSalida As String
        Public Property Clave As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const TratodeJefe As String = "txt503"
            Public Const CursodeInduccion As String = "txt504"
            Public Const MotivodeSalida As String = "txt505"
            ''' <summary>
            ''' Clave is the only property here whose field name carries the cve prefix; the other
            ''' text values use txt names.
            ''' </summary>
            Public Const Clave As String = "cve257"
        End Class
    End Class
End Namespace
