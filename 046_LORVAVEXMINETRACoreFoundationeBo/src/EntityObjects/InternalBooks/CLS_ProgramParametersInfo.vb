Namespace EntityObjects.InternalBooks

    ''' <summary>
    ''' Un parámetro de un procedimiento guardado (dbPROGRAM_PARAMETERS): nombre (@X), tipo de campo
    ''' (TEXTO, NUMERO, FECHA), dirección (Type: ENTRADA / SALIDA), valor por omisión y reglas de captura.
    ''' </summary>
    Public Class CLS_ProgramParametersInfo

        Public Property Id As Integer
        Public Property ProcedureId As Integer
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property FieldType As String = ""
        Public Property Comparator As String = ""
        Public Property DefaultValue As String = ""
        Public Property Type As String = ""
        Public Property EnvironmentVariable As Integer
        Public Property Mandatory As Boolean
        Public Property Read_Only As Boolean

    End Class

End Namespace
