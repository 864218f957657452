' Holds one record with an integer Id, text description and key, and a Double subsidy; FieldNames
' gives each property a same-named string constant.
Namespace EntityObjects
	Public Class CLS_TablasImpuestosInfo
#Region "Propiedades"

		Public Property Id As Integer

		Public Property Descripcion As String

		Public Property Clave As String

		Public Property Subsidio As Double

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Descripcion As String = "txt171"
			Public Const Clave As String = "cve135"
			Public Const Subsidio As String = "num87"
		End Class

	End Class
End Namespace
