' Header for a worker's monthly accumulations by year, whose Detalle list holds
' CLS_AcumuladosMensualDETInfo rows. Unlike the detail class, its FieldNames use readable column
' names, one per month.
Namespace EntityObjects
Public Class CLS_AcumuladosMensualInfo
    Public Property Id As Integer
    Public Property ClaveTrabajador As String
    Public Property Ano As Double
    ''' <summary>
    ''' Detalle has no initializer, so it is Nothing until a caller assigns a list.
    ''' </summary>
    Public Property Detalle As List(Of CLS_AcumuladosMensualDETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
        ''' <summary>
        ''' ClaveEmpresa, ClaveConcepto, TIPO and Clave_SAT name columns with no property on this
        ''' class, and the year column is anio while the property is Ano.
        ''' </summary>
        Public Const ClaveEmpresa As String = "clave_empresa"
        Public Const Anio As String = "anio"
        Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
        Public Const TIPO As String = "Tipo"
        Public Const Enero As String = "Enero"
        Public Const Febrero As String = "Febrero"
        Public Const Marzo As String = "Marzo"
        Public Const Abril As String = "Abril"
        Public Const Mayo As String = "Mayo"
        Public Const Junio As String = "Junio"
        Public Const Julio As String = "Julio"
        Public Const Agosto As String = "Agosto"
        Public Const Septiembre As String = "Septiembre"
        Public Const Octubre As String = "Octubre"
        Public Const Noviembre As String = "Noviembre"
        Public Const Diciembre As String = "Diciembre"
        Public Const Clave_SAT As String = "clave_sat"
    End Class
End Class
End Namespace
