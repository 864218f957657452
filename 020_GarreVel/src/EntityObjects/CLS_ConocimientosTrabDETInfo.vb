' Holds one row of CLS_ConocimientosTrabInfo.Detalle: a key, a description and a Dominio value,
' each paired with the same-named FieldNames constant.
Namespace EntityObjects

Public Class CLS_ConocimientosTrabDETInfo

    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const Clave As String = "cve196"
        
        Public Const Descripcion As String = "txt361"
        
        Public Const Dominio As String = "txt362"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property Clave As String
    
    Public Property Descripcion As String
    
    ''' <summary>
    ''' Dominio is kept as text, not as a number.
    ''' </summary>
    Public Property Dominio As String
    
End Class

End Namespace
