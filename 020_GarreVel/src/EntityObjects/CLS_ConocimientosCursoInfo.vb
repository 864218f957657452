' Header record whose Detalle list holds CLS_ConocimientosCursoDETInfo rows; FieldNames has no
' entry for Detalle, and the list stays Nothing until a caller assigns it.
Namespace EntityObjects

Public Class CLS_ConocimientosCursoInfo

    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const Descripcion As String = "txt437"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property Descripcion As String
    
    Public Property Detalle As List(Of CLS_ConocimientosCursoDETInfo)
    
End Class

End Namespace
