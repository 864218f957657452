' One dated Descripcion entry that CLS_NotasTrabajadorInfo collects in Detalle. FieldNames maps
' each property to a string constant.
Namespace EntityObjects
Public Class CLS_NotasTrabajadorDETInfo
    Public Property Id As Integer
    Public Property Fecha As Date
    Public Property Descripcion As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha305"
        Public Const Descripcion As String = "txt306"
    End Class
End Class
End Namespace
