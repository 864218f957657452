' Holds one shift record with a description, two entry times, two exit times, worked hours and a
' key, and FieldNames maps each property to a coded source field name.
Namespace EntityObjects
Public Class CLS_TurnosInfo

    Public Property Id As Integer

    Public Property Descripcion As String

    ''' <summary>
    ''' Times and hours are kept as String, so this class does no parsing or format checking.
    ''' </summary>
    Public Property Entrada1 As String

    Public Property Entrada2 As String

    Public Property Salida1 As String

    Public Property Salida2 As String

    Public Property HorasTrabajadas As String

    Public Property Clave As String

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt18"
        Public Const Entrada1 As String = "txt334"
        Public Const Entrada2 As String = "txt335"
        Public Const Salida1 As String = "txt336"
        Public Const Salida2 As String = "txt337"
        Public Const HorasTrabajadas As String = "txt338"
        Public Const Clave As String = "cve24"

    End Class
End Class
End Namespace
