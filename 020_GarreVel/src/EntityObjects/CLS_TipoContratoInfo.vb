' Holds one contract-type record, with FieldNames mapping each property to the field name it is
' stored under.
Namespace EntityObjects
    Public Class CLS_TipoContratoInfo
#Region "Propiedades"

        Public Property Id As Integer

		Public Property Contrato As String

		''' <summary>
		''' Text, so "01" and "1" stay distinct keys.
		''' </summary>
		Public Property ClaveContrato As String

#End Region

        Public Class FieldNames

			''' <summary>
			''' Same field name as the Id in the credit-type class.
			''' </summary>
			Public Const Id As String = "Num_Doc"
			Public Const Contrato As String = "txt120"
            Public Const ClaveContrato As String = "cve202"
        End Class

	End Class
End Namespace
