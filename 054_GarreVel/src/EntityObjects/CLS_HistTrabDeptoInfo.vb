' History header whose scalar properties map through FieldNames, plus a Detalle list of
' CLS_HistTrabDeptoDETInfo rows that has no field name and stays Nothing until assigned.
Namespace EntityObjects
Public Class CLS_HistTrabDeptoInfo
    Public Property Id As Integer
    Public Property ClaveDepto As String
    Public Property FechaIngreso As Date
    Public Property FechaFinContrato As Date
    Public Property Movimiento As String
    Public Property ClaveDeTrabajador As String
    Public Property ClaveEmpresa As String

    Public Property Detalle As List(Of CLS_HistTrabDeptoDETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveDepto As String = "txt297"
        Public Const FechaIngreso As String = "fha298"
        Public Const FechaFinContrato As String = "fha299"
        Public Const Movimiento As String = "txt300"
        Public Const ClaveDeTrabajador As String = "cve178"
        ''' <summary>
        ''' Maps to the unprefixed "clave_empresa", the same string that the CLS_HistTrabPuestosInfo
        ''' and CLS_HistTrabSucursalesInfo headers use.
        ''' </summary>
        Public Const ClaveEmpresa As String = "clave_empresa"
    End Class
End Class
End Namespace
