' Holds one detail row made of numeric values keyed by the string Antiguedad, and FieldNames gives
' the column for each property. Most amounts are Double, but Variable is an Integer, so it holds
' only whole numbers.
Namespace EntityObjects
Public Class CLS_TiposintegracionDETInfo
    Public Property Id As Integer
    Public Property Antiguedad As String
    Public Property Diasdeaguinaldo As Double
    Public Property Diasvacaciones As Double
    Public Property Porcentajeprima As Double
    Public Property Pextras As Double
    Public Property Pextrasdias As Double
    Public Property Factor As Double
    Public Property Cuotafija As Double
    Public Property Variable As Integer
    Public Property Importe_Anual As Double
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Antiguedad As String = "cve9"
        Public Const Diasdeaguinaldo As String = "num2"
        Public Const Diasvaciones As String = "num3"
        Public Const Porcentajeprima As String = "num4"
        Public Const Pextras As String = "num5"
        Public Const Pextrasdias As String = "num6"
        Public Const Factor As String = "num7"
        Public Const Cuotafija As String = "num8"
        ''' <summary>
        ''' Unlike the numbered columns above, Variable and Importe_Anual map to columns that carry
        ''' their own names.
        ''' </summary>
        Public Const Variable As String = "variable"
        Public Const Importe_Anual As String = "Importe_Anual"
    End Class
End Class
End Namespace
