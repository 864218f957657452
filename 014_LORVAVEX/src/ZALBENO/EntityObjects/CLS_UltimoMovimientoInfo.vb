' Defines a header with a ClaveTrabajador key and four Double amounts, and a detail row with the
' same four amounts plus a date, held by the header in Detalle.
Namespace ZALBENO.EntityObjects
Public Class CLS_UltimoMovimientoInfo
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve236"
        Public Const SueldoDiario As String = "num259"
        Public Const SueldoVariable As String = "num260"
        Public Const SueldoIntegrado As String = "num261"
        Public Const SueldoIntReal As String = "num262"
    End Class
    Public Property Id As Integer
    Public Property ClaveTrabajador As String
    Public Property SueldoDiario As Double
    Public Property SueldoVariable As Double
    Public Property SueldoIntegrado As Double
    Public Property SueldoIntReal As Double
    ''' <summary>
    ''' Detalle starts as Nothing, so it must be assigned a list before rows are added.
    ''' </summary>
    Public Property Detalle As List(Of CLS_UltimoMovimientoDETInfo)
End Class
Public Class CLS_UltimoMovimientoDETInfo
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Detail columns num263 to num266 differ from the header's num259 to num262, though the
        ''' property names match.
        ''' </summary>
        Public Const SueldoDiario As String = "num263"
        Public Const SueldoVariable As String = "num264"
        Public Const SueldoIntegrado As String = "num265"
        Public Const SueldoIntReal As String = "num266"
        Public Const Fecha As String = "fha476"
    End Class
    Public Property Id As Integer
    Public Property SueldoDiario As Double
    Public Property SueldoVariable As Double
    Public Property SueldoIntegrado As Double
    Public Property SueldoIntReal As Double
    ''' <summary>
    ''' Fecha is a non-nullable DateTime, so an unset value reads as DateTime.MinValue.
    ''' </summary>
    Public Property Fecha As DateTime
End Class
End Namespace
