' Business logic for payroll receipt vouchers. It rebuilds and saves the original string of stored
' CFD XML, exports receipts to PDF through the Crystal Reports template registered as
' "ReciboNomina", and relates SAT concepts to payroll concepts for review. Other methods pass
' data-access queries straight through. Progress and failures go to a background-task callback as
' events tagged by StepCustom. Batch exports group rows by distinct ComprobanteBookId. For each
' voucher a QR code is built and inserted before rendering, and the group's QR codes are deleted
' once every PDF in the group has been exported. Working files live under an eFactTMP folder, and
' the report template is loaded once per batch and reused for every receipt.
Imports System.Data
Imports LORVAVEX.MINETRA.Satelites.Facturak


Namespace BusinessLayer
Public Class CLS_ComprobanteRecibo_BAL

    ''' <summary>
    ''' Created with the object and shared by every method that queries receipts, concepts, years or
    ''' employee numbers.
    ''' </summary>
    Private ComprobanteReciboDAL As DataLayer.CLS_ComprobanteRecibo_DAL = New DataLayer.CLS_ComprobanteRecibo_DAL
    ''' <summary>
    ''' Must be assigned before calling ReloadedDataXML, GetRecibosLote, GetConsultas or ExportPDF2.
    ''' If it is Nothing, the catch handlers also call FireEvent, so the resulting exception escapes
    ''' instead of being reported. GetRecibosLotes takes its own callback instead.
    ''' </summary>
    Public CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack

    ''' <summary>
    ''' Each row needs UUID, ComprobanteId and ComprobanteBookId columns. Per row, the stored
    ''' voucher is loaded, its XML is written to a temp file, ImportCFDBAL derives the original
    ''' string from that file, and the voucher is saved with it. Exceptions are not rethrown: the
    ''' first failing row stops the loop and an ERROR event is fired.
    ''' </summary>
    Public Sub ReloadedDataXML(ByVal Recibos As DataTable)
        Try
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "TOTALRECIBOS", .IntValue = Recibos.Rows.Count})
            Dim bal As New Facturak.BusinessLayer.CLS_ComprobanteBAL
            Dim ImportCFDBAL As New Facturak.BusinessLayer.Interfaces.CLS_ImportCFDBAL
            ' Based on the process working directory, unlike the export methods, which use the
            ' application base directory. The folder is not created here, so it must already exist
            ' or doc.Save throws and the run ends with ERROR.
            Dim PathTMP As String = IO.Path.Combine(Environment.CurrentDirectory, "eFactTMP")
            Dim FileName As String = ""
            ' The trailing backslash lets file names be appended by plain concatenation.
            PathTMP &= "\"
            Dim PathXML As String = String.Empty
            Dim i As Integer = 1
            For Each Row As DataRow In Recibos.Rows

                Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROCESS", .MssgDet = Row("UUID").ToString(), .IntValue = i})
                ' The book id goes through Convert.ToInt32 and then back to text. A DBNull or
                ' non-numeric value throws and ends the whole run.
                Dim CfdInfo = bal.GetComprobanteByBookIdNum_Doc(Row("ComprobanteId").ToString, CStr(Convert.ToInt32(Row.Item("ComprobanteBookId"))))
                Dim doc As New Xml.XmlDocument
                doc.LoadXml(CfdInfo.CFDXML)
                ' Example: UUID "U1", book 3, voucher 15 gives "U1_3_15.xml". Distinct rows
                ' therefore map to distinct temp files.
                FileName = String.Format("{0}_{1}_{2}.xml", Row("UUID").ToString, Row("ComprobanteBookId").ToString, Row("ComprobanteId").ToString)
                PathXML = PathTMP & FileName
                doc.Save(PathXML)
                Dim rnd As New Random
                Dim random_sufix As Integer = rnd.Next(1, 999)
                ' Key = UUID + 14-digit timestamp + a random suffix from 1 to 998. For UUID "U1"
                ' and suffix 57 it reads "U1", then the timestamp digits, then "57". The same key
                ' names the two temp files deleted after the save.
                Dim Guid As String = String.Format("{0}{1}", Format(Now, "yyyyMMddHHmmss"), random_sufix)
                Guid = Row("UUID").ToString & Guid
                CfdInfo.OriginalString = ImportCFDBAL.GetOriginalString(PathXML, Guid)
                ' OriginalString must be assigned before Save so the stored voucher carries the
                ' recalculated value.
                bal.Save(CfdInfo, Date.MinValue)
                ' Cleanup runs only after a successful save; if an earlier step in the row throws,
                ' that row's temp files stay on disk.
                IO.File.Delete(PathXML)
                IO.File.Delete(String.Format("{0}cadoriginal{1}.txt", PathTMP, Guid))
                IO.File.Delete(String.Format("{0}cadena{1}.xslt", PathTMP, Guid))
            Next
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "FIND", .MssgDet = "Proceso terminado."})
        Catch ex As Exception
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Splits the rows into groups by ComprobanteBookId and asks the DAL for each group's receipts.
    ''' Each receipt row is mapped to a CLS_ComprobanteInfo, and each group is exported through
    ''' ExportPDF2 before a FIN event carries Path. Returns every mapped voucher from all groups.
    ''' Any failure is rethrown as a new Exception carrying only the message.
    ''' </summary>
    Public Function GetRecibosLote(ByVal Recibos As DataTable, ByVal Path As String) As List(Of CLS_ComprobanteInfo)
        Try
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = "Exportación de Recibos PDF", .MssgDet = "Verificando parametros de consulta..."})
            Dim ComprobanteDAO As New CLS_ComprobanteDAO
            Dim Comprobantes As New List(Of CLS_ComprobanteInfo)
            Dim tmp As DataTable = New DataTable
            ' ToTable with distinct=True keeps one row per book id. Rows with books 5, 5 and 7
            ' give two groups (5 and 7), so GRUPOS is 2.
            tmp = Recibos.DefaultView.ToTable(True, "ComprobanteBookId")
            Dim Params As New Hashtable
            Params.Add("TotalRegistros", Recibos.Rows.Count)
            Params.Add("GRUPOS", tmp.Rows.Count)
            Params.Add("Path", Path)
            ' Record is the running receipt counter. ExportPDF2 advances it per voucher and writes
            ' it back, so numbering continues across groups instead of restarting at 1.
            Params.Add("Record", 1)
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = "Exportación de Recibos PDF", .MssgDet = "Armando Lotes de impresión"})
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "TOTALRECIBOS", .IntValue = Recibos.Rows.Count})
            For Each row As DataRow In tmp.Rows
                ' The book id is placed unquoted in the filter, so the column is compared as a
                ' number; a non-numeric id makes Select throw.
                Dim Rows As DataRow() = Recibos.Select(String.Format("ComprobanteBookId = {0}", row("ComprobanteBookId").ToString()))
                Dim DT As DataTable = ComprobanteReciboDAL.GetRecibos(Rows, row("ComprobanteBookId"))
                Dim Grupo As New List(Of CLS_ComprobanteInfo)
                For Each Recibo As DataRow In DT.Rows
                    Grupo.Add(ComprobanteDAO.GetComprobante(Recibo))
                Next
                Comprobantes.AddRange(Grupo)
                ' The same Hashtable is reused, so this key is overwritten for each group before
                ' ExportPDF2 reads it.
                Params("Comprobantes") = Grupo
                ' ExportPDF2 reports its own errors through the callback and does not rethrow. A
                ' failed group therefore does not stop the loop, and FIN is still fired for it.
                ExportPDF2(Params)
                Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "FIN", .MssgDet = Path})
            Next
            Return Comprobantes
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads SAT concepts and payroll concepts for a period and joins them in a DataSet with a
    ''' relation, SAT as parent and NOMINA as child. Only the SAT table is sent out in the LOADDATA
    ''' event; its rows reach their payroll counterparts through the relation.
    ''' </summary>
    Public Sub GetConsultas(ByVal Periodo As Integer, ByVal Detallado As Boolean)
        Try
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "INIT", .MssgDet = "Verficando conceptos", .MssgGral = "Verficando conceptos"})
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGER", .MssgDet = "Consultado conceptos SAT", .MssgGral = "Verficando conceptos"})
            Dim dtSat As DataTable = ComprobanteReciboDAL.ConceptosSAT(Periodo, Detallado)
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGER", .MssgDet = "Consultado conceptos Nomina", .MssgGral = "Verficando conceptos"})
            Dim dtNomina As DataTable = ComprobanteReciboDAL.ConceptosNomina(Periodo, Detallado)
            ' Names must be set before the tables are added, because the column lookups and
            ' relation below find the tables by these names.
            dtSat.TableName = "SAT"
            dtNomina.TableName = "NOMINA"

            Dim ds As New DataSet
            ds.Tables.Add(dtSat)
            ds.Tables.Add(dtNomina)
            Dim parentCols As DataColumn()
            Dim childCols As DataColumn()
            ' Detailed mode matches on four columns (employee, concept type, month, TIPO); summary
            ' mode only on concept type and TIPO. Both tables must have these columns, otherwise
            ' Relations.Add throws and an ERROR event is fired.
            If Detallado Then
                parentCols = New DataColumn() {ds.Tables("SAT").Columns("NumEmpleado"),
                ds.Tables("SAT").Columns("TipoPercepcion_Deduccion"),
                ds.Tables("SAT").Columns("MES"),
                ds.Tables("SAT").Columns("TIPO")}
                childCols = New DataColumn() {ds.Tables("NOMINA").Columns("NumEmpleado"),
                ds.Tables("NOMINA").Columns("TipoPercepcion_Deduccion"),
                ds.Tables("NOMINA").Columns("MES"),
                ds.Tables("NOMINA").Columns("TIPO")}
            Else
                parentCols = New DataColumn() {ds.Tables("SAT").Columns("TipoPercepcion_Deduccion"),
                ds.Tables("SAT").Columns("TIPO")}
                childCols = New DataColumn() {ds.Tables("NOMINA").Columns("TipoPercepcion_Deduccion"),
                ds.Tables("NOMINA").Columns("TIPO")}
            End If
            ' createConstraints is False, so no unique key is forced on the SAT columns and
            ' payroll rows without a SAT match are still accepted.
            ds.Relations.Add("Desglose Conceptos SAT", parentCols, childCols, False)

            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGER", .MssgDet = "Relacion conceptos", .MssgGral = "Verficando conceptos"})
            ' BoolValue tells the receiver which key layout the relation uses.
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "LOADDATA", .Obj = ds.Tables(0), .BoolValue = Detallado})
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Expects Params to hold Record (the counter), Comprobantes (a List of CLS_ComprobanteInfo)
    ''' and Path. Path is concatenated directly, so it must end with a separator: "C:\out\" with RFC
    ''' "R1" and UUID "U1" gives "C:\out\R1_U1.pdf". Errors are reported as ERROR events and not
    ''' rethrown.
    ''' </summary>
    Public Sub ExportPDF2(ByVal Params As Hashtable)
        Try
            Dim rptBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim QrBal As New Facturak.BusinessLayer.CLS_QRCodeBAL With {
                .ConnectionString = PROCNASA.GLOBAL.Config.SystemConnectionString
            }
            Dim report As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = rptBal.GetReport("ReciboNomina")
            If IsNothing(report) Then
                Throw New Exception("No se ha encontrado el reporte.")
            Else
                ' Makes sure the eFactTMP\RPT folder exists under the base directory before
                ' GetRPTFilePath is asked for the template path under eFactTMP.
                If Not IO.Directory.Exists(String.Format("{0}\eFactTMP\RPT\", AppDomain.CurrentDomain.BaseDirectory)) Then
                    IO.Directory.CreateDirectory(String.Format("{0}\eFactTMP\RPT\", AppDomain.CurrentDomain.BaseDirectory))
                End If
                Dim fullnameRpt As String = rptBal.GetRPTFilePath(String.Format("{0}\eFactTMP\", AppDomain.CurrentDomain.BaseDirectory), report.Id)
                Dim ComprobanteIdS As String = String.Empty
                Dim FullName As String = String.Empty
                Dim i = New Hashtable
                ' Read as Object from the Hashtable, so the += 1 below is late-bound; it holds the
                ' number shown with each PROCESS event.
                Dim Control = Params("Record")
                Dim Comprobantes As List(Of CLS_ComprobanteInfo) = Params("Comprobantes")
                ' The keys are created once and only their values are replaced per voucher;
                ' @Direction stays 0 for every receipt.
                i.Add("@ComprobanteId", 0)
                i.Add("@ComprobanteBookId", 0)
                i.Add("@Direction", 0)
                ' One ReportDocument serves the whole batch. Each voucher only changes its
                ' parameters in the second GenerateRPT_ overload, and the Finally below closes it.
                Dim _rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = WinForms.eBook.CLS_Report.LoadRPT(fullnameRpt, Nothing)
                Try

                For Each Item As CLS_ComprobanteInfo In Comprobantes
                    Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROCESS", .MssgDet = Item.UUID, .IntValue = Control})
                    ComprobanteIdS = ComprobanteIdS + IIf(ComprobanteIdS.Length = 0, "", ",") & Item.Id.ToString
                    ' The QR code is inserted before the voucher is rendered and is removed only
                    ' after every voucher in the list has been exported.
                    QrBal.BuildAndInsertQRCode(Item)
                    FullName = String.Format("{0}{1}_{2}.pdf", Params("Path"), Item.EmisorRFC, Item.UUID)
                    i("@ComprobanteId") = Item.Id.ToString
                    i("@ComprobanteBookId") = Item.ComprobanteBookId.ToString
                    GenerateRPT_(FullName, i, _rpt)
                    Control += 1
                Next
                Finally
                    _rpt.Close()
                    _rpt.Dispose()
                End Try
                ' Reached only if every export succeeded. If a render throws, the outer catch
                ' reports it, Record keeps its old value, and the QR codes inserted for this batch
                ' are not deleted.
                Params("Record") = Control
                For Each item As CLS_ComprobanteInfo In Comprobantes
                    ' Any delete failure is replaced by a generic message, reported as ERROR, and
                    ' the remaining deletes are skipped.
                    Try
                        QrBal.DeleteQRCode(item)
                    Catch ex As Exception
                        Throw New Exception("Error al Eliminar")
                    End Try
                Next
            End If
        Catch ex As Exception
            Me.CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Loads the template with the given parameters and the system connection string on each call,
    ''' then exports a single PDF to Path + FullName. The document is closed and disposed here, and
    ''' errors are rethrown with only their message.
    ''' </summary>
    Public Sub GenerateRPT_(ByVal FullName As String, ByVal FullNameRPT As String, ByVal Params As Hashtable, ByVal Path As String)
        Try
            Dim _DiskDestinationOption As New CrystalDecisions.Shared.DiskFileDestinationOptions
            _DiskDestinationOption = New CrystalDecisions.Shared.DiskFileDestinationOptions With {.DiskFileName = String.Format("{0}{1}", Path, FullName)}
            Dim _rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = WinForms.eBook.CLS_Report.LoadRPT(FullNameRPT, Params, PROCNASA.GLOBAL.Config.SystemConnectionString)
            Try
                _rpt.ExportOptions.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                ' WordForWindows is overwritten two lines later; the format actually exported is
                ' PortableDocFormat.
                _rpt.ExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
                _rpt.ExportOptions.ExportFormatOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions() ' Setting ExportFormatOptions parameter with proper class is mandatory in this case.
                _rpt.ExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                _rpt.ExportOptions.DestinationOptions = _DiskDestinationOption
                _rpt.Export()
                _DiskDestinationOption = Nothing
            Finally
                _rpt.Close()
                _rpt.Dispose()
            End Try
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Public Sub GenerateRPT_(ByVal FullName As String, ByVal params As Hashtable, ByVal _rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Try
            _rpt.SetParameterValue("@ComprobanteId", params("@ComprobanteId"))
            _rpt.SetParameterValue("@ComprobanteBookId", params("@ComprobanteBookId"))
            _rpt.SetParameterValue("@Direction", params("@Direction"))
            _rpt.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, FullName)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exports one receipt identified by voucher id and book id, loading the template with the
    ''' system connection string. The destination is Path followed by an empty name, so Path is used
    ''' as the whole output file name.
    ''' </summary>
    Public Sub GenerateRPT(ByVal ComprobanteInfoId As String, ByVal ComprobanteBookId As String, ByVal Path As String)
        Try
            Dim Params = New Hashtable
            Dim ComprobanteIdS As String = String.Empty
            Params.Add("@ComprobanteId", ComprobanteInfoId.ToString)
            Params.Add("@ComprobanteBookId", ComprobanteBookId)
            Params.Add("@Direction", 0)
            If Not IO.Directory.Exists(String.Format("{0}\eFactTMP\RPT\", AppDomain.CurrentDomain.BaseDirectory)) Then
                IO.Directory.CreateDirectory(String.Format("{0}\eFactTMP\RPT\", AppDomain.CurrentDomain.BaseDirectory))
            End If
            Dim rptBal As CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL = New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim report As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = rptBal.GetReport("ReciboNomina")
            If IsNothing(report) Then
                Throw New Exception("No se ha encontrado el reporte.")
            End If
            Dim fullnameRpt As String = rptBal.GetRPTFilePath(String.Format("{0}\eFactTMP\", AppDomain.CurrentDomain.BaseDirectory), report.Id)
            Dim fullname As String = ""
            Dim _DiskDestinationOption As New CrystalDecisions.Shared.DiskFileDestinationOptions
            _DiskDestinationOption = New CrystalDecisions.Shared.DiskFileDestinationOptions With {.DiskFileName = String.Format("{0}{1}", Path, fullname)}
            ' The parameters are passed when the template loads, so nothing is set on the document
            ' before Export.
            Dim _rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = WinForms.eBook.CLS_Report.LoadRPT(fullnameRpt, Params, PROCNASA.GLOBAL.Config.SystemConnectionString)
            Try
                _rpt.ExportOptions.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                _rpt.ExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
                _rpt.ExportOptions.ExportFormatOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions() ' Setting ExportFormatOptions parameter with proper class is mandatory in this case.
                _rpt.ExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                _rpt.ExportOptions.DestinationOptions = _DiskDestinationOption
                _rpt.Export()
                _DiskDestinationOption = Nothing
            Finally
                _rpt.Close()
                _rpt.Dispose()
            End Try
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Anios goes through CInt, so a non-numeric year throws. Every error is rethrown with ": " in
    ''' front of the original message.
    ''' </summary>
    Public Function GetNumTrabajador(ByVal Anios As String, ByVal Meses As String) As Object
        Try
            Return ComprobanteReciboDAL.GetNumEmpleados(CInt(Anios), Meses)
        Catch ex As Exception
            Throw New Exception(": " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the DAL result through unchanged; errors get the same ": " prefix.
    ''' </summary>
    Public Function GetAnios() As DataTable
        Try
            Return ComprobanteReciboDAL.GetAnios
        Catch ex As Exception
            Throw New Exception(": " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the callback passed in, not the CallBack field. For each employee number in the comma
    ''' list NumTrab, it queries that employee's receipts for the year and months and groups them by
    ''' book id. Each receipt is rendered with one shared ReportDocument, and QR codes are deleted
    ''' group by group. Errors are reported as ERROR events, not rethrown.
    ''' </summary>
    Public Sub GetRecibosLotes(ByVal CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack, ByVal Path As String, ByVal Anio As String, ByVal Meses As String, ByVal NumTrab As String)
        Try
            Dim rptBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim QrBal As New Facturak.BusinessLayer.CLS_QRCodeBAL With {
                .ConnectionString = PROCNASA.GLOBAL.Config.SystemConnectionString
            }
            CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Consultando PDF"), .MssgDet = "Cargando Reporte ..."})
            Dim report As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = rptBal.GetReport("ReciboNomina")
            If IsNothing(report) Then
                Throw New Exception("No se ha encontrado el reporte.")
            End If
            If Not IO.Directory.Exists(String.Format("{0}\eFactTMP\RPT\", AppDomain.CurrentDomain.BaseDirectory)) Then
                IO.Directory.CreateDirectory(String.Format("{0}\eFactTMP\RPT\", AppDomain.CurrentDomain.BaseDirectory))
            End If
            CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Consultando PDF"), .MssgDet = "Consultando Reporte ..."})
            Dim fullnameRpt As String = rptBal.GetRPTFilePath(String.Format("{0}\eFactTMP\", AppDomain.CurrentDomain.BaseDirectory), report.Id)
            Dim ComprobanteIdS As String = String.Empty
            Dim FullName As String = String.Empty
            Dim i = New Hashtable
            i.Add("@ComprobanteId", 0)
            i.Add("@ComprobanteBookId", 0)
            i.Add("@Direction", 0)
            ' Loaded once for every employee and group; the Finally below disposes it whether or
            ' not the loop completes.
            Dim _rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = WinForms.eBook.CLS_Report.LoadRPT(fullnameRpt, Nothing)
            Try
            Dim N As Integer = 1
            ' The split does not trim, so "12, 15" yields " 15" with a leading space. That text
            ' goes unchanged into the query and the file name.
            For Each item As String In NumTrab.Split(","c)
                ' The total shown in "x de y" is recomputed from NumTrab.Split in every message.
                CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Recibos PDF {0} de {1} : {2}", N, NumTrab.Split(","c).Length, item), .MssgDet = "Consultando Recibos.."})
                Dim Recibos As DataTable = ComprobanteReciboDAL.GetDataOfNum(Anio, Meses, item)
                Dim ComprobanteDAO As New CLS_ComprobanteDAO
                Dim tmp As DataTable = New DataTable
                tmp = Recibos.DefaultView.ToTable(True, "ComprobanteBookId")
                CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Recibos PDF {0} de {1} : {2}", N, NumTrab.Split(","c).Length, item), .MssgDet = "Armando Lotes de impresión"})
                Dim FullName_ As String = String.Empty
                Dim Sucursal As String = String.Empty
                Dim FechaPago As Date = Nothing
                Dim P As Integer = 1
                For Each row As DataRow In tmp.Rows
                    CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Recibos PDF {0} de {1} : {2}", N, NumTrab.Split(","c).Length, item), .MssgDet = String.Format("Lote impresión {0} de {1} ", P, tmp.Rows.Count)})
                    ' Keyed by output file name. Two receipts that produce the same name make
                    ' Dic.Add throw, which ends the whole run with an ERROR event.
                    Dim Dic As New Dictionary(Of String, CLS_ComprobanteInfo)
                    Dim NOm As DataRow() = Recibos.Select(String.Format("ComprobanteBookId = {0}", row("ComprobanteBookId").ToString()))
                    ' Sucursal and FechaPago come from the group's first row only and are applied
                    ' to every receipt in that group. NOm is never empty because the book id came
                    ' from this same table, but a DBNull FechaPago fails the cast.
                    Sucursal = NOm(0)("Sucursal").ToString()
                    FechaPago = NOm(0)("FechaPago")
                    Dim DT As DataTable = ComprobanteReciboDAL.GetRecibos(NOm, row("ComprobanteBookId"))
                    For Each Recibo As DataRow In DT.Rows
                        Dim comprobante As CLS_ComprobanteInfo = ComprobanteDAO.GetComprobante(Recibo)
                        ' Example: RFC "R1", branch "S1", employee "123", series "A", folio 45
                        ' gives "R1_S1_123_A_45_" followed by the eight payment-date digits.
                        FullName_ = String.Format("{0}_{1}_{2}_{3}_{4}_{5}", comprobante.EmisorRFC, Sucursal, item, comprobante.FolioSeries, comprobante.FolioNumber, FechaPago.ToString("yyyyMMdd"))
                        Dic.Add(FullName_, comprobante)
                    Next
                    For Each Item2 As KeyValuePair(Of String, CLS_ComprobanteInfo) In Dic
                        ComprobanteIdS = ComprobanteIdS + IIf(ComprobanteIdS.Length = 0, "", ",") & Item2.Value.Id.ToString
                        QrBal.BuildAndInsertQRCode(Item2.Value)
                        ' A backslash is inserted here, so Path should not end with one, unlike
                        ' ExportPDF2 where the separator must already be in Path.
                        FullName = String.Format("{0}\{1}.pdf", Path, Item2.Key)
                        i("@ComprobanteId") = Item2.Value.Id.ToString
                        i("@ComprobanteBookId") = Item2.Value.ComprobanteBookId.ToString
                        GenerateRPT_(FullName, i, _rpt)
                        CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Recibos PDF {0} de {1} : {2}", N, NumTrab.Split(","c).Length, item), .MssgDet = "Recibo: " & Item2.Key})
                    Next
                    CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "MESSAGE", .MssgGral = String.Format("Recibos PDF {0} de {1} : {2}", N, NumTrab.Split(","c).Length, item), .MssgDet = String.Format("Borrar Lote de impresion impresión ")})
                    For Each item3 As KeyValuePair(Of String, CLS_ComprobanteInfo) In Dic
                        Try
                            ' Runs after every receipt of the group is exported, so the QR codes
                            ' stay in place until the whole group has rendered.
                            QrBal.DeleteQRCode(item3.Value)
                        Catch ex As Exception
                            Throw New Exception("Error al Eliminar")
                        End Try
                    Next
                    P += 1
                Next
                N += 1
            Next
            Finally
                _rpt.Dispose()
            End Try
            ' The FINISHED event carries the original employee list.
            CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .MssgDet = NumTrab})
        Catch ex As Exception
            CallBack.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try

    End Sub

    ''' <summary>
    ''' Passes the DAL result through; errors are rethrown with the method name in front of the
    ''' message.
    ''' </summary>
    Public Function GetComprobantesCancelados() As DataTable
        Try
            Return ComprobanteReciboDAL.GetComprobantesCancelados()
        Catch ex As Exception
            Throw New Exception(String.Format("GetComprobantesCancelados: {0}", ex.Message))
        End Try
    End Function


End Class
End Namespace
