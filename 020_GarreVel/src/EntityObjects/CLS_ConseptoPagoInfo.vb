' Pairs a ClavePago key with its DescripcionPago text, with FieldNames giving the stored field for
' each of the two and for Id.
Namespace EntityObjects

Public Class CLS_ConseptoPagoInfo

    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const ClavePago As String = "cve163"
        
        Public Const DescripcionPago As String = "txt250"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property ClavePago As String
    
    Public Property DescripcionPago As String
    
End Class

End Namespace
