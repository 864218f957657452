' Holds one record with an integer Id and two text fields; FieldNames gives each property a string
' constant of the same name.
Namespace EntityObjects
	Public Class CLS_TalentosInfo

#Region "Propiedades"

		Public Property Id As Integer

		Public Property Talentos As String

		Public Property Describe As String

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Talentos As String = "cve258"
			Public Const Describe As String = "txt506"

		End Class

	End Class
End Namespace
