' Holds one record with an integer Id and five string properties, each matched by identifier to a
' key constant in FieldNames.
Namespace EntityObjects
    Public Class CLS_RutaArchivosInfo
        Public Property Id As Integer
        Public Property RutadeDatos As String
        Public Property RutadeRespaldos As String
        Public Property RutadeFotografias As String
        Public Property RutadeReportes As String
        Public Property SalidaReportes As String
        Public Class FieldNames
            ''' <summary>
            ''' Id shares the Num_Doc key used by several of these records, and the string keys run
            ''' txt220 through txt224 in property order.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const RutadeDatos As String = "txt220"
            Public Const RutadeRespaldos As String = "txt221"
            Public Const RutadeFotografias As String = "txt222"
            Public Const RutadeReportes As String = "txt223"
            Public Const SalidaReportes As String = "txt224"
        End Class
    End Class
End Namespace
