' Holds an Id and TipoAjuste pair, with FieldNames giving the column each maps to.
Namespace Zalbeno.EntityObjects
Public Class CLS_TipoCalculoAnualInfo
    Property Id As Integer
    Property TipoAjuste As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const TipoAjuste As String = "txt76"
    End Class
End Class
End Namespace
