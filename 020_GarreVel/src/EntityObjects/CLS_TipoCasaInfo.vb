' Holds one record with an integer Id and a text TipodeCasa; FieldNames pairs each with a string
' constant.
Namespace EntityObjects
	Public Class CLS_TipoCasaInfo
#Region "Propiedades"

		Public Property Id As Integer

		Public Property TipodeCasa As String

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const TipodeCasa As String = "txt375"
		End Class

	End Class
End Namespace
