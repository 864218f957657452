Namespace EntityObjects

    ''' <summary>Un reporte o consulta guardado (dbCONF_REPORTES).</summary>
    Public Class CLS_ReportInfo

        Public Enum eReportType
            Report = 0
            Administrador = 1
            StoredProcedure = 2
            ''' <summary>El mismo tipo con el nombre que le dan los instaladores de los satélites.</summary>
            StoreProcedure = 2
            Query = 3
            Excel = 4
 CristalRPT = 5
        End Enum

        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property ReportType As eReportType = eReportType.Report
        Public Property SQLStatement As String = ""
        Public Property StoredProcedure As String = ""
        ''' <summary>El verificador de estructuras (CHK) puede reescribir el reporte (un reporte nuevo, sí).</summary>
        Public Property ActualizarPorChk As Boolean = True

    End Class

    ''' <summary>Una pregunta (parámetro) que el reporte pide antes de correr.</summary>
    Public Class CLS_ReportQuestionInfo
        Public Property Id As Integer
        Public Property ReportId As Integer
        Public Property FilterName As String = ""
        Public Property FilterPrompt As String = ""
        Public Property FieldType As String = ""
        Public Property CompareOperator As String = "="
        Public Property DefaultValue As String = ""
        Public Property Obligatorio As Boolean
        Public Property HelpId As Integer
    End Class

End Namespace
