' Carries one record keyed by Id, and FieldNames maps each property to its stored field name, such
' as Mes to "num115".
Namespace EntityObjects
Public Class CLS_INPCRecargosInfo
    Class FieldNames
        Public Const Id As String = "Num_Doc"  'Integer,
        Public Const Clave As String = "cve160" 'Text [60],
        Public Const Mes As String = "num115" 'Double
        Public Const Indice As String = "num116" 'Double,
        Public Const Recargos As String = "num117" 'Double
        Public Const Ano As String = "num118"  'Double
    End Class
    Property Id As Integer  'Integer,
    Property Clave As String 'Text [60],
    ''' <summary>
    ''' Mes and Ano are Double, not Integer, matching the Double type noted for their stored fields.
    ''' </summary>
    Property Mes As Double 'Double,
    Property Indice As Double 'Double,
    Property Recargos As Double 'Double,
    Property Ano As Double 'Double
End Class
End Namespace
