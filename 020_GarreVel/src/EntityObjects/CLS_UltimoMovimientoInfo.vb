' Holds a last-movement header for one worker key with four salary amounts, and keeps its detail
' rows in Detalle as CLS_UltimoMovimientoDETInfo objects.
Namespace EntityObjects
Public Class CLS_UltimoMovimientoInfo

    Public Property Id As Integer

    Public Property ClaveTrabajador As String

    Public Property SueldoDiario As Double

    Public Property SueldoVariable As Double

    Public Property SueldoIntegrado As Double

    Public Property SueldoIntReal As Double

    ''' <summary>
    ''' This property has no initializer, so it stays Nothing until assigned, and unlike the other
    ''' properties it has no FieldNames constant.
    ''' </summary>
    Public Property Detalle As List(Of CLS_UltimoMovimientoDETInfo)

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve236"
        Public Const SueldoDiario As String = "num259"
        Public Const SueldoVariable As String = "num260"
        Public Const SueldoIntegrado As String = "num261"
        Public Const SueldoIntReal As String = "num262"

    End Class
End Class
End Namespace
