' Supplies eight string constants in the FieldNames.Header layout, with no instance members.
' IdComplementoNomina and the two totals sit in one flat list beside the per-item fields Clave,
' Concepto and Importe.
Namespace EntityObjects
Public Class CLS_DeduccionesNomina_INFO
#Region "Variables"
#End Region

#Region "Propiedades"
#End Region

#Region "Propiedades sólo lectura"
#End Region

#Region "Metodos"
#End Region

#Region "FieldNames"
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            ''' <summary>
            ''' Id gives "NUM_DOC"; the other seven constants each carry text equal to their own
            ''' name.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const IdComplementoNomina As String = "IdComplementoNomina"
            Public Const TotalImpuestosRetenidos As String = "TotalImpuestosRetenidos"
            Public Const TotalOtrasDeducciones As String = "TotalOtrasDeducciones"
            Public Const TipoDeduccion As String = "TipoDeduccion"
            Public Const Clave As String = "Clave"
            Public Const Concepto As String = "Concepto"
            Public Const Importe As String = "Importe"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
