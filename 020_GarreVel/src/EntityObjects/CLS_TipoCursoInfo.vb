' Holds one record with an integer Id, a description and a key; FieldNames pairs each property
' with a same-named string constant.
Namespace EntityObjects
	Public Class CLS_TipoCursoInfo

#Region "Propiedades"

		Public Property Id As Integer

        Public Property Descripcion As String

        ''' <summary>
        ''' Declared in lowercase, but Visual Basic names ignore case, so callers may write it as
        ''' Clave.
        ''' </summary>
        Public Property clave As String

#End Region

        Public Class FieldNames

			Public Const Id As String = "num_doc"
			Public Const Descripcion As String = "txt37"
			Public Const clave As String = "cve49"

        End Class

	End Class
End Namespace
