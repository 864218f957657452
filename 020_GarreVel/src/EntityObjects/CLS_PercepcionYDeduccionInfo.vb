' Holds one record: integer key, text value and a list of detail rows; FieldNames gives column
' names for the two scalars.
Imports System.Collections.Generic
Namespace EntityObjects

    Public Class CLS_PercepcionYDeduccionInfo

        Public Property Id() As Integer

        Public Property Oculto() As String

        Public Property Detalle() As List(Of CLS_PercepcionYDeduccionDETInfo)


        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Oculto As String = "txt253"
        End Class


    End Class

End Namespace
