Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
''' <summary>
''' La importación por lotes de ImportacionM (042): Segmentar reparte los XML de la carpeta de entrada en carpetas de
''' hasta 2000 archivos bajo OutputPath\KeyDirectory, e InitImport importa cada carpeta con este ImportXMl. Es el
''' ImportXMl() de la clase con la carpeta del lote en lugar de ConfigNorberiaInfo.InputPath.
''' </summary>
Partial Public Class CLS_ImportNomiva_BAL

    Public Sub ImportXMl(ByVal DirectoryPath As String, ByVal KeyDirectory As String)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Consultando Recibos.",
                                                                    .MssgDet = String.Format("Lote {0}: este proceso puede demorar varios minutos ...", KeyDirectory)})
            ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig
            Dim xmlFiles As FileInfo() = New DirectoryInfo(DirectoryPath).GetFiles("*.xml", SearchOption.AllDirectories)
            Dim dtXmlFiles As New DataTable()
            dtXmlFiles.Columns.Add("NAME")
            dtXmlFiles.Columns.Add("XML")
            dtXmlFiles.Columns.Add("FULLNAME")
            dtXmlFiles.Columns.Add("CANCELADO")
            dtXmlFiles.Columns.Add("FECHACANCELADO")
            For Each Archivo As FileInfo In xmlFiles
                Dim row As DataRow = dtXmlFiles.NewRow
                row("XML") = CLS_ImportCFDBAL.ReadTextFile(Archivo.FullName, Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                row("FULLNAME") = Archivo.FullName
                row("NAME") = Archivo.Name
                row("CANCELADO") = 0
                row("FECHACANCELADO") = String.Empty
                dtXmlFiles.Rows.Add(row)
            Next
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE"})
            GetRecibos(dtXmlFiles)
        Catch ex As Exception
            If ConfigNorberiaInfo IsNot Nothing AndAlso ConfigNorberiaInfo.ProcessAutomatic Then
                Throw New Exception($"ImportXMl:{ex.Message}")
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            End If
        End Try
    End Sub

End Class
End Namespace
