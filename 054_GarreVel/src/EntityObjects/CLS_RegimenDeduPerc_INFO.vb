' Holds only column texts, in FieldNames.Header, for rows that pair a concept key with its Tipo,
' Regimen and Descripcion, keyed by "NUM_DOC". No data fields exist.
Namespace EntityObjects
Public Class CLS_RegimenDeduPerc_INFO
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
End Class
End Namespace
