' History header with keys, dates and a movement, plus a Detalle list of
' CLS_HistTrabPuestosDETInfo rows; FieldNames covers every property except Detalle.
Namespace EntityObjects
Public Class CLS_HistTrabPuestosInfo
    Public Property Id As Integer
    Public Property ClavedePuesto As String
    Public Property ClavedeCambio As String
    Public Property FechaIngreso As Date
    Public Property FechaFinContrato As Date
    Public Property Movimiento As String
    Public Property ClavedeTrabajador As String
    ''' <summary>
    ''' Unlike ClaveEmpresa in the other history headers, this name keeps the underscore, though all
    ''' of them map to "clave_empresa".
    ''' </summary>
    Public Property Clave_Empresa As String

    Public Property Detalle As List(Of CLS_HistTrabPuestosDETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClavedePuesto As String = "txt292"
        Public Const ClavedeCambio As String = "txt293"
        Public Const FechaIngreso As String = "fha294"
        Public Const FechaFinContrato As String = "fha295"
        Public Const Movimiento As String = "txt296"
        Public Const ClavedeTrabajador As String = "cve177"
        Public Const Clave_Empresa As String = "clave_empresa"
    End Class
End Class
End Namespace
