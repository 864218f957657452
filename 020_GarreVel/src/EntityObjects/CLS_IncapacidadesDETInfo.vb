' Carries one detail row, the item type of CLS_IncapacidadesInfo.Detalle, and FieldNames gives
' each property's stored field name, most kept as the property name itself.
Namespace EntityObjects
Public Class CLS_IncapacidadesDETInfo
    Class FieldNames
        Public Const Id As String = "Num_Doc" 'Integer,
        Public Const txt201 As String = "txt201" 'Text [60],
        Public Const fha200 As String = "fha200" 'Date,
        Public Const fha325 As String = "fha325" 'Date,
        Public Const txt202 As String = "txt202" 'Text [60],
        ''' <summary>
        ''' The type and classification fields here are cve267 and cve268, not the header's cve150
        ''' and cve151, so the two classes cannot share these constants.
        ''' </summary>
        Public Const TipoIncapacidad As String = "cve267" 'Text [60],
        Public Const Clasificacion As String = "cve268" 'Text [60],
        Public Const num107 As String = "num107" 'Double
        ''' <summary>
        ''' FoliodeIncapacidad reads txt530, while txt201 here is the field the header reads as
        ''' FolioIncapacidad.
        ''' </summary>
        Public Const FoliodeIncapacidad As String = "txt530"
    End Class
    Property Id As Integer 'Integer,
    Property txt201 As String 'Text [60],
    Property fha200 As Date 'Date,
    Property fha325 As Date 'Date,
    Property txt202 As String 'Text [60],
    Property TipoIncapacidad As String 'Text [60],
    Property Clasificacion As String 'Text [60],
    Property num107 As Double 'Double,
    Property FoliodeIncapacidad As String
End Class
End Namespace
