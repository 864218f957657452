' Holds one configuration record as a plain property bag, with a nested FieldNames class of string
' constants naming the stored field for each property. Each of the twenty constants matches a
' property of the same name, so reading or writing code can pair a property with its field by
' name. The class has no logic, validation or defaults beyond the language's: strings start as
' Nothing and numbers as 0.
Namespace EntityObjects

Public Class CLS_ConfCalISPTInfo

    ''' <summary>
    ''' The field codes are opaque, so renaming a property without also renaming its constant, or
    ''' the other way round, breaks the one-to-one name pairing.
    ''' </summary>
    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const CalculoAnual As String = "cve81"
        
        Public Const TipoDeCalculo As String = "cve82"
        
        ''' <summary>
        ''' The two num-prefixed fields are the only settings typed Double; every other setting
        ''' besides Id is a String, including choices such as CalculoAnual and TipoDeCalculo.
        ''' </summary>
        Public Const DiasPProporcion As String = "num52"
        
        Public Const DiasMinAjAnual As String = "num53"
        
        Public Const ConfCalc113141 As String = "txt70"
        
        Public Const ConfCalculo86 As String = "txt71"
        
        Public Const ConfCalculo79 As String = "txt72"
        
        Public Const SumarDiasAcum As String = "cve83"
        
        Public Const AusentismoSGoce As String = "cve84"
        
        Public Const ConcPerGrab86 As String = "cve85"
        
        Public Const ConcAcumImp86 As String = "cve86"
        
        Public Const ConcPerGrab79 As String = "cve87"
        
        Public Const ConcAcumImp79 As String = "cve88"
        
        ''' <summary>
        ''' The six semester and annual entries are held as text, not numbers.
        ''' </summary>
        Public Const ISPT1erSemestre As String = "txt173"
        
        Public Const ISPT2doSemestre As String = "txt174"
        
        Public Const Cas1erSemestre As String = "txt175"
        
        Public Const Cas2doSemestre As String = "txt176"
        
        Public Const ISPTAnual As String = "txt177"
        
        Public Const CasAnual As String = "txt178"
        
    End Class
    
    
    ''' <summary>
    ''' Id pairs with the Num_Doc field rather than a field spelled Id.
    ''' </summary>
    Public Property Id As Integer
    
    Public Property CalculoAnual As String
    
    Public Property TipoDeCalculo As String
    
    Public Property DiasPProporcion As Double
    
    Public Property DiasMinAjAnual As Double
    
    Public Property ConfCalc113141 As String
    
    Public Property ConfCalculo86 As String
    
    Public Property ConfCalculo79 As String
    
    Public Property SumarDiasAcum As String
    
    Public Property AusentismoSGoce As String
    
    Public Property ConcPerGrab86 As String
    
    Public Property ConcAcumImp86 As String
    
    Public Property ConcPerGrab79 As String
    
    Public Property ConcAcumImp79 As String
    
    Public Property ISPT1erSemestre As String
    
    Public Property ISPT2doSemestre As String
    
    Public Property Cas1erSemestre As String
    
    Public Property Cas2doSemestre As String
    
    Public Property ISPTAnual As String
    
    Public Property CasAnual As String
    
End Class

End Namespace
