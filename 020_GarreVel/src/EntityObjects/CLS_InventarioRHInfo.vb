' Carries one record of a worker key and names plus five Double values, keyed by Id; FieldNames
' maps each property to its stored field name.
Namespace EntityObjects
Public Class CLS_InventarioRHInfo
    Class FieldNames
        Public Const Id As String = "Num_Doc"  'Integer,
        Public Const ClaveDeTrabajador As String = "cve200" 'Text [60],
        Public Const Paterno As String = "txt372" 'Text [60],
        Public Const Materno As String = "txt373" 'Text [60],
        Public Const Nombre As String = "txt374" 'Text [60],
        Public Const Generales As String = "num184" 'Double
        Public Const Familiares As String = "num185" 'Double 
        ''' <summary>
        ''' These last three do not follow numeric order (Escolaridad num183, Idiomas num181,
        ''' Conocimientos num182), so match constants by name, not by position.
        ''' </summary>
        Public Const Escolaridad As String = "num183"
        Public Const Idiomas As String = "num181"
        Public Const Conocimientos As String = "num182"
    End Class
    Property Id As Integer  'Integer,
    Property ClaveDeTrabajador As String 'Text [60], 
    Property Paterno As String 'Text [60],
    Property Materno As String 'Text [60],
    Property Nombre As String 'Text [60],
    Property Generales As Double 'Double,
    Property Familiares As Double 'Double,
    Property Escolaridad As Double
    Property Idiomas As Double
    Property Conocimientos As Double 
End Class
End Namespace
