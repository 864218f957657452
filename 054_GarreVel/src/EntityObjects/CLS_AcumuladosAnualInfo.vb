' Holds one worker's annual accumulation header: an id, the worker key, the year and a list of
' detail rows, with FieldNames giving the column name for each value.
Namespace EntityObjects
Public Class CLS_AcumuladosAnualInfo
    Public Property Id As Integer
    Public Property ClaveTrabajador As String
    Public Property Ano As Double
    Public Property Detalle As List(Of CLS_AcumuladosAnualDETInfo)
    ''' <summary>
    ''' Several constants here, such as Ptu and clave_sat, name columns that have no matching
    ''' property on this class.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
        Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
        Public Const Ano As String = "ANIO"
        Public Const Anual As String = "Anual"
        Public Const PTU As String = "Ptu"
        Public Const Aguinaldo As String = "Aguinaldo"
        Public Const Finiquito As String = "Finiquito"
        Public Const Especial As String = "ESPECIAL"
        Public Const Ahorro As String = "FondoAhorro"
        Public Const Empresa As String = "clave_empresa"
        Public Const TIPO As String = "Tipo"
        Public Const Clave_SAT As String = "clave_sat"
    End Class
End Class
End Namespace
