' Detail row held in CLS_HistTrabDeptoInfo.Detalle; its dates, department key and movement map to
' different field strings than the header's properties of the same name.
Namespace EntityObjects
Public Class CLS_HistTrabDeptoDETInfo
    Public Property Id As Integer
    Public Property FechaIngreso As Date
    Public Property FechaFinContrato As Date
    Public Property ClaveDepto As String
    Public Property Movimiento As String
    Public Property MotivoDeCambio As String
    Public Property Descripcion As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaIngreso As String = "fha524"
        Public Const FechaFinContrato As String = "fha525"
        Public Const ClaveDepto As String = "cve263"
        Public Const Movimiento As String = "cve264"
        Public Const MotivoDeCambio As String = "txt583"
        ''' <summary>
        ''' Descripcion maps to a plain lowercase name, unlike the prefixed, numbered names of the
        ''' other fields.
        ''' </summary>
        Public Const Descripcion As String = "descripcion"
    End Class
End Class
End Namespace
