' Carries one header record with a worker key and names, start and end dates, folio, note, type,
' classification and Duracion, keyed by Id, plus its detail rows in Detalle. FieldNames gives each
' scalar property's stored field name; Detalle has no constant.
Namespace EntityObjects
Public Class CLS_IncapacidadesInfo
    Class FieldNames
        Public Const Id As String = "Num_Doc" 'Integer,
        Public Const Paterno As String = "txt197" 'Text [60],
        Public Const Materno As String = "txt198" 'Text [60],
        Public Const Nombre As String = "txt199" 'Text [60],
        Public Const FechaInicio As String = "fha200" 'Date,
        Public Const FolioIncapacidad As String = "txt201" 'Text [60],
        Public Const Nota As String = "txt202" 'Text [60],
        Public Const ClaveTrabajador As String = "cve149" 'Text [60],
        Public Const TipoIncapacidad As String = "cve150" 'Text [60],
        Public Const Clasificacion As String = "cve151" 'Text [60],
        ''' <summary>
        ''' Duracion reads num107 and FechaFinal reads fha325, the same fields the detail class
        ''' exposes under those names.
        ''' </summary>
        Public Const Duracion As String = "num107" 'Double
        Public Const FechaFinal As String = "fha325"
    End Class
    Property Id As Integer 'Integer,
    Property Paterno As String 'Text [60],
    Property Materno As String 'Text [60],
    Property Nombre As String 'Text [60],
    Property FechaInicio As Date 'Date,
    Property FolioIncapacidad As String 'Text [60],
    Property Nota As String 'Text [60],
    Property ClaveTrabajador As String 'Text [60],
    Property TipoIncapacidad As String 'Text [60],
    Property Clasificacion As String 'Text [60],
    Property Duracion As Double
    Property FechaFinal As Date
    ''' <summary>
    ''' Starts as Nothing until assigned, so check it before iterating.
    ''' </summary>
    Property Detalle As List(Of CLS_IncapacidadesDETInfo)
End Class
End Namespace
