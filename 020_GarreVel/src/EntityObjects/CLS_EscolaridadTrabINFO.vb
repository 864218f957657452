' Header-and-detail pair in which the header owns a list of detail rows in Detalle. Both levels
' give Id the field name Num_Doc, while every other property maps to its own numbered name.
Namespace EntityObjects
    Public Class CLS_EscolaridadTrabDETInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Clave As String
        Public Property Decripcion As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Clave As String = "cve198"
            Public Const Decripcion As String = "txt363"
        End Class
    End Class

    Public Class CLS_EscolaridadTrabInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Descripcion0 As String
        ''' <summary>
        ''' The constructor leaves this list as Nothing, so a list must be assigned before any
        ''' detail rows are added.
        ''' </summary>
        Public Property Detalle As List(Of CLS_EscolaridadTrabDETInfo)
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            ''' <summary>
            ''' Descripcion0 is a String, yet its field name is cve197 rather than a txt-prefixed
            ''' name.
            ''' </summary>
            Public Const Descripcion0 As String = "cve197"
        End Class
    End Class
End Namespace
