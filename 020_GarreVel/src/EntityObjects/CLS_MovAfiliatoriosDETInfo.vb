' Holds one detail row of CLS_MovAfiliatoriosInfo: two dates, the Movimiento and Baja codes,
' Diario, Variable and the integrated Double amounts, plus Periodo, RegPat and batch data. Parent
' objects gather these rows in their Detalle list. The nested FieldNames class keeps one string
' constant per property, matched by member name, for code that needs the stored field name.
Namespace EntityObjects
Public Class CLS_MovAfiliatoriosDETInfo
    Public Property Id As Integer
    ''' <summary>
    ''' Fecha and FechaIMSS are Date values, so an unset one reads as Date's default value rather
    ''' than Nothing.
    ''' </summary>
    Public Property Fecha As Date
    Public Property FechaIMSS As Date
    Public Property Movimiento As String
    Public Property Baja As String
    Public Property DescripcionBaja As String
    Public Property Diario As Double
    Public Property Variable As Double
    Public Property Integrado As Double
    Public Property IntegradoReal As Double
    Public Property DiarioIntegradoInfonavit As Double
    Public Property Periodo As String
    Public Property ClasificacionBaja As String
    Public Property TipoMovimiento As String
    Public Property TipoSueldo As Integer
    Public Property RegPat As String
    Public Property GEN_IDSE As String
    Public Property Lote As String
    ''' <summary>
    ''' FechaLote is a String, unlike the Date-typed Fecha and FechaIMSS, so this class does no date
    ''' parsing or validation on it.
    ''' </summary>
    Public Property FechaLote As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha188"
        Public Const FechaIMSS As String = "fha189"
        Public Const Movimiento As String = "cve144"
        Public Const Baja As String = "cve145"
        Public Const DescripcionBaja As String = "txt190"
        Public Const Diario As String = "num102"
        Public Const Variable As String = "num103"
        Public Const Integrado As String = "num104"
        Public Const IntegradoReal As String = "num105"
        Public Const DiarioIntegradoInfonavit As String = "num272"
        Public Const Periodo As String = "cve347"
        Public Const ClasificacionBaja As String = "cve352"
        Public Const TipoMovimiento As String = "cve355"
        Public Const TipoSueldo As String = "tipo_sueldo"
        Public Const RegPat As String = "reg_pat"
        Public Const GEN_IDSE As String = "GEN_IDSE"
        Public Const Lote As String = "LOTE"
        Public Const FechaLote As String = "FECHA_LOTE"
    End Class
End Class
End Namespace
