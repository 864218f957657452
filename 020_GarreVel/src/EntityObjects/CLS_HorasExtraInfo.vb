' Heads an overtime document for one employee, period and company, and holds its overtime lines in
' Detalle.
Namespace EntityObjects
    Public Class CLS_HorasExtraInfo
        Public Property Id As Integer
        Public Property ClaveEmpleado As String
        Public Property Periodo As String
        Public Property ClaveEmpresa As String
        ''' <summary>
        ''' Holds the CLS_HorasExtraDETInfo lines and is Nothing until assigned.
        ''' </summary>
        Public Property Detalle As List(Of CLS_HorasExtraDETInfo)

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveEmpleado As String = "cve312"
            Public Const Periodo As String = "cve313"
            Public Const ClaveEmpresa As String = "clave_empresa"
        End Class
    End Class
End Namespace
