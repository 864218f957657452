' Holds one record made of an integer Id, several strings, two DateTime bounds and a Double, and
' its FieldNames class maps each property to a column name. FieldNames also declares column names
' that no property here corresponds to. Values from those columns therefore have no property to
' hold them on this object, and callers have to use those names directly.
Namespace EntityObjects
Public Class CLS_TiposNominaInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property PeriodoActual As String
    ''' <summary>
    ''' DateTime is a value type, so a date that is never assigned stays at DateTime.MinValue
    ''' instead of Nothing, and callers cannot tell a missing date from that value.
    ''' </summary>
    Public Property FhaIniCorteReloj As DateTime
    Public Property FhaFinCorteReloj As DateTime
    Public Property ClaveTipoNomina As String
    Public Property CATEGORIA As String
    Public Property clave_empresa As String
    Public Property refunica As Double
    Public Property tabla_ispt As String
    Public Property BLOQUEACAL As String
    Public Property BLOQUEATIPO As String
    Public Property BLOQUEAAANT As String
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt60"
        Public Const PeriodoActual As String = "txt61"
        Public Const FhaIniCorteReloj As String = "fha62"
        Public Const FhaFinCorteReloj As String = "fha63"
        Public Const ClaveTipoNomina As String = "cve63"
        Public Const CATEGORIA As String = "CATEGORIA"
        Public Const clave_empresa As String = "clave_empresa"
        Public Const refunica As String = "refunica"
        Public Const tabla_ispt As String = "tabla_ispt"
        Public Const BLOQUEACAL As String = "BLOQUEACAL"
        Public Const BLOQUEATIPO As String = "BLOQUEATIPO"
        Public Const BLOQUEAAANT As String = "BLOQUEAAANT"
        ''' <summary>
        ''' Every constant from here down names a column that has no property in this class.
        ''' </summary>
        Public Const ClavePeriodo As String = "cve64"
        Public Const FhaInicioPeriodo As String = "fha64"
        Public Const FhaFinPeriodo As String = "fha65"
        Public Const DiasPeriodo As String = "num48"
        Public Const IdParametros As String = "num49"
        Public Const Estado As String = "txt388"
        Public Const SecuenciaMes As String = "num280"
        Public Const NumeroSecuenciasMes As String = "num281"
        Public Const FhaInicioCorteAdmin As String = "fha538"
        Public Const FhaFinCorteAdmin As String = "fha539"
        Public Const Ejercicio As String = "Ejercicio"
        Public Const Bisiesto As String = "Bisiesto"
        Public Const Dias_Bim As String = "Dias_Bim"
        Public Const Cerrado_Omitir As String = "Cerrado_Omitir"
        Public Const Fecha_Pago As String = "Fecha_Pago"
    End Class
End Class
End Namespace
