' Holds one record with an integer Id, a key and a description; FieldNames pairs each property
' with a same-named string constant.
Namespace EntityObjects
	Public Class CLS_TipoDocumentoInfo
#Region "Propiedades"

		Public Property Id As Integer

		Public Property Clave As String

		Public Property Descripcion As String

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Clave As String = "cve217"
			Public Const Descripcion As String = "txt403"

		End Class

	End Class
End Namespace
