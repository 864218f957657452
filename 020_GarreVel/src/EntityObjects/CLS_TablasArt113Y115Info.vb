' Holds one record with an integer Id, text description and key, a Double subsidy and a list of
' detail items; FieldNames pairs each scalar property with a string constant.
Namespace EntityObjects
	Public Class CLS_TablasArt113Y115Info
#Region "Propiedades"

        Public Property Id As Integer

		Public Property Descripcion As String

		Public Property Clave As String

		Public Property Subsidio As Double

        ''' <summary>
        ''' Has no initializer and no FieldNames constant, so it stays Nothing until a caller
        ''' assigns a list.
        ''' </summary>
        Public Property Detalle As List(Of CLS_TablasArt113Y115DETInfo)

#End Region

		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Descripcion As String = "txt67"
			Public Const Clave As String = "cve74"
			Public Const Subsidio As String = "num50"
		End Class

	End Class
End Namespace
