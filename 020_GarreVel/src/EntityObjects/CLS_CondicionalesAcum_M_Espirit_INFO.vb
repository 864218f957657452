' Pairs one condition string with an Id, and FieldNames gives the column text for each of the two
' properties.
Namespace EntityObjects
Public Class CLS_CondicionalesAcum_M_Espirit_INFO
#Region " Field Names "

  Public Class FieldNames
    Public Const Id As String = "Num_Doc"
    Public Const Condicional As String = "Condicional"
  End Class

#End Region

  Public Property Id As Integer
  Public Property Condicional As String

End Class

End Namespace
