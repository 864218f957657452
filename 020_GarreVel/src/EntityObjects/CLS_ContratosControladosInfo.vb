' Holds one controlled contract record: contract text, a worker key, names, several dates and two
' durations, with FieldNames giving each property's stored field. Properties backed by
' fha-prefixed fields are Date, the num-prefixed ones are Double, and the rest are String. Dates
' default to Date.MinValue and Doubles to 0 until assigned.
Namespace EntityObjects

Public Class CLS_ContratosControladosInfo

    Public Class FieldNames
        
        Public Const Id As String = "Num_Doc"
        
        Public Const Contrato As String = "txt398"
        
        ''' <summary>
        ''' IniciodeContrato and FechadeInicio map to different fields, fha399 and fha401, so both
        ''' must be filled separately.
        ''' </summary>
        Public Const IniciodeContrato As String = "fha399"
        
        Public Const FechadeInicio As String = "fha401"
        
        Public Const FechaFinal As String = "fha402"
        
        Public Const ClaveTrabajador As String = "cve215"
        
        Public Const Duracion As String = "num216"
        
        Public Const DuracionIntermedia As String = "num217"
        
        Public Const ApellidoPaterno As String = "txt413"
        
        Public Const ApellidoMaterno As String = "txt414"
        
        Public Const Nombre As String = "txt415"
        
        ''' <summary>
        ''' FechadeVigencia maps to a txt field and is a String, so it is compared as text, not as a
        ''' date.
        ''' </summary>
        Public Const FechadeVigencia As String = "txt416"
        
        Public Const TipodeDocumento As String = "txt487"
        
        ''' <summary>
        ''' FinContrato uses fha577, a field separate from FechaFinal's fha402.
        ''' </summary>
        Public Const FinContrato As String = "fha577"
        
    End Class
    
    
    Public Property Id As Integer
    
    Public Property Contrato As String
    
    Public Property IniciodeContrato As Date
    
    Public Property FechadeInicio As Date
    
    Public Property FechaFinal As Date
    
    Public Property ClaveTrabajador As String
    
    Public Property Duracion As Double
    
    Public Property DuracionIntermedia As Double
    
    Public Property ApellidoPaterno As String
    
    Public Property ApellidoMaterno As String
    
    Public Property Nombre As String
    
    Public Property FechadeVigencia As String
    
    Public Property TipodeDocumento As String
    
    Public Property FinContrato As Date
    
End Class

End Namespace
