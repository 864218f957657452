' Holds one record as plain properties; nested FieldNames gives, per member name, the storage
' column each property matches.
Namespace Zalbeno.EntityObjects
    ''' <summary>
    ''' Zalbeno and ZALBENO name the same namespace, since Visual Basic ignores case.
    ''' </summary>
    Public Class CLS_TurnosInfo
        Public Class FieldNames
            ''' <summary>
            ''' Num_Doc is the column every entity class in this folder uses for Id.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt18"
            Public Const Entrada1 As String = "txt334"
            Public Const Entrada2 As String = "txt335"
            Public Const Salida1 As String = "txt336"
            Public Const Salida2 As String = "txt337"
            ''' <summary>
            ''' HorasTrabajadas is a String column like the entry and exit times, so this class does
            ''' no time arithmetic.
            ''' </summary>
            Public Const HorasTrabajadas As String = "txt338"
            Public Const Clave As String = "cve24"
        End Class

        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Entrada1 As String
        Public Property Entrada2 As String
        Public Property Salida1 As String
        Public Property Salida2 As String
        Public Property HorasTrabajadas As String
        Public Property Clave As String
    End Class
End Namespace
