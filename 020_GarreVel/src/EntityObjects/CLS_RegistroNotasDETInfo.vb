' Holds one dated note entry kept in a CLS_RegistroNotasInfo Detalle list.
Namespace EntityObjects
Public Class CLS_RegistroNotasDETInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaRegistro As String = "fha159"
        ''' <summary>
        ''' Here Detalle is the note text, unlike the header's list of the same name.
        ''' </summary>
        Public Const Detalle As String = "txt160"
    End Class
    Public Property Id As Int32
    Public Property FechaRegistro As DateTime
    Public Property Detalle As String


End Class
End Namespace
