' Record for one absence type: description, key, company key and several settings, with FieldNames
' holding each property's stored field.
Namespace EntityObjects
Public Class CLS_TipoAusentismoInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt14"
        Public Const Clave As String = "cve18"
        Public Const Goce As String = "cve19"
        Public Const Tiempo As String = "cve20"
        Public Const ModificaSupReloj As String = "cve21"
        ''' <summary>
        ''' Field names here follow no single pattern, so copy each constant exactly rather than
        ''' deriving it from the others.
        ''' </summary>
        Public Const ClaveEmpresa As String = "cve_empresa"
        Public Const RubroEst As String = "rubroest"
        Public Const AplicaVariable As String = "APLICA_VARIABLE"
        Public Const AplicaPTU As String = "APLICA_PTU"
    End Class

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Goce As String
    Public Property Tiempo As String
    Public Property ModificaSupReloj As String
    Public Property ClaveEmpresa As String
    ''' <summary>
    ''' Unlike the other settings, RubroEst is typed Integer; Goce, Tiempo, ModificaSupReloj and the
    ''' two Aplica values are String.
    ''' </summary>
    Public Property RubroEst As Integer
    Public Property AplicaVariable As String
    Public Property AplicaPTU As String

End Class
End Namespace
