' Holds one detail row of a last-movement record, with four salary amounts and a date, each mapped
' through FieldNames to a coded field.
Namespace EntityObjects
Public Class CLS_UltimoMovimientoDETInfo

    Public Property Id As Integer

    Public Property SueldoDiario As Double

    Public Property SueldoVariable As Double

    Public Property SueldoIntegrado As Double

    Public Property SueldoIntReal As Double

    Public Property Fecha As Date

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' These codes are num263 to num266, not the header class's num259 to num262, so the two
        ''' FieldNames sets are not interchangeable.
        ''' </summary>
        Public Const SueldoDiario As String = "num263"
        Public Const SueldoVariable As String = "num264"
        Public Const SueldoIntegrado As String = "num265"
        Public Const SueldoIntReal As String = "num266"
        Public Const Fecha As String = "fha476"

    End Class
End Class
End Namespace
