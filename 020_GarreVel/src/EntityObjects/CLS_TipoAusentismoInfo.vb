' Holds one record with an integer Id and an integer RubroEst, and eight text fields; FieldNames
' pairs each property with a same-named string constant.
Namespace EntityObjects
	Public Class CLS_TipoAusentismoInfo
#Region "Propiedades"

		Public Property Id As Integer

		Public Property Descripcion As String

		Public Property Clave As String

		Public Property Goce As String

		Public Property Tiempo As String

		Public Property ModificaSupReloj As String

		Public Property ClaveEmpresa As String

		''' <summary>
		''' RubroEst is the only property besides Id typed Integer; the rest are strings, so flag
		''' values arrive as text.
		''' </summary>
		Public Property RubroEst As Integer

        Public Property AplicaVariable As String

		Public Property AplicaPTU As String

#End Region

		''' <summary>
		''' The first six constants follow one coded naming style and the last four another, so each
		''' value must be kept exactly as written.
		''' </summary>
		Public Class FieldNames

			Public Const Id As String = "Num_Doc"
			Public Const Descripcion As String = "txt14"
			Public Const Clave As String = "cve18"
			Public Const Goce As String = "cve19"
			Public Const Tiempo As String = "cve20"
			Public Const ModificaSupReloj As String = "cve21"
			Public Const ClaveEmpresa As String = "cve_empresa"
			Public Const RubroEst As String = "rubroest"
            Public Const AplicaVariable As String = "APLICA_VARIABLE"
            Public Const AplicaPTU As String = "APLICA_PTU"
        End Class

	End Class
End Namespace
