' Holds one record with an integer Id, a text description and a key; FieldNames pairs each
' property with a same-named string constant of fixed value.
Namespace EntityObjects
	Public Class CLS_TipoMovimientoInfo

#Region "Propiedades"

        Public Property Id As Integer

        Public Property Descripcion As String

        Public Property Clave As String

#End Region

        Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Descripcion As String = "txt167"
			Public Const Clave As String = "cve131"

        End Class

	End Class
End Namespace
