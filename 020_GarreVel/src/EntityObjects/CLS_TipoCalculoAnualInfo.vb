' Holds one record with an integer Id and a text TipoAjuste; FieldNames pairs each property with a
' same-named string constant.
Namespace EntityObjects
	Public Class CLS_TipoCalculoAnualInfo
#Region "Propiedades"

		Public Property Id As Integer

		Public Property TipoAjuste As String

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const TipoAjuste As String = "txt76"

		End Class

	End Class
End Namespace
