' Detail row for CLS_HistTrabSucursalesInfo.Detalle with two groups of values: txt288, fha289,
' fha290 and txt291 reuse the exact field strings that the header maps to Sucursal, FechaIngreso,
' FechaFinContrato and TipoDeMovimiento.
Namespace EntityObjects
Public Class CLS_HistTrabSucursalesDETInfo
    Public Property Id As Integer

    Public Property txt288 As String


    Public Property fha289 As Date


    Public Property fha290 As Date


    Public Property txt291 As String

    ''' <summary>
    ''' These named properties map to fha516, fha517, cve265 and cve266, the row's own fields, so
    ''' they differ from the header-shaped values above despite sharing names with header
    ''' properties.
    ''' </summary>
    Public Property FechaIngreso As Date
    Public Property FechaFinContrato As Date
    Public Property Sucursal As String
    Public Property TipoDeMovimiento As String
    Public Property MotivoDeCambio As String
    Public Property Descripcion As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const txt288 As String = "txt288"
        Public Const fha289 As String = "fha289"
        Public Const fha290 As String = "fha290"
        Public Const txt291 As String = "txt291"
        Public Const FechaIngreso As String = "fha516"
        Public Const FechaFinContrato As String = "fha517"
        Public Const Sucursal As String = "cve265"
        Public Const TipoDeMovimiento As String = "cve266"
        Public Const MotivoDeCambio As String = "txt581"
        Public Const Descripcion As String = "descripcion"
    End Class
End Class
End Namespace
