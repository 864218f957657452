' Supplies only column-name constants under FieldNames.Header for category rows with a key, a
' description and DIAS; no properties are declared.
Namespace EntityObjects
Public Class CLS_dbCATEGORIASNOMINA_INFO

#Region " Field Names "

  Public Class FieldNames

    Public Class Header

      Public Const Id As String = "NUM_DOC"
      Public Const CLAVE As String = "CLAVE"
      Public Const DESCRIPCION As String = "DESCRIPCION"
      Public Const DIAS As String = "DIAS"

    End Class

  End Class

#End Region

#Region " Properties "


#End Region

End Class

End Namespace
