' Holds one detail line with date, description, concept and three Double amounts, plus FieldNames
' mapping each property to its stored field name.
Namespace EntityObjects
    Public Class CLS_PercepcionYDeduccionDETInfo

        Public Property Id As Integer
        ''' <summary>
        ''' Unset, Fecha stays at DateTime.MinValue.
        ''' </summary>
        Public Property Fecha As DateTime
        Public Property Descripcion As String
        Public Property Concepto As String
        Public Property Percepcion As Double
        Public Property Deduccion As Double
        Public Property Formulas As Double

        Public Class FieldNames
            Public Const Id = "Num_Doc"
            Public Const Fecha = "fha254"
            Public Const Descripcion = "txt255"
            Public Const Concepto = "cve164"
            Public Const Percepcion = "num125"
            Public Const Deduccion = "num126"
            Public Const Formulas = "num127"
        End Class

    End Class
End Namespace
