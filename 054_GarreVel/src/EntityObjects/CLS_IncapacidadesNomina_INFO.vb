' Holds five string constants in the FieldNames.Header layout, where Id gives "NUM_DOC" and the
' rest equal their names. IdComplementoNomina also appears in CLS_DeduccionesNomina_INFO,
' CLS_OtrosPagos_INFO and CLS_PercepcionesNomina_INFO.
Namespace EntityObjects
Public Class CLS_IncapacidadesNomina_INFO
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
            Public Const Id As String = "NUM_DOC"
            Public Const IdComplementoNomina As String = "IdComplementoNomina"
            Public Const TipoIncapacidad As String = "TipoIncapacidad"
            Public Const DiasIncapacidad As String = "DiasIncapacidad"
            Public Const ImporteMonetario As String = "ImporteMonetario"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
