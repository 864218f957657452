' Header record for a range table with a description, key and subsidy amount; its
' CLS_TablaArt114DETInfo rows sit in Detalle.
Namespace EntityObjects
Public Class CLS_TablaArt114Info

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt68"
        Public Const Clave As String = "cve75"
        Public Const Subsidio As String = "num51"
    End Class

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Subsidio As Double
    ''' <summary>
    ''' Starts as Nothing, so assign a list before adding rows.
    ''' </summary>
    Public Property Detalle As List(Of CLS_TablaArt114DETInfo)

End Class
End Namespace
