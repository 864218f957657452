' Holds one dated row that belongs to a CLS_DiasInhabilesInfo entry, which keeps these rows in its
' Detalle list. FieldNames names all three fields.
Namespace EntityObjects
Public Class CLS_DiasInhabilesDETInfo
    Public Property Id As Integer
    Public Property Fecha As Date
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha32"
        Public Const Clave As String = "cve42"
    End Class
End Class
End Namespace
