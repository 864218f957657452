' Holds seven string constants in the FieldNames.Header layout, with no instance members of its
' own.
Namespace EntityObjects
Public Class CLS_OtrosPagos_INFO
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
            ''' Id gives "NUM_DOC". Clave, Concepto and Importe carry the same text as the
            ''' like-named constants in CLS_DeduccionesNomina_INFO.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const IdComplementoNomina As String = "IdComplementoNomina"
            Public Const TipoOtroPago As String = "TipoOtroPago"
            Public Const Clave As String = "Clave"
            Public Const Concepto As String = "Concepto"
            Public Const Importe As String = "Importe"
            Public Const SubsidioCausado As String = "SubsidioCausado"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
