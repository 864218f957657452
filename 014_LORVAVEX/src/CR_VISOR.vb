#Region "IMPORTS"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.MINETRA.WinForms.Common.Classes

Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms

#End Region

Public Class CR_VISOR
    Inherits System.Windows.Forms.Form

#Region "DISEÑO LOCAL"
    ''' <summary>
    ''' Finds the viewer's own status bar among its child controls and hides it, so only this form's
    ''' staBar shows the page and messages. Only the first match is hidden. The throwaway StatusBar
    ''' serves only as the type to compare against and is disposed afterwards.
    ''' </summary>
    Private Sub HideCrStatusBar_()
        Dim crStatusBar As StatusBar = New StatusBar
        Dim crStatusBarQuery As Object

        For Each crStatusBarQuery In Me.crvVisor.Controls
            ' Exact type equality, so a control derived from StatusBar does not match.
            If (crStatusBarQuery.GetType Is crStatusBar.GetType) Then
                Me.staCrStatusBar = CType(crStatusBarQuery, StatusBar)
                Me.staCrStatusBar.Visible = False
                Exit For
            End If
        Next crStatusBarQuery

        crStatusBar.Dispose()
        crStatusBar = Nothing
    End Sub

    Private Sub SetCrToolBar_()
    End Sub
#End Region

#Region "DISEÑO LORVAVEX"

#Region "Comando Rutinas"
    ''' <summary>
    ''' Points every table of the report at the server, database and credentials in gCONFIG. Returns
    ''' the same document on success. On DataSourceException it shows a message and returns Nothing,
    ''' so callers must check the result. Other exceptions reach the caller.
    ''' </summary>
    Public Function ReporteLogon(ByVal reporte As ReportDocument) As ReportDocument

        Dim crLogOnInfo As TableLogOnInfo
        Dim crConnInfo As ConnectionInfo
        Dim crDataBase As Database
        Dim crTables As Tables
        Dim crTable As Table

        Try

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' One ConnectionInfo instance is shared by all tables.
            crConnInfo = New ConnectionInfo

            With crConnInfo
                .ServerName = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.Server
                .DatabaseName = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.DbSystem
                .UserID = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.Username
                .Password = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.Password
            End With

            crDataBase = reporte.Database
            crTables = crDataBase.Tables

            ' A report with no tables is returned with nothing applied.
            For Each crTable In crTables
                crLogOnInfo = crTable.LogOnInfo
                crLogOnInfo.ConnectionInfo = crConnInfo
                crTable.ApplyLogOnInfo(crLogOnInfo)
            Next

            Cursor.Current = System.Windows.Forms.Cursors.Default

            Return reporte
        Catch exCrystal As CrystalDecisions.CrystalReports.Engine.DataSourceException
            MessageBox.Show("ReporteLogon :" & exCrystal.Message)
        End Try

        Return Nothing
    End Function

#End Region

#End Region


#Region "EVENTOS"

    Private Sub CR_VISOR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Try
            HideCrStatusBar_() 'Compatibilidad con el diseño
            SetCrToolBar_()

            ' Checked on every load, so exports open at once unless the user unchecks it.
            chkAbrirExportacion.Checked = True
            rptDocument = crvVisor.ReportSource
        Catch exAll As Exception
            MessageBox.Show("CR_VISOR_Load : " & exAll.Message)
        End Try
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimir.Click

        crvVisor.PrintReport()

    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sfdExportarArchivo As New SaveFileDialog
        Dim strArchivo As String

        Try
            ' ReportSource must hold a ReportDocument. Any other source fails the conversion, and
            ' the error is shown by the Catch below.
            rptDocument = crvVisor.ReportSource

            If chkAbrirExportacion.Checked = True Then
                CLS_CrystalReports.ExportReportToExcelAndOpenIt(rptDocument)
                MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                sfdExportarArchivo.AddExtension = True
                ' With AddExtension set, ".xls" is appended when the typed name has no extension,
                ' e.g. "ventas" becomes "ventas.xls".
                sfdExportarArchivo.DefaultExt = "xls"
                sfdExportarArchivo.Filter = "Archivo Excel (*.xls)|*.xls"

                ' Cancelling the dialog exports nothing and shows no message.
                If sfdExportarArchivo.ShowDialog = DialogResult.OK Then
                    strArchivo = sfdExportarArchivo.FileName
                    CLS_CrystalReports.ExportReportToExcel(rptDocument, strArchivo)
                    MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch exAll As Exception
            MessageBox.Show("Exportar Excel : " & exAll.Message)
        End Try
    End Sub

    Private Sub btnExportarWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportarWord.Click
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sfdExportarArchivo As New SaveFileDialog
        Dim strArchivo As String

        Try
            rptDocument = crvVisor.ReportSource

            If chkAbrirExportacion.Checked = True Then
                CLS_CrystalReports.ExportReportToWordAndOpenIt(rptDocument)
                MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                sfdExportarArchivo.AddExtension = True
                ' Same as the Excel export: "informe" is saved as "informe.doc".
                sfdExportarArchivo.DefaultExt = "doc"
                sfdExportarArchivo.Filter = "Archivo Word (*.doc)|*.doc"

                If sfdExportarArchivo.ShowDialog = DialogResult.OK Then
                    strArchivo = sfdExportarArchivo.FileName
                    CLS_CrystalReports.ExportReportToWord(rptDocument, strArchivo)
                    MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch exAll As Exception
            MessageBox.Show("Exportar Word : " & exAll.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        ' Close y no Dispose: en Mono, desechar el visor dentro de su ShowDialog deja deshabilitada la forma que lo abrió.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exports to PDF, following the same open-or-save rule as the Excel and Word buttons.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sfdExportarArchivo As New SaveFileDialog
        Dim strArchivo As String

        Try
            rptDocument = crvVisor.ReportSource

            If chkAbrirExportacion.Checked = True Then
                CLS_CrystalReports.ExportReportToPdfAndOpenIt(rptDocument)
                MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                sfdExportarArchivo.AddExtension = True
                sfdExportarArchivo.DefaultExt = "pdf"
                sfdExportarArchivo.Filter = "Archivo PDF (*.pdf)|*.pdf"

                If sfdExportarArchivo.ShowDialog = DialogResult.OK Then
                    strArchivo = sfdExportarArchivo.FileName
                    CLS_CrystalReports.ExportReportToPdf(rptDocument, strArchivo)
                    MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch exAll As Exception
            MessageBox.Show("Exportar Pdf : " & exAll.Message)
        End Try

    End Sub

#End Region

End Class
