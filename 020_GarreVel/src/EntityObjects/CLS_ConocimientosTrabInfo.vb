' Header record whose Detalle list carries CLS_ConocimientosTrabDETInfo rows; only Id and
' Descripcion0 have field names, and Descripcion0 maps to a cve-prefixed field rather than a txt
' one.
Namespace EntityObjects

Public Class CLS_ConocimientosTrabInfo

    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const Descripcion0 As String = "cve195"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property Descripcion0 As String
    
    Public Property Detalle As List(Of CLS_ConocimientosTrabDETInfo)
    
End Class

End Namespace
