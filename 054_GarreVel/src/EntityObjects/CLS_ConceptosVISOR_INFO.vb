' Gives only column texts for a concept viewer, in the nested FieldNames.Header class. The class
' has no fields, properties or methods.
Namespace EntityObjects
Public Class CLS_ConceptosVISOR_INFO
    Public Class FieldNames

        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const Concepto As String = "Concepto"
            ''' <summary>
            ''' Branch and Import hold texts unlike their constant names, "Dependecia" and
            ''' "Importe", so lookups must use the constant. "Dependecia" is not the same string as
            ''' the "Dependencia" column in CLS_VISORSATNOMINA_INFO.
            ''' </summary>
            Public Const Branch As String = "Dependecia"
            Public Const RFCEmpresa As String = "RFC"
            Public Const Bitacora As String = "Bitacora"
            Public Const Periodo As String = "Periodo"
            Public Const Clase As String = "Clase"
            Public Const Condicion As String = "Condicion"
            Public Const Tipo As String = "Tipo"
            Public Const Import As String = "Importe"
            Public Const Base As String = "Base"
            Public Const TipoRegimen As String = "TipoRegimen"
            Public Const Clave As String = "Clave"
        End Class
    End Class
End Class
End Namespace
