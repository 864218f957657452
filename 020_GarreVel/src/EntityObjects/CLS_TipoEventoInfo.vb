' Holds one record with an integer Id, a description and a key; FieldNames pairs each property
' with a same-named string constant.
Namespace EntityObjects
	Public Class CLS_TipoEventoInfo

#Region "Propiedades"

        Public Property Id As Integer

        Public Property Descripcion As String

        Public Property Clave As String

#End Region

        Public Class FieldNames

			''' <summary>
			''' Here the Id constant is written in lowercase as num_doc.
			''' </summary>
			Public Const Id As String = "num_doc"
			Public Const Descripcion As String = "txt33"
			Public Const Clave As String = "cve43"

        End Class

	End Class
End Namespace
