' Represents one detail row of a monthly accumulation: a concept key, its description and an
' amount for each month. Instances fill the Detalle list of CLS_AcumuladosMensualInfo, and
' FieldNames gives the coded column for every property.
Namespace EntityObjects
Public Class CLS_AcumuladosMensualDETInfo
    Public Property Id As Integer
    Public Property ClaveConcepto As String
    Public Property Descripcion As String
    ''' <summary>
    ''' Month amounts are Double and start at 0, so a month that was never assigned reads as zero
    ''' rather than as missing.
    ''' </summary>
    Public Property Enero As Double
    Public Property Febrero As Double
    Public Property Marzo As Double
    Public Property Abril As Double
    Public Property Mayo As Double
    Public Property Junio As Double
    Public Property Julio As Double
    Public Property Agosto As Double
    Public Property Septiembre As Double
    Public Property Octubre As Double
    Public Property Noviembre As Double
    Public Property Diciembre As Double
    Public Class FieldNames
        ''' <summary>
        ''' Num_Doc is the same Id column name used by every other entity class here.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const ClaveConcepto As String = "cve209"
        Public Const Descripcion As String = "txt562"
        Public Const Enero As String = "num189"
        Public Const Febrero As String = "num190"
        Public Const Marzo As String = "num191"
        Public Const Abril As String = "num192"
        Public Const Mayo As String = "num193"
        Public Const Junio As String = "num194"
        Public Const Julio As String = "num195"
        Public Const Agosto As String = "num196"
        Public Const Septiembre As String = "num197"
        Public Const Octubre As String = "num198"
        Public Const Noviembre As String = "num199"
        Public Const Diciembre As String = "num200"
    End Class
End Class
End Namespace
