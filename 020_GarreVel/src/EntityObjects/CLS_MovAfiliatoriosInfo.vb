' Header record for CLS_MovAfiliatoriosInfo: worker key, Nombre, both surnames and company key.
' Its detail rows are CLS_MovAfiliatoriosDETInfo items in Detalle.
Namespace EntityObjects
Public Class CLS_MovAfiliatoriosInfo
    Public Property Id As Integer
    Public Property Nombre As String
    Public Property ClaveTrabajador As String
    Public Property ApellidoPaterno As String
    Public Property ApellidoMaterno As String
    Public Property ClaveEmpresa As String
    ''' <summary>
    ''' Detalle has no initializer, so it is Nothing until a list is assigned, and FieldNames has no
    ''' constant for it.
    ''' </summary>
    Public Property Detalle As List(Of CLS_MovAfiliatoriosDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Nombre As String = "txt170"
        Public Const ClaveTrabajador As String = "cve139"
        Public Const ApellidoPaterno As String = "txt230"
        Public Const ApellidoMaterno As String = "txt231"
        Public Const ClaveEmpresa As String = "clave_empresa"
    End Class
End Class
End Namespace
