' Carries a worker's IMSS and INFONAVIT data: affiliation number, CURP, Afore, medical unit,
' worker and credit types, credit amounts, and the latest credit movement type and date. Each
' property has a matching constant in FieldNames, and every property is a plain value with no
' validation.
Namespace EntityObjects
    Public Class CLS_ImssEInfonavitInfo
        Public Property Id As Integer
        Public Property NumeroAfiliacion As String
        Public Property Curp As String
        Public Property Afore As String
        Public Property UnidadMedicaFam As String
        Public Property TipoTrabajador As String
        Public Property SemanaReducida As String
        Public Property IMSS As String
        Public Property NumeroCredito As String
        ''' <summary>
        ''' Date properties keep the default Date value when not set, so the type alone does not
        ''' tell an unset date from a real one.
        ''' </summary>
        Public Property FechaInicio As Date
        Public Property Otorgamiento As Date
        Public Property TipoCredito As String
        Public Property INFONAVIT As String
        ''' <summary>
        ''' The three credit amounts are Doubles and default to 0.
        ''' </summary>
        Public Property AportacionAdicional As Double
        Public Property ValorCredito As Double
        Public Property ValorBimestre As Double
        Public Property TipoMovInf As Integer
        Public Property FechaMovInf As Date
        Public Property Jornada As String

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const NumeroAfiliacion As String = "txt106"
            Public Const Curp As String = "txt107"
            Public Const Afore As String = "txt108"
            Public Const UnidadMedicaFam As String = "txt109"
            Public Const TipoTrabajador As String = "txt110"
            Public Const SemanaReducida As String = "txt111"
            Public Const IMSS As String = "txt112"
            Public Const NumeroCredito As String = "txt113"
            Public Const FechaInicio As String = "fha114"
            Public Const Otorgamiento As String = "fha115"
            Public Const TipoCredito As String = "txt116"
            Public Const INFONAVIT As String = "txt117"
            Public Const AportacionAdicional As String = "num71"
            Public Const ValorCredito As String = "num72"
            Public Const ValorBimestre As String = "num73"
            ''' <summary>
            ''' These last three names follow a different pattern from the numbered ones above, so
            ''' use the constants rather than building names.
            ''' </summary>
            Public Const TipoMovInf As String = "tipo_mov_inf"
            Public Const FechaMovInf As String = "fecha_mov_inf"
            Public Const Jornada As String = "JORNADA"
        End Class
    End Class
End Namespace
