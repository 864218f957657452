' Holds a header record whose Detalle list carries CLS_DiasInhabilesDETInfo rows; FieldNames
' covers only the three scalar properties.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_DiasInhabilesInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property TipoEvento As String
    ''' <summary>
    ''' Starts as Nothing until a caller assigns a list.
    ''' </summary>
    Public Property Detalle As List(Of CLS_DiasInhabilesDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt31"
        Public Const TipoEvento As String = "cve42"
    End Class
End Class

End Namespace
