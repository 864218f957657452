' Note header with a description and a list of CLS_RegistroNotasDETInfo entries.
Namespace EntityObjects
Public Class CLS_RegistroNotasInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    ''' <summary>
    ''' Nothing until assigned; set a list before adding entries.
    ''' </summary>
    Public Property Detalle As List(Of CLS_RegistroNotasDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt158"
    End Class
End Class
End Namespace
