' Wraps ReportDocument.ExportToDisk for Excel, Word and PDF, either to a path the caller supplies
' or to a temporary file that is then opened. The three AndOpenIt methods share ExportaYAbre and
' differ only in export format and file extension.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace Common.Classes

    ''' <summary>Exportar un reporte de Crystal a Excel, Word o PDF (lo que llama el visor CR_VISOR).</summary>
    Public Class CLS_CrystalReports

        Public Shared Sub ExportReportToExcel(ByVal Reporte As ReportDocument, ByVal Archivo As String)
            Reporte.ExportToDisk(ExportFormatType.Excel, Archivo)
        End Sub

        Public Shared Sub ExportReportToWord(ByVal Reporte As ReportDocument, ByVal Archivo As String)
            Reporte.ExportToDisk(ExportFormatType.WordForWindows, Archivo)
        End Sub

        Public Shared Sub ExportReportToPdf(ByVal Reporte As ReportDocument, ByVal Archivo As String)
            Reporte.ExportToDisk(ExportFormatType.PortableDocFormat, Archivo)
        End Sub

        Public Shared Sub ExportReportToExcelAndOpenIt(ByVal Reporte As ReportDocument)
            ExportaYAbre(Reporte, ExportFormatType.Excel, ".xls")
        End Sub

        Public Shared Sub ExportReportToWordAndOpenIt(ByVal Reporte As ReportDocument)
            ExportaYAbre(Reporte, ExportFormatType.WordForWindows, ".doc")
        End Sub

        Public Shared Sub ExportReportToPdfAndOpenIt(ByVal Reporte As ReportDocument)
            ExportaYAbre(Reporte, ExportFormatType.PortableDocFormat, ".pdf")
        End Sub

        ''' <summary>Exporta a un archivo temporal y lo abre con el programa asociado.</summary>
        Private Shared Sub ExportaYAbre(ByVal Reporte As ReportDocument, ByVal Formato As ExportFormatType, ByVal Extension As String)
            ' The file goes to the user's temp folder and is named Reporte_ plus the current time
            ' to the second in yyyyMMdd_HHmmss form, followed by the extension.
            Dim Archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), "Reporte_" & Now.ToString("yyyyMMdd_HHmmss") & Extension)
            Reporte.ExportToDisk(Formato, Archivo)
            ' UseShellExecute makes the shell open the file with the program registered for its
            ' extension instead of trying to run the file itself.
            Process.Start(New ProcessStartInfo(Archivo) With {.UseShellExecute = True})
        End Sub

    End Class

End Namespace
