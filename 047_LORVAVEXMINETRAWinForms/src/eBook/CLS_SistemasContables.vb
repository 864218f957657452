' Rebuilds and publishes a set of Crystal Reports for an accounting system, one report at a time,
' while a DevExpress wait form shows progress. VerificaReportes calls one Verifica* method per
' report and stores each returned report Id on the AccountingSystemInfo it receives. Each
' Verifica* method gets or creates the report record through a business-layer class. When that
' record's ActualizarPorChk flag is set, the method hands the template path to CreateNewRpt, which
' points the report's tables at the configured database and saves a copy under the program's RPT
' folder, and then stores that file's bytes as an attachment keyed by the report Id.
' SplashScreenManager must be assigned before any of these methods runs.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports CoreEntidades = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects


Namespace eBook
''' <summary>
''' Its only state is the wait-form manager, and every method builds its business-layer helpers
''' locally, so one instance can be reused across calls. The Verifica* methods share one pattern and
''' differ in which getter they call, the progress text, the parameter keys, the attachment file
''' name and whether they catch errors.
''' </summary>
Public Class CLS_SistemasContables
    ''' <summary>
    ''' VerificaReportes and the Verifica* methods read this without a null check, so it must be
    ''' assigned before they run. CreateNewRpt never reads it.
    ''' </summary>
    Public Property SplashScreenManager As DevExpress.XtraSplashScreen.SplashScreenManager

    ''' <summary>
    ''' Runs fourteen report checks in a fixed order and writes each returned Id into the matching
    ''' property of AccountingSystemInfo. Every report name is the system's Clave plus a suffix, so
    ''' a Clave of "ABC" gives "ABC_BalanzaDeComprobacion", "ABC_AuxMensual", and so on.
    ''' </summary>
    Public Function VerificaReportes(ByVal AccountingSystemInfo As CoreEntidades.InternalBooks.CLS_AccountingSystemInfo, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String,
                                    ByVal PolizasBookName As String, ByVal PolizasTableName As String, ByVal ClaveBusquedaTableName As String) As Boolean
        ' The methods wrapped in Try show their own errors and yield 0, so the sequence carries on
        ' past them. VerificaPolizasPorFecha, VerificaPolizasPorFechaResumido,
        ' VerificaAuxiliarMensual and VerificaAuxiliarAnual have no Try. An exception in any of
        ' those four stops the sequence and leaves the later Id properties unchanged.
        With AccountingSystemInfo
            ' Each description is set before its step starts, so the wait form names the report
            ' that is being checked or published.
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Balanza de comprobacion...")
            .IdBalanzaComprobacion = VerificaBalanzaDeComprobacion($"{.Clave}_BalanzaDeComprobacion", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Balanza de comprobación Anual...")
            .IdBalanzaComprobacionAnual = VerificaBalanzaDeComprobacionAnual($"{.Clave}_BalanzaDeComprobacionAnual", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Actualizamos reporte de Auxiliar Mensual...")
            ' This is the first call without its own Try. A failure here, including one rethrown
            ' by CreateNewRpt, ends VerificaReportes before the department reports run.
            .IdAuxMensual = VerificaAuxiliarMensual($"{.Clave}_AuxMensual", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Actualizamos reporte de Auxiliar Anual...")
            .IdAuxAnual = VerificaAuxiliarAnual($"{.Clave}_AuxAnual", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Auxiliar Mensual Depto...")
            .IdAuxiliarMensualDepto = VerificaAuxiliarMensualDepto($"{.Clave}_AuxiliarMensualDepto", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Auxiliar Anual Depto...")
            .IdAuxiliarAnualDepto = VerificaAuxiliarAnualDepto($"{.Clave}_AuxiliarAnualDepto", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Auxiliar Mensual Depto Nivel...")
            .IdAuxiliarMensualDeptoNivel = VerificaAuxiliarMensualDeptoNivel($"{.Clave}_AuxiliarMensualDeptoNivel", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Auxiliar Anual Depto Nivel...")
            .IdAuxiliarAnualDeptoNivel = VerificaAuxiliarAnualDeptoNivel($"{.Clave}_AuxiliarAnualDeptoNivel", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Actualizamos reporte Polizas x Fecha...")
            ' This call must stay ahead of the summarized report below, which is passed the Id
            ' stored here. Because this method has no Try, it returns a real record Id or throws,
            ' and never returns 0.
            .IdPolizasPorFecha = VerificaPolizasPorFecha($"{.Clave}_PolizasXFecha", PolizasBookName, CuentasTableName, DeptosTableName, PolizasTableName, ClaveBusquedaTableName)
            SplashScreenManager.SetWaitFormDescription("Actualizamos reporte de Polizas por Fecha Resumido...")
            ' This call receives .IdPolizasPorFecha from the step above instead of table names.
            ' GetOrCreatePolizasPorFechaResumidoReport takes only the report name and that Id.
            .IdPolizasXFechaResumen = VerificaPolizasPorFechaResumido($"{.Clave}_PolizasXFechaResumido", PolizasBookName, .IdPolizasPorFecha)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Pólizas por Fecha Resumen Depto...")
            ' The search-key table name goes only to the two Polizas methods that take it; the
            ' balance and auxiliary reports receive the balances table instead.
            .IdPolizasXFechaResumenDepto = VerificaPolizasPorFechaResumenDepto($"{.Clave}_PolizasPorFechaResumenDepto", PolizasBookName, CuentasTableName, DeptosTableName, PolizasTableName, ClaveBusquedaTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Balance General...")
            .IdBalanceGeneral = VerificaBalanceGeneral($"{.Clave}_BalanceGeneral", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Estado de Resultados...")
            .IdEstadoResultados = VerificaEstadoResultados($"{.Clave}_EstadoResultados", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Verificamos reporte Estado de Resultados por Depto...")
            .IdEstadoResultadosxDepto = VerificaEstadoResultadosPorDepto($"{.Clave}_EstadoResultadosPorDepto", CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
        End With
        ' Returns True whenever the With block completes. A failure either surfaces as an
        ' exception from a method without Try or is reduced to a 0 Id, and never becomes False.
        Return True
    End Function
    ''' <summary>
    ''' Gets or creates the record through GetOrCreateBalanzaComprobacionReport and, when
    ''' ActualizarPorChk is set, republishes its RPT and replaces its stored attachment. Returns the
    ''' record's Id. After any exception, the Catch shows the message and the function ends without
    ''' Return, so the caller gets 0, the Integer default.
    ''' </summary>
    Public Function VerificaBalanzaDeComprobacion(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_SaldoBAL As New DefaultBooks.CLS_SaldoBAL
            Dim RptInfo As CoreEntidades.CLS_ReportInfo
            ' The returned record supplies the Id, the ActualizarPorChk flag and the
            ' StoredProcedure name that every later step uses.
            RptInfo = CLS_SaldoBAL.GetOrCreateBalanzaComprobacionReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Balanza de comprobación...")
            ' When the flag is False, nothing is rebuilt, no attachment is touched and only the Id
            ' is returned.
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                ' The template path is computed from the program folder and the report Id, and
                ' CreateNewRpt loads the template from this path.
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)

                ' Hashtable.Add throws ArgumentException on a duplicate key, so each key may
                ' appear only once. Such an error would be caught and shown by the Catch below.
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTACONTABLE", "")
                End With

                SplashScreenManager.SetWaitFormDescription("Publicando Balanza Comprobación...")
                ' CreateNewRpt returns Nothing only for an empty path. Other errors are shown by
                ' it and rethrown, and the Catch below handles them.
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                ' Drops the first 8 characters of the procedure name, the same cut CreateNewRpt
                ' uses for the saved file, so the attachment name matches the file on disk. A
                ' 14-character name keeps its last 6 characters plus ".rpt". A name shorter than 8
                ' characters throws ArgumentOutOfRangeException.
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"

                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                ' Reads the file that CreateNewRpt has just saved. The bytes, not the path, are
                ' what get stored, so the attachment does not depend on that file surviving.
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                ' ProgramSec and IdSec tie the attachment to this report's record in the reports
                ' table, and AttachDate records the local time of publication.
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                ' Cleanup for this Id runs before Save, so whatever it removes for the report is
                ' gone before the new attachment is written, and the new attachment is not subject
                ' to it.
                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If

            ' Reached both when the report was republished and when the flag was False, so the Id
            ' is returned in either state.
            Return RptInfo.Id
        Catch ex As Exception
            ' Only a message is shown and the exception is not rethrown. If CreateNewRpt failed,
            ' the user has already seen CreateNewRpt's own message, so this is a second message
            ' for the same error.
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as VerificaBalanzaDeComprobacion but uses
    ''' GetOrCreateBalanzaComprobacionAnualReport. Returns the record Id, or 0 after a caught error.
    ''' </summary>
    Public Function VerificaBalanzaDeComprobacionAnual(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_SaldoBAL As New DefaultBooks.CLS_SaldoBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            RptInfo = CLS_SaldoBAL.GetOrCreateBalanzaComprobacionAnualReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Balanza de comprobación Anual...")
            ' An unset flag skips the republish and returns the Id at once.
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)


                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTACONTABLE", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Publicando Balanza Comprobación Anual...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                ' Uses the same first-8-characters cut as CreateNewRpt, so the attachment name
                ' equals the saved file's name.
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                ' Cleanup runs before Save here too, and with the same Id that IdSec carries.
                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If

            Return RptInfo.Id
        Catch ex As Exception
            ' After this message the function returns 0, and VerificaReportes stores that 0 as
            ' IdBalanzaComprobacionAnual.
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Gets or creates the record through CLS_CuentaContableBAL rather than CLS_SaldoBAL, and
    ''' otherwise follows the same publish-and-attach steps. Returns 0 if an exception is caught.
    ''' </summary>
    Public Function VerificaAuxiliarMensualDepto(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_CuentaContableBAL As New DefaultBooks.CLS_CuentaContableBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' The same four table names go to the getter as for the balance reports.
            RptInfo = CLS_CuentaContableBAL.GetOrCreateAuxiliarMensualDeptoReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Auxiliar Mensual Departamento...")
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTA", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Publicando Auxiliar Mensual Departamento...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                ' Same naming rule as the other reports: the procedure name without its first 8
                ' characters, plus ".rpt".
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If

            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as VerificaAuxiliarMensualDepto, with GetOrCreateAuxiliarMensualDeptoNivelReport.
    ''' The attachment name below is built differently from the other methods.
    ''' </summary>
    Public Function VerificaAuxiliarMensualDeptoNivel(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_CuentaContableBAL As New DefaultBooks.CLS_CuentaContableBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' The getter result decides the rest: its Id is returned, and its flag and procedure
            ' name drive the republish.
            RptInfo = CLS_CuentaContableBAL.GetOrCreateAuxiliarMensualDeptoNivelReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Auxiliar Mensual Departamento Nivel...")
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTACONTABLE", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Auxiliar Mensual Departamento Nivel...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                ' Adds an underscore before the extension, so the stored attachment name differs
                ' from the file that CreateNewRpt saved. If the procedure name minus 8 characters
                ' is "X", the file on disk is RPT\X.rpt while the attachment is named "X_.rpt".
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & "_.rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                ' Save follows the cleanup for the same Id, as in every Verifica* method.
                CLS_FileAttach.Save(FileAttachInfo)
            End If

            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Same flow with GetOrCreateAuxiliarAnualDeptoReport. Returns the record Id, or 0 after a
    ''' caught error.
    ''' </summary>
    Public Function VerificaAuxiliarAnualDepto(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_CuentaContableBAL As New DefaultBooks.CLS_CuentaContableBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' Uses CLS_CuentaContableBAL, like the other auxiliary reports.
            RptInfo = CLS_CuentaContableBAL.GetOrCreateAuxiliarAnualDeptoReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Auxiliar Anual Departamento...")
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTACONTABLE", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Auxiliar Anual Departamento...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If

            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Same flow with GetOrCreateAuxiliarAnualDeptoNivelReport. Unlike the monthly Nivel method,
    ''' this one attaches the file under the plain ".rpt" name.
    ''' </summary>
    Public Function VerificaAuxiliarAnualDeptoNivel(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_CuentaContableBAL As New DefaultBooks.CLS_CuentaContableBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' The returned record's Id is what VerificaReportes stores as
            ' IdAuxiliarAnualDeptoNivel.
            RptInfo = CLS_CuentaContableBAL.GetOrCreateAuxiliarAnualDeptoNivelReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Auxiliar Anual Departamento Nivel...")
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTACONTABLE", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Auxiliar Anual Departamento Nivel...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If

            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Builds CLS_PolizaBAL with the book name and passes that name again to the getter, together
    ''' with the search-key table. DeptoTableName receives the value that VerificaReportes passes as
    ''' DeptosTableName.
    ''' </summary>
    Public Function VerificaPolizasPorFechaResumenDepto(ByVal ReportName As String, ByVal PolizasBookName As String, ByVal CuentasTableName As String, ByVal DeptoTableName As String, ByVal PolizasTableName As String, ByVal ClaveBusquedaTableName As String) As Integer
        Try
            Dim CLS_PolizaBAL As New DefaultBooks.CLS_PolizaBAL(PolizasBookName)
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            RptInfo = CLS_PolizaBAL.GetOrCreatePolizasPorFechaResumenDeptoReport(ReportName, PolizasBookName, CuentasTableName, DeptoTableName, PolizasTableName, ClaveBusquedaTableName)
            ' Unlike the balance methods, this method sets its progress text only inside this
            ' branch. A report that needs no update leaves the previous description on the wait
            ' form.
            If RptInfo.ActualizarPorChk Then
                SplashScreenManager.SetWaitFormDescription("Creamos el RPT Polizas por Fecha Resumen Depto...")
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@TIPOPOLIZA", "")
                    .Add("@FOLINICIAL", "")
                    .Add("@NUMPOLIZA", "")
                    .Add("@FOLFINAL", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Polizas por Fecha Resumen Depto...")
                ' Any error here is shown by CreateNewRpt, rethrown, and shown again by the Catch
                ' below, which then returns 0.
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If
            ' Reached on both flag values, and 0 is returned only through the Catch.
            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function

    ''' <summary>
    ''' Gets or creates the record with GetOrCreateEstadoResultadosReport and republishes it when
    ''' flagged. Returns 0 after a caught error.
    ''' </summary>
    Public Function VerificaEstadoResultados(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_SaldoBAL As New DefaultBooks.CLS_SaldoBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            RptInfo = CLS_SaldoBAL.GetOrCreateEstadoResultadosReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            ' The progress text is set only when the report is rebuilt, as in the Polizas Resumen
            ' Depto method.
            If RptInfo.ActualizarPorChk Then
                SplashScreenManager.SetWaitFormDescription("Creamos el RPT Estado de Resultados...")
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)

                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@CUENTACONTABLE", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Estado de Resultados...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"

                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If
            Return RptInfo.Id
        Catch ex As Exception
            ' After this message, VerificaReportes stores 0 as IdEstadoResultados and continues
            ' with the next report.
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function VerificaEstadoResultadosPorDepto(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_SaldoBAL As New DefaultBooks.CLS_SaldoBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' ReportName is the value built with the "_EstadoResultadosPorDepto" suffix, and the
            ' other arguments are the same as for VerificaEstadoResultados.
            RptInfo = CLS_SaldoBAL.GetOrCreateEstadoResultadosReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Estado de Resultados por Departamento...")
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@NIVEL", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Estado de Resultados por Depto...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                ' The file name is again taken from the record's StoredProcedure, so it follows
                ' whatever procedure the getter returned.
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                CLS_FileAttach.Save(FileAttachInfo)
            End If
            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Gets or creates the record with GetOrCreateBalanceGeneralReport and republishes it when
    ''' flagged. Returns the Id, or 0 after a caught error.
    ''' </summary>
    Public Function VerificaBalanceGeneral(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Try
            Dim CLS_SaldoBAL As New DefaultBooks.CLS_SaldoBAL
            Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' Uses CLS_SaldoBAL, like the Balanza and Estado de Resultados reports.
            RptInfo = CLS_SaldoBAL.GetOrCreateBalanceGeneralReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
            SplashScreenManager.SetWaitFormDescription("Creado el RPT Estado de Balance General...")
            If RptInfo.ActualizarPorChk Then
                Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
                Dim ReportParameters As New Hashtable
                With ReportParameters
                    .Add("@MES", "0")
                    .Add("@DEPTO", "0")
                    .Add("@ANIO", "0")
                    .Add("@NIVEL", "")
                End With
                SplashScreenManager.SetWaitFormDescription("Balance General...")
                Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
                Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
                Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
                Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
                Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

                CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
                ' The attachment is saved under the plain ".rpt" name.
                CLS_FileAttach.Save(FileAttachInfo)
            End If
            Return RptInfo.Id
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function

    ''' <summary>
    ''' Has no Try, so any exception propagates to VerificaReportes and on to its caller, including
    ''' the one CreateNewRpt rethrows after its message. The returned Id is what VerificaReportes
    ''' later hands to VerificaPolizasPorFechaResumido.
    ''' </summary>
    Public Function VerificaPolizasPorFecha(ByVal ReportName As String, ByVal PolizasBookName As String, ByVal CuentasTableName As String, ByVal DeptoTableName As String, ByVal PolizasTableName As String, ByVal ClaveBusquedaTableName As String) As Integer
        ' The book name is given to the constructor and again to the getter below.
        Dim CLS_PolizaBAL As New DefaultBooks.CLS_PolizaBAL(PolizasBookName)
        Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        RptInfo = CLS_PolizaBAL.GetOrCreatePolizasPorFechaReport(ReportName, PolizasBookName, CuentasTableName, DeptoTableName, PolizasTableName, ClaveBusquedaTableName)
        ' The wait-form text changes only when the report is rebuilt.
        If RptInfo.ActualizarPorChk Then
            SplashScreenManager.SetWaitFormDescription("Descargamos el RPT")
            Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
            Dim ReportParameters As New Hashtable
            With ReportParameters
                .Add("@INITIALDATE", "")
                .Add("@FINALDATE", "")
            End With
            SplashScreenManager.SetWaitFormDescription("Publicando reporte")
            Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
            ' A procedure name shorter than 8 characters throws here with no Catch, which ends
            ' VerificaReportes.
            Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"

            Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
            Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
            Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

            CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)
            CLS_FileAttach.Save(FileAttachInfo)
        End If
        ' Always a record Id from the getter, because no path through this method produces 0.
        Return RptInfo.Id
    End Function
    ''' <summary>
    ''' Gets or creates the summarized record from its name and the Id of the full Polizas por Fecha
    ''' report, so no table names are needed. Has no Try, so errors propagate to the caller.
    ''' </summary>
    Public Function VerificaPolizasPorFechaResumido(ByVal ReportName As String, ByVal PolizasBookName As String, ByVal IdReportePolizasXFecha As Integer) As Integer
        Dim CLS_PolizaBAL As New DefaultBooks.CLS_PolizaBAL(PolizasBookName)
        Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        ' IdReportePolizasXFecha must be the Id just returned by VerificaPolizasPorFecha, which is
        ' why VerificaReportes calls that method first.
        RptInfo = CLS_PolizaBAL.GetOrCreatePolizasPorFechaResumidoReport(ReportName, IdReportePolizasXFecha)
        If RptInfo.ActualizarPorChk Then
            Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
            Dim ReportParameters As New Hashtable
            With ReportParameters
                .Add("@INITIALDATE", "")
                .Add("@FINALDATE", "")
            End With
            SplashScreenManager.SetWaitFormDescription("Publicando reporte")
            ' Errors are shown by CreateNewRpt and then propagate out of this method uncaught.
            Dim NewFilePath As String = CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
            Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"

            Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
            Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

            ' Cleanup for the report Id still precedes Save, even though the CLS_FileAttach helper
            ' is created after it here.
            CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)

            Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
            CLS_FileAttach.Save(FileAttachInfo)
        End If
        Return RptInfo.Id
    End Function
    ''' <summary>
    ''' Has no Try, so an exception from the getter, CreateNewRpt or the attachment steps propagates
    ''' to VerificaReportes.
    ''' </summary>
    Public Function VerificaAuxiliarMensual(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Dim CLS_CuentaContableBAL As New DefaultBooks.CLS_CuentaContableBAL
        Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        ' Gets the record through CLS_CuentaContableBAL, like the department auxiliaries.
        RptInfo = CLS_CuentaContableBAL.GetOrCreateAuxiliarMensualReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
        If RptInfo.ActualizarPorChk Then
            Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
            Dim ReportParameters As New Hashtable
            With ReportParameters
                .Add("@MES", "")
                .Add("@ANIO", "")
                .Add("@CUENTA", "")
            End With
            SplashScreenManager.SetWaitFormDescription("Publicando reporte")
            ' Builds a second instance that carries the same wait-form manager in order to call
            ' CreateNewRpt. CreateNewRpt reads no instance state, so the result equals calling it
            ' on this instance.
            Dim CLS_SistemasContables As New CLS_SistemasContables With {.SplashScreenManager = SplashScreenManager}
            Dim NewFilePath As String = CLS_SistemasContables.CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
            ' Uses the same 8-character cut as CreateNewRpt, so the attachment name equals the
            ' saved file's name.
            Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"

            Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
            Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

            ' Cleanup for this Id runs before the new attachment is saved.
            CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)

            Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
            CLS_FileAttach.Save(FileAttachInfo)
        End If
        Return RptInfo.Id
    End Function
    ''' <summary>
    ''' Same flow as VerificaAuxiliarMensual, with GetOrCreateAuxiliarAnualReport and no Try, so its
    ''' errors propagate to the caller.
    ''' </summary>
    Public Function VerificaAuxiliarAnual(ByVal ReportName As String, ByVal CuentasTableName As String, ByVal DeptosTableName As String, ByVal SaldosTableName As String, ByVal PolizasTableName As String) As Integer
        Dim CLS_CuentaContableBAL As New DefaultBooks.CLS_CuentaContableBAL
        Dim RptInfo As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        RptInfo = CLS_CuentaContableBAL.GetOrCreateAuxiliarAnualReport(ReportName, CuentasTableName, DeptosTableName, SaldosTableName, PolizasTableName)
        If RptInfo.ActualizarPorChk Then
            Dim CLS_ReportBAL As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim RPTFilePath As String = CLS_ReportBAL.GetRPTFilePath(Application.StartupPath, RptInfo.Id)
            Dim ReportParameters As New Hashtable
            With ReportParameters
                .Add("@MES", "")
                .Add("@ANIO", "")
                .Add("@CUENTA", "")
            End With
            SplashScreenManager.SetWaitFormDescription("Publicando reporte")
            ' Calls CreateNewRpt through a separate instance, with the same outcome as calling it
            ' directly.
            Dim CLS_SistemasContables As New CLS_SistemasContables With {.SplashScreenManager = SplashScreenManager}
            Dim NewFilePath As String = CLS_SistemasContables.CreateNewRpt(RPTFilePath, ReportParameters, RptInfo.StoredProcedure)
            Dim RPTFileName As String = RptInfo.StoredProcedure.Substring(8) & ".rpt"
            Dim RawrptFile As Byte() = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(NewFilePath)
            Dim FileAttachInfo = New CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo With {
                    .ProgramSec = "dbCONF_REPORTES",
                    .IdSec = RptInfo.Id,
                    .AttachDate = Now,
                    .FileName = RPTFileName,
                    .FileData = RawrptFile
                    }

            CLS_ReportBAL.CleanReportFileAttach(RptInfo.Id)

            Dim CLS_FileAttach As New CoreFoundation.eBook.BusinessLayer.CLS_FileAttach
            CLS_FileAttach.Save(FileAttachInfo)
        End If
        ' Returns the record Id whether or not the report was republished.
        Return RptInfo.Id
    End Function

    ''' <summary>
    ''' Loads the template at FilePath, points every table of the report and its subreports at the
    ''' configured server and database, and saves the result as RPT\&lt;Stp_name without its first 8
    ''' characters&gt;.rpt under the program folder. Returns that path, or Nothing after showing a
    ''' message when FilePath is empty. Any other error is shown and then rethrown.
    ''' </summary>
    Public Function CreateNewRpt(FilePath As String, ReportParameters As Hashtable, Stp_name As String) As String
        ' Nothing is the result when FilePath is empty. Errors below are shown and rethrown.
        CreateNewRpt = Nothing
        ' Declared outside the Try so the Finally can close and dispose it whatever happens,
        ' including when Load throws after the object has been constructed.
        Dim CR_rptNew As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing

        Try
            ' A path made only of spaces counts as empty. It skips loading, goes to the message
            ' branch and leaves the result as Nothing.
            If Not FilePath Is Nothing AndAlso FilePath.Trim <> "" Then
                CR_rptNew = New CrystalDecisions.CrystalReports.Engine.ReportDocument

                ' OpenReportByTempCopy makes the engine work on a temporary copy of the template
                ' file.
                CR_rptNew.Load(FilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                ' One ConnectionInfo object is shared by every table of the report and its
                ' subreports, so all of them point at the server and database from
                ' PROCNASA.GLOBAL.CONFIG.
                Dim crConnectionInfo As New CrystalDecisions.Shared.ConnectionInfo()
                With crConnectionInfo
                    .ServerName = PROCNASA.GLOBAL.CONFIG.Server
                    .DatabaseName = PROCNASA.GLOBAL.CONFIG.DbSystem
                    .UserID = PROCNASA.GLOBAL.CONFIG.Username
                    .Password = PROCNASA.GLOBAL.CONFIG.Password
                    ' An empty or missing user name switches to Windows integrated security, and
                    ' any non-empty name uses the configured user and password.
                    .IntegratedSecurity = String.IsNullOrEmpty(.UserID)
                End With
                Dim ReporteDatabase As CrystalDecisions.CrystalReports.Engine.Database
                Dim ReporteTables As CrystalDecisions.CrystalReports.Engine.Tables

                ' Only the main report's tables are handled in this loop, and subreport tables are
                ' handled further down.
                ReporteDatabase = CR_rptNew.Database
                ReporteTables = ReporteDatabase.Tables
                For Each ReporteTable As CrystalDecisions.CrystalReports.Engine.Table In ReporteTables
                    Dim crLogOnInfo As CrystalDecisions.Shared.TableLogOnInfo = ReporteTable.LogOnInfo
                    ' The table's connection is replaced with the shared one before
                    ' ApplyLogOnInfo. The Location rewrite comes after the log-on info is applied.
                    crLogOnInfo.ConnectionInfo = crConnectionInfo

                    ReporteTable.ApplyLogOnInfo(crLogOnInfo)
                    'Aquí comparamos si ya tiene una ubicación incluyendo la base de datos que se va a necesitar, no se recomienda modificar el stored procedure para mostrar la base incluida
                    'si no modificamos eso mismo en el database de visual studio y lo aplica en todos los reportes.
                    If ReporteTable.Location = "usp_GetLofoFileData;1" Then
                        ' This location has no dot, so LastIndexOf returns -1 and Substring(0)
                        ' keeps it whole. With database "Db", the location becomes
                        ' "Db.dbo.usp_GetLofoFileData;1".
                        ReporteTable.Location = $"{crConnectionInfo.DatabaseName}.dbo.{ReporteTable.Location.Substring(ReporteTable.Location.LastIndexOf(".") + 1)}"
                    Else
                        ' Every other main-report table is pointed at the procedure passed in, and
                        ' nothing of its old location is kept. With database "Db" and Stp_name
                        ' "p", Location becomes "Db.dbo.p".
                        ReporteTable.Location = $"{crConnectionInfo.DatabaseName}.dbo.{Stp_name}"
                    End If

                    ' Also writes the server name onto the table's current LogOnInfo after the
                    ' Location change.
                    ReporteTable.LogOnInfo.ConnectionInfo.ServerName = crConnectionInfo.ServerName
                Next
                ' A report without subreports skips this block, and only the main tables are
                ' changed.
                If CR_rptNew.Subreports.Count > 0 Then
                    For idxReport As Integer = 0 To CR_rptNew.Subreports.Count - 1
                        ' Subreport tables get the same shared connection but, unlike main-report
                        ' tables, keep their own procedure name.
                        For Each satable As CrystalDecisions.CrystalReports.Engine.Table In CR_rptNew.Subreports(idxReport).Database.Tables
                            Dim crSubTablaLogOnInfo As CrystalDecisions.Shared.TableLogOnInfo = satable.LogOnInfo
                            crSubTablaLogOnInfo.ConnectionInfo = crConnectionInfo
                            satable.ApplyLogOnInfo(crSubTablaLogOnInfo)
                            ' Keeps only the text after the last dot. "Old.dbo.proc" becomes
                            ' "Db.dbo.proc", and a location without a dot is kept whole after the
                            ' "Db.dbo." prefix.
                            satable.Location = $"{crConnectionInfo.DatabaseName}.dbo.{satable.Location.Substring(satable.Location.LastIndexOf(".") + 1)}"
                            satable.LogOnInfo.ConnectionInfo.ServerName = crConnectionInfo.ServerName
                        Next
                    Next
                End If

                ' Throws ArgumentOutOfRangeException for a name shorter than 8 characters, which
                ' the Catch shows and rethrows. Callers make the same cut for the attachment file
                ' name.
                Dim Stpname_2edit = Stp_name.Substring(8)
                ' The output path depends only on the procedure name, so two reports built from
                ' the same procedure write the same file. Each caller reads the bytes right after
                ' this returns.
                Dim NewFilePath = $"{Application.StartupPath}\RPT\{Stpname_2edit}.rpt"
                CR_rptNew.SaveAs(NewFilePath)

                ' The result is set only after SaveAs succeeds, so a failed save never hands back
                ' a path.
                CreateNewRpt = NewFilePath
            Else
                ' The function returns Nothing after this message, and callers pass that value on
                ' to GetFileAsByteArray.
                MessageBox.Show("LoadRPT: No recibí los parámetros completos.")
            End If
        Catch ex As Exception
            ' Errors are shown and then rethrown, so callers receive the original exception.
            MessageBox.Show($"ModFunciones.LoadRPT: {ex.Message}")
            Throw
        Finally
            ' Close and Dispose run on success, after a rethrow and on the empty-path branch,
            ' where the report is Nothing and is skipped. In each case where a report was created,
            ' the engine's hold on it is released.
            If CR_rptNew IsNot Nothing Then
                CR_rptNew.Close()
                CR_rptNew.Dispose()
            End If
        End Try
    End Function
End Class
End Namespace
