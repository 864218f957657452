' Holds one detail line: a date, a description, a concept code and three Double amounts.
' FieldNames gives the field name paired with each property.
Namespace Zalbeno.EntityObjects

Public Class CLS_PercepcionYDeduccionDETInfo

    Public Property Id As Integer
    ''' <summary>
    ''' Fecha is a non-nullable Date, so a line never assigned a date holds Date.MinValue rather
    ''' than Nothing.
    ''' </summary>
    Public Property Fecha As Date
    Public Property Descripcion As String
    Public Property Concepto As String
    Public Property Percepcion As Double
    Public Property Deduccion As Double
    Public Property Formulas As Double

    Public Class FieldNames


        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha254"
        Public Const Descripcion As String = "txt255"
        Public Const Concepto As String = "cve164"
        Public Const Percepcion As String = "num125"
        Public Const Deduccion As String = "num126"
        Public Const Formulas As String = "num127"
    End Class

End Class

End Namespace
