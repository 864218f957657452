' Header record with a description, key and subsidy amount; its CLS_TablasArt113Y115DETInfo rows
' sit in Detalle.
Namespace EntityObjects
Public Class CLS_TablasArt113Y115Info

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt67"
        Public Const Clave As String = "cve74"
        Public Const Subsidio As String = "num50"
    End Class

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Subsidio As Double
    ''' <summary>
    ''' Detalle is Nothing until a list is assigned to it.
    ''' </summary>
    Public Property Detalle As List(Of CLS_TablasArt113Y115DETInfo)


End Class
End Namespace
