' History header whose scalar properties map through FieldNames and whose Detalle list holds
' CLS_HistTrabSucursalesDETInfo rows, Nothing until assigned.
Namespace EntityObjects
Public Class CLS_HistTrabSucursalesInfo
    Public Property Id As Integer

    Public Property Sucursal As String


    Public Property FechaIngreso As Date

    Public Property FechaFinContrato As Date


    Public Property TipoDeMovimiento As String

    Public Property ClaveTrabajador As String

    Public Property ClaveEmpresa As String

    Public Property Detalle As List(Of CLS_HistTrabSucursalesDETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' These four strings also back the detail row's txt288 to txt291 properties, so changing
        ''' them here without changing them there breaks the match.
        ''' </summary>
        Public Const Sucursal As String = "txt288"
        Public Const FechaIngreso As String = "fha289"
        Public Const FechaFinContrato As String = "fha290"
        Public Const TipoDeMovimiento As String = "txt291"

        ''' <summary>
        ''' Maps to "cve176", while the other history headers use "cve178" and "cve177" for their
        ''' worker keys.
        ''' </summary>
        Public Const ClaveTrabajador As String = "cve176"
        Public Const ClaveEmpresa As String = "clave_empresa"


    End Class
End Class
End Namespace
