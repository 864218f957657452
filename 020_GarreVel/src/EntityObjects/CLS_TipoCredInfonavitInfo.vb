' Holds one Infonavit credit-type record, with FieldNames mapping each property to the field name
' it is stored under.
Namespace EntityObjects
	Public Class CLS_TipoCredInfonavitInfo
#Region "Propiedades"

		Public Property Id As Integer

		Public Property Descripcion As String

		''' <summary>
		''' String key: compared as text, "1" and "01" differ.
		''' </summary>
		Public Property ClaveTipoCredito As String

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Descripcion As String = "txt119"
			''' <summary>
			''' These names are plain constants, and nothing in this class reads them.
			''' </summary>
			Public Const ClaveTipoCredito As String = "cve191"

		End Class

	End Class
End Namespace
