' Holds one row of the Detalle list in CLS_ConocimientosCursoInfo: a Conocimiento key and its
' description, each paired with a same-named FieldNames constant.
Namespace EntityObjects

Public Class CLS_ConocimientosCursoDETInfo

    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const Conocimiento As String = "cve226"
        
        Public Const Descripcion As String = "txt438"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property Conocimiento As String
    
    Public Property Descripcion As String
    
End Class

End Namespace
