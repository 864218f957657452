' Detail row held in CLS_HistTrabPuestosInfo.Detalle, pairing each property with a field string;
' its strings differ from the header's, for example ClavePuesto is "cve260" here but ClavedePuesto
' is "txt292" in the header.
Namespace EntityObjects
Public Class CLS_HistTrabPuestosDETInfo
    Public Property Id As Integer
    Public Property FechaIngreso As Date
    Public Property FechaFinContrato As Date
    Public Property ClavePuesto As String
    Public Property ClaveCambio As String
    Public Property Movimiento As String
    Public Property MotivodeCambio As String
    Public Property Descripcion As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaIngreso As String = "fha521"
        Public Const FechaFinContrato As String = "fha522"
        Public Const ClavePuesto As String = "cve260"
        Public Const ClaveCambio As String = "cve261"
        Public Const Movimiento As String = "cve262"
        Public Const MotivodeCambio As String = "txt582"
        ''' <summary>
        ''' Same "descripcion" field string as in the CLS_HistTrabDeptoDETInfo and
        ''' CLS_HistTrabSucursalesDETInfo rows.
        ''' </summary>
        Public Const Descripcion As String = "descripcion"
    End Class
End Class
End Namespace
