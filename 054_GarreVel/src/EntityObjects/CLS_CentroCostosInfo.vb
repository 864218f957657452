' Holds one record with an Id and six other properties. FieldNames gives each property its column
' name through a constant of the same name.
Namespace EntityObjects

    Public Class CLS_CentroCostosInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String
        Public Property Cuenta As String
        Public Property clave_empresa As String
        Public Property refunica As Integer
        Public Property CVE_FIDEICOMISO As String
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt1"
            Public Const Clave As String = "cve1"
            Public Const Cuenta As String = "cve2"
            ''' <summary>
            ''' These last three constants equal their property names, while the first four use
            ''' different column names, including lowercase num_doc for Id.
            ''' </summary>
            Public Const clave_empresa As String = "clave_empresa"
            Public Const refunica As String = "refunica"
            Public Const CVE_FIDEICOMISO As String = "CVE_FIDEICOMISO"

        End Class
    End Class

End Namespace
