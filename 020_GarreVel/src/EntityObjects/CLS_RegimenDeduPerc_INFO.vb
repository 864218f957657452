' Supplies only column-name constants under FieldNames.Header for rows describing a concept with
' its key, type, regime and description; no properties are declared.
Namespace EntityObjects
Public Class CLS_RegimenDeduPerc_INFO

#Region " Field Names "

  Public Class FieldNames

    Public Class Header

      Public Const Id As String = "NUM_DOC"
      Public Const Clave As String = "Clave"
      Public Const Concepto As String = "Concepto"
      Public Const Tipo As String = "Tipo"
      Public Const Regimen As String = "Regimen"
      Public Const Descripcion As String = "Descripcion"

    End Class

  End Class

#End Region

#Region " Properties "


#End Region

End Class
End Namespace
