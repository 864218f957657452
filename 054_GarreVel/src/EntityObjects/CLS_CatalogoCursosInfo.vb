' Holds one course catalog record as plain properties. The nested FieldNames class gives the
' column name each scalar property is read from or written to, so data access code can refer to
' columns through constants instead of literals.
Namespace EntityObjects

    Public Class CLS_CatalogoCursosInfo
        Public Property Id As Integer
        Public Property ClaveCurso As String
        Public Property Descripcion As String
        Public Property TipoCurso As String
        Public Property Obligatorio As String
        Public Property Puesto As String
        Public Property Requisitos As String
        Public Property ValorCurricular As String
        Public Property CupoMinimo As Double
        Public Property CupoMaximo As Double
        Public Property Objetivo As String
        Public Property Dirigidoa As String
        Public Property Temario As String
        Public Property RecursosNecesarios As Double
        Public Property Conocimientos As Double
        ''' <summary>
        ''' Detalle has no FieldNames entry, so it is not tied to a column. It has no initializer,
        ''' so it stays Nothing until code assigns a list.
        ''' </summary>
        Public Property Detalle As List(Of CLS_CatalogoCursosDETInfo)
        ''' <summary>
        ''' Each constant is paired with the property of the same name, for example ClaveCurso with
        ''' cve222 and CupoMinimo with num223.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveCurso As String = "cve222"
            Public Const Descripcion As String = "txt427"
            Public Const TipoCurso As String = "txt428"
            Public Const Obligatorio As String = "txt429"
            Public Const Puesto As String = "cve223"
            Public Const Requisitos As String = "txt430"
            Public Const ValorCurricular As String = "txt431"
            Public Const CupoMinimo As String = "num223"
            Public Const CupoMaximo As String = "num224"
            Public Const Objetivo As String = "txt432"
            Public Const Dirigidoa As String = "txt433"
            Public Const Temario As String = "txt434"
            Public Const RecursosNecesarios As String = "num241"
            Public Const Conocimientos As String = "num233"
        End Class
    End Class

End Namespace
