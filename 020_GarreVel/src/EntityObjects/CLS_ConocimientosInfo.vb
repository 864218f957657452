' Holds a single Conocimientos entry, with a description and key, plus FieldNames for their stored
' fields.
Namespace EntityObjects

Public Class CLS_ConocimientosInfo

    Public Class FieldNames
        
        ''' <summary>
        ''' Spelled num_doc in lowercase, unlike the Num_Doc used by the other entities; keep this
        ''' exact text.
        ''' </summary>
        Public Const Id As String = "num_doc"
        
        Public Const Descripcion As String = "txt28"
        
        Public Const Clave As String = "cve39"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property Descripcion As String
    
    Public Property Clave As String
    
End Class

End Namespace
