' Holds one header record together with its detail rows, kept in Detalle as
' CLS_TiposintegracionDETInfo objects. FieldNames maps only the header's own properties and has no
' entry for Detalle.
Namespace EntityObjects
Public Class CLS_TiposintegracionInfo
    Public Property Id As Integer
    Public Property Descripción As String
    Public Property Clave As String
    Public Property Tipo As String
    Public Property CuotaFija As Integer
    Public Property claveempresa As String
    Public Property refunica As Integer
    Public Property INTEGRA As String
    ''' <summary>
    ''' The New initializer gives every instance its own empty list, so rows can be added without
    ''' first assigning Detalle.
    ''' </summary>
    Public Property Detalle As New List(Of CLS_TiposintegracionDETInfo)
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripción As String = "txt4"
        Public Const Clave As String = "cve6"
        Public Const Tipo As String = "cve7"
        Public Const CuotaFija As String = "num1"
        Public Const claveempresa As String = "clave_empresa"
        Public Const refunica As String = "refunica"
        Public Const INTEGRA As String = "INTEGRA"

    End Class
End Class
End Namespace
