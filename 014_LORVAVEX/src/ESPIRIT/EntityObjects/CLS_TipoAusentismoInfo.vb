' Holds a plain record of ten auto-properties, and the nested FieldNames class gives one
' column-name constant per property under the same name, so mapping code can pair each property
' with its column.
Namespace ESPIRIT.EntityObjects
Public Class CLS_TipoAusentismoInfo
    Property Id As Integer
    Property Descripcion As String
    Property Clave As String
    Property Goce As String
    Property Tiempo As String
    Property ModificaSupReloj As String
    Property ClaveEmpresa As String
    Property RubroEst As Integer
    Property AplicaVariable As String
    Property AplicaPTU As String

    Public Class FieldNames
        ''' <summary>
        ''' Column names do not follow property names: Id maps to Num_Doc, and other fields map to
        ''' short codes such as txt14 or cve18.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt14"
        Public Const Clave As String = "cve18"
        Public Const Goce As String = "cve19"
        Public Const Tiempo As String = "cve20"
        Public Const ModificaSupReloj As String = "cve21"
        Public Const ClaveEmpresa As String = "cve_empresa"
        Public Const RubroEst As String = "rubroest"
        Public Const AplicaVariable As String = "APLICA_VARIABLE"
        Public Const AplicaPTU As String = "APLICA_PTU"
    End Class
End Class
End Namespace
