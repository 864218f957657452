' Provides a payroll receipt summary report for a chosen company, year, month and filter type,
' with drill-down into each concept. Search and drill-down actions start ReciboBAL queries on new
' threads through CallBack. Results come back through the GralCallBack event, where the StepCustom
' text decides whether to update the splash, fill the summary grid or open a detail form with the
' returned table. BarButtonItem1, the VAR and XML grid columns and the Layout column use the
' ReciboBAL instance that a search or the totals and ISR buttons create first. The grid can be
' exported to Excel through CLS_Excel or through ExportarExcel, which uses ClosedXML.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CHK_NETWinForms.Utilities
Imports ClosedXML
Imports ClosedXML.Excel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports GarreVel.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.WinForms.Common.Interfaces
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils

Public Class xINC380010
    Dim TempGridCheckMarksSelection As GridCheckBoxRowSelector
    ''' <summary>
    ''' Replaced on each search, totals or ISR click, and reused by the concept drill-down actions,
    ''' which do not create their own instance.
    ''' </summary>
    Private ReciboBAL As CLS_ReciboNomina_BAL
    Private ProfileUser As CLS_ProfileUser_BAL
    ''' <summary>
    ''' Runs the background threads and raises GralCallBack with the step responses handled by
    ''' CallBack_GralCallBack.
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    ''' <summary>
    ''' Company key taken from the text before the first dash of the company combo, and refreshed
    ''' just before each query that needs it.
    ''' </summary>
    Dim Empresa As String = String.Empty
#Region "Metodos Miembro"
    ''' <summary>
    ''' Fills the company combo for the logged-in user and selects the first entry. Search later
    ''' rebuilds Empresa from this text.
    ''' </summary>
    Private Sub LoadEmpresas()
        Try

            ' Each row becomes "key - name", so a row with key 01 shows "01 - name". The key is
            ' recovered by splitting the combo text on the dash.
            Dim dtBus As DataTable = ProfileUser.GetBusiness(gUsuario.Login)
            If dtBus.Rows.Count > 0 Then
                For Each Str As DataRow In dtBus.Rows
                    Me.ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}",
                                                                               Str.Item("cve153"),
                                                                               Str.Item("txt204")))
                Next
                ' Only runs when rows exist, so an empty result leaves the combo with no selection
                ' and no error.
                Me.ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                          ex.Message),
                                          "Información",
                                          MessageBoxButtons.OK,
                                          MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Lists the current year and the six years before it, newest first, then selects the current
    ''' year and month.
    ''' </summary>
    Public Sub LoadCombos()
        Try
            Me.ComboBoxEditYear.Properties.Items.Add(Now.Year)
            Me.ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-1).Year)
            Me.ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-2).Year)
            Me.ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-3).Year)
            Me.ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-4).Year)
            Me.ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-5).Year)
            Me.ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-6).Year)
            Me.ComboBoxEditYear.EditValue = Now.Year
            ' Month items are zero-based, so March selects index 2. Every handler adds 1 back to
            ' get month 3 except OPENTOTALES and OPENISREMP, which pass SelectedIndex unchanged.
            Me.ComboBoxEditMonth.SelectedIndex = Now.Month - 1
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes each table of dsXls to its own worksheet, saves the workbook to FileName and, if
    ''' asked, opens the file. Returns False without writing anything when dsXls is Nothing or
    ''' FileName is blank. Any failure is rethrown with the method name as a prefix.
    ''' </summary>
    Public Function ExportarExcel(ByVal dsXls As DataSet, ByVal FileName As String, ByVal AbrArchs As Boolean) As Boolean
        Try

            If dsXls IsNot Nothing And Not String.IsNullOrWhiteSpace(FileName) Then
                Using wb As New XLWorkbook
                For Each Tab As DataTable In dsXls.Tables
                    ' The sheet takes the table's name, so the tables in one dataset need distinct
                    ' names for Add to succeed.
                    Dim wsA As IXLWorksheet = wb.Worksheets.Add(Tab.TableName)
                    wsA.Range(1, 1, 1, Tab.Columns.Count)
                    ' Formats rows 2 to Rows.Count + 1 from the third column onward. Row 1 is the
                    ' header that InsertTable writes, so a 10-row table formats rows 2 to 11.
                    With wsA.Range(2, 3, Tab.Rows.Count + 1, Tab.Columns.Count)
                        ' ClosedXML 0.105 no tiene DataType que asignar: el tipo lo da el valor (los números del DataTable llegan como Number).
                        .Style.NumberFormat.Format = "###,##0.00"
                    End With
                    ' Inserts the whole table at A1 after the format is set, so the header and the
                    ' data cells line up with the formatted range.
                    wsA.Worksheet.Cell(1, 1).InsertTable(Tab)
                    wsA.Worksheet.Columns().AdjustToContents()
                Next
                wb.SaveAs(FileName)
                End Using
                ' Process.Start with a file path opens the file in the program the shell
                ' associates with .xlsx.
                If AbrArchs Then System.Diagnostics.Process.Start(FileName)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("ExportarExcel: {0}",
                                              ex.Message))
        End Try
    End Function
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Routes each background step by its StepCustom text. TOTAL, PROCESS and PROCESWSUPDATE are
    ''' accepted without action. Any exception is rethrown with the handler's name.
    ''' </summary>
    Private Sub CallBack_GralCallBack(ByVal sender As Object, e As CLS_BackgroundResponse)
        Try
            Dim Step_ As String = e.Response.StepCustom
            Select Case Step_
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}",
                                                  e.Response.MssgError))
                    Me.Splash.SetProgressValue(0)
                    Me.Splash.Show("Procesando",
                                   "Cargando...")
                    Me.Splash.Hide()
                Case "Load"
                    Me.Splash.Show("Consultado Recibos.",
                                   "Este proceso puede demorar varios minutos ...")
                Case "MESAGGE"
                    Me.Splash.Show(e.Response.MssgGral,
                                   e.Response.MssgDet)
                Case "CLOSE"
                    Me.Splash.Hide()
                    MessageBox.Show("XML Exportados")
                Case "TOTAL"
                Case "PROCESS"
                Case "FINISHED"
                    Me.Splash.Hide()
                    ' The returned table becomes the grid source. BarButtonItem3 later reads this
                    ' source back as a DataTable.
                    Me.GridControlResumen.DataSource = e.Response.TableValue
                    GridViewResumen.ExpandAllGroups()
                Case "OPENXML"
                    Me.Splash.Hide()
                    ' The detail forms run modally with the table the worker returned, plus values
                    ' read back from the year and month combos at the time the step arrives.
                    Dim Frm As xINC390010 = New xINC390010 With {.dtRes = e.Response.TableValue,
                                                                .Anio = ComboBoxEditYear.EditValue,
                        .CveConcepto = e.Response.StrValue}
                    Frm.ShowDialog()
                Case "OPENLAYOUT"
                    Me.Splash.Hide()
                    Dim Frm As xINC420010 = New xINC420010 With {.CveConcepto = e.Response.StrValue,
                        .dtRes = e.Response.TableValue}
                    Frm.ShowDialog()
                Case "OPENTOTNOM"
                    Me.Splash.Hide()
                    Dim Frm As xINC450010 = New xINC450010 With {.Mes = ComboBoxEditMonth.SelectedIndex + 1,
                                                                .Anio = ComboBoxEditYear.EditValue,
                                                                .dtRes = e.Response.TableValue}
                    Frm.ShowDialog()
                Case "OPENVARIACION"
                    Me.Splash.Hide()
                    ' StrValue holds five dash-separated fields in order: year, month, concept
                    ' type, SAT key and concept key. A SAT or concept key that contains a dash
                    ' moves the later fields.
                    Dim aKeys = e.Response.StrValue.Split("-")
                    Dim Frm As xINC400010 = New xINC400010 With {.dtRes = e.Response.TableValue,
                                                                .Anio = CInt(aKeys(0)),
                                                                .Mes = CInt(aKeys(1)),
                                                                .TipoConcepto = CInt(aKeys(2)),
                                                                .CveSAT = aKeys(3),
                                                                .CveConcepto = aKeys(4)}
                    Frm.ShowDialog()
                Case "OPENTOTALES"
                    Me.Splash.Hide()
                    Dim Frm As xINC410010 = New xINC410010 With {.Anio = CInt(ComboBoxEditYear.EditValue),
                    .Mes = ComboBoxEditMonth.SelectedIndex,
                    .dtRes = e.Response.TableValue}
                    Frm.ShowDialog()
                Case "OPENISREMP"
                    Me.Splash.Hide()
                    Dim Frm As xINC480010 = New xINC480010 With {.Anio = CInt(ComboBoxEditYear.EditValue),
                    .Mes = ComboBoxEditMonth.SelectedIndex,
                    .dtRes = e.Response.TableValue}
                    Frm.ShowDialog()
                Case "INITWS"
                    Me.Splash.Show("Consultado Recibos.",
                                   "Este proceso puede demorar varios minutos ...")
                Case "PROCESWS"
                    ' IntValue feeds the splash progress bar while a PROCESWS run reports
                    ' progress. PROCESWSFIN hides the splash.
                    Me.Splash.SetDescription(e.Response.MssgDet)
                    Me.Splash.SetProgressValue(e.Response.IntValue)
                Case "PROCESWSUPDATE"
                Case "PROCESWSFIN"
                    Me.Splash.Hide()
                    MessageBox.Show("Proceso terminado")
            End Select
        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}",
                                              ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Creates ProfileUser before LoadEmpresas needs it, and subscribes to GralCallBack before any
    ''' button can start a thread. Any error during load is swallowed, so the form still opens.
    ''' </summary>
    Private Sub xINC380010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            MyBase.Text = "Reporte Detalles Concepto"                                       'Titulo de la forma.
            FormNameBarStaticItem.Caption = "xINC380010"                                    'Opcional. Nombre de la forma, normalmente se cambia por el Código de la 'Pantalla Interna' del sistema.
            ProfileUser = New CLS_ProfileUser_BAL
            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me,
                                            CTRL_LoadingSplash.eLoadingType.bText,
                                            HorzAlignment.Default)
            LoadEmpresas()
            LoadCombos()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Starts the summary query. Its FINISHED step fills GridControlResumen.
    ''' </summary>
    Private Sub SimpleButtonBuscar_Click(sender As Object, e As EventArgs) Handles SimpleButtonBuscar.Click
        Try
            ReciboBAL = New CLS_ReciboNomina_BAL
            ' RadioGroup1's selected index is passed as the filter type, so the option order in
            ' the group decides the value sent.
            Dim TipoFiltro As Integer = Me.RadioGroup1.SelectedIndex
            Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
            Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1

            Dim BusinessLine = ComboBoxEditBusiness.Text.Split("-")
            Empresa = BusinessLine(0).Trim
            ' The lambda captures local copies of the year, month and filter, so later changes to
            ' the combos do not affect a query already running.
            CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetResumen_XML_LAYOUT(CallBack, Anio, Mes, TipoFiltro, Empresa)))
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Requests the XML receipts for the focused summary row. It does nothing when the grid is
    ''' empty, and it uses the ReciboBAL left by an earlier search.
    ''' </summary>
    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            If Me.GridViewResumen.RowCount > 0 Then
                Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
                Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
                Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                If rowHandle >= 0 Then
                    Dim CveConcepto As String = String.Empty
                    Dim Concepto As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc)
                    Dim CatSat As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT)

                    Dim aKeys = Concepto.Split("-")
                    Dim aKeysSat = CatSat.Split("-")

                    ' Only the part before the first dash is the key. For example, "P01-Salary"
                    ' gives "P01", while a value with no dash leaves CveConcepto empty and shows
                    ' the message below.
                    If aKeys.Length > 1 Then If Not String.IsNullOrEmpty(aKeys(0)) Then CveConcepto = aKeys(0)
                    ' A SAT value with no dash is passed whole, while "001-Salary" is reduced to
                    ' "001".
                    If aKeysSat.Length > 1 Then If Not String.IsNullOrEmpty(aKeysSat(0)) Then CatSat = aKeysSat(0)
                    If Not String.IsNullOrEmpty(CveConcepto) Then
                        Dim BusinessLine = ComboBoxEditBusiness.Text.Split("-")
                        Empresa = BusinessLine(0).Trim
                        CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetRecibosXML_RESUMEN(CallBack, Anio, Mes, CatSat, CveConcepto, Empresa)))
                    Else
                        MessageBox.Show("No se logró recuperar la clave del concepto",
                                        "Información",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                    End If
                Else
                    MessageBox.Show("Seleccione una fila valida",
                                    "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' bEnableEvents blocks a second export while one is running. Finally restores the flag and
    ''' cursor on every path.
    ''' </summary>
    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        Try
            If bEnableEvents Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                If Me.GridViewResumen.RowCount > 0 Then
                    CLS_Excel.ExportAndOpenExcelFile(GridControlResumen)
                Else
                    MessageBox.Show("No se encontraron registros para exportar.",
                                    "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItem2_ItemClick: {0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Acts on double-clicks inside a cell of three columns: VAR, XML and Layout. Each check is
    ''' independent, and each one starts its own background query through CallBack.
    ''' </summary>
    Private Sub GridViewResumen_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridViewResumen.DoubleClick
        Try
            ' The DoubleClick arguments are cast to DXMouseEventArgs to get the click location,
            ' which CalcHitInfo turns into a row and column hit.
            Dim Arg As DXMouseEventArgs = e
            Dim View = CType(sender, GridView)
            Dim Info = View.CalcHitInfo(Arg.Location)
            If (Info.InRowCell AndAlso Info.Column.FieldName = GridColumnVAR.FieldName) Then

                Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
                Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
                Dim rowHandle = Me.GridViewResumen.FocusedRowHandle
                Dim CveConcepto As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT.FieldName)
                Dim NomConcepto As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc)
                Dim nCveSAT As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT.FieldName)


                Dim aKeys As String() = CveConcepto.Split("-")
                Dim aKeys2 As String() = NomConcepto.Split("-")
                ' CveConcepto comes from the second dash part of CATALOGO SAT, with its first two
                ' characters removed. For example, "A-BC123" gives nCveSAT "A" and CveConcepto
                ' "123". A value with no dash, or a second part shorter than two characters,
                ' throws, and the Catch shows the message.
                CveConcepto = aKeys(1)
                nCveSAT = aKeys(0)
                ' NomConcepto keeps only the text before the first dash of the concept column, for
                ' example "P01" from "P01-Salary".
                NomConcepto = aKeys2(0)
                CveConcepto = CveConcepto.Remove(0, 2)
                Dim AnioI As Integer = CInt(Anio)
                Dim MesI As Integer = CInt(Mes)
                CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetRecibosXML_RESUMENConcepto(CallBack, AnioI, MesI, CveConcepto, NomConcepto, nCveSAT)))
            End If

            ' Matches BarButtonItem1 but runs from a double-click in the XML column, so both paths
            ' send the same key parsing to GetRecibosXML_RESUMEN.
            If (Info.InRowCell AndAlso Info.Column.FieldName = GridColumnXML.FieldName) Then
                If Me.GridViewResumen.RowCount > 0 Then
                    Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
                    Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
                    Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                    If rowHandle >= 0 Then
                        Dim CveConcepto As String = String.Empty
                        Dim Concepto As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc)
                        Dim CatSat As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT)

                        Dim aKeys = Concepto.Split("-")
                        Dim aKeysSat = CatSat.Split("-")

                        If aKeys.Length > 1 Then If Not String.IsNullOrEmpty(aKeys(0)) Then CveConcepto = aKeys(0)
                        If aKeysSat.Length > 1 Then If Not String.IsNullOrEmpty(aKeysSat(0)) Then CatSat = aKeysSat(0)
                        If Not String.IsNullOrEmpty(CveConcepto) Then
                            Dim BusinessLine = ComboBoxEditBusiness.Text.Split("-")
                            Empresa = BusinessLine(0).Trim
                            CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetRecibosXML_RESUMEN(CallBack, Anio, Mes, CatSat, CveConcepto, Empresa)))
                        Else
                            MessageBox.Show("No se logró recuperar la clave del concepto",
                                            "Información",
                                            MessageBoxButtons.OK,
                                             MessageBoxIcon.Information)
                        End If
                    Else
                        MessageBox.Show("Seleccione una fila valida",
                                        "Información",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                    End If
                End If
            End If
            ' Parses the keys the same way as the XML column but calls GetResumeLayout with an
            ' empty final argument. The result arrives as OPENLAYOUT.
            If (Info.InRowCell AndAlso Info.Column.FieldName = GridColumnLayout.FieldName) Then
                Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
                Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
                Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                If rowHandle >= 0 Then
                    Dim CveConcepto As String = String.Empty
                    Dim Concepto As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc)
                    Dim CatSat As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT)

                    Dim aKeys = Concepto.Split("-")
                    Dim aKeysSat = CatSat.Split("-")

                    If aKeys.Length > 1 Then If Not String.IsNullOrEmpty(aKeys(0)) Then CveConcepto = aKeys(0)
                    If aKeysSat.Length > 1 Then If Not String.IsNullOrEmpty(aKeysSat(0)) Then CatSat = aKeysSat(0)

                    If Not String.IsNullOrEmpty(CveConcepto) Then
                        Dim BusinessLine = ComboBoxEditBusiness.Text.Split("-")
                        Empresa = BusinessLine(0).Trim
                        CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetResumeLayout(CallBack, Anio, Mes, CatSat, CveConcepto, "")))
                    Else
                        MessageBox.Show("No se logró recuperar la clave del concepto",
                                        "Información",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("GridViewResumen_DoubleClick: {0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new ReciboBAL and requests totals for the selected month. The result arrives as
    ''' OPENTOTNOM.
    ''' </summary>
    Private Sub BarButtonItemTotTimbrados_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemTotTimbrados.ItemClick
        Try
            Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
            Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
            ReciboBAL = New CLS_ReciboNomina_BAL
            CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.getTotNom(CallBack, Anio, Mes, 1, False)))
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates a new ReciboBAL and requests per-employee ISR for the selected month. The result
    ''' arrives as OPENISREMP.
    ''' </summary>
    Private Sub BarButtonItemISREmp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemISREmp.ItemClick
        Try
            Dim Anio As Integer = Me.ComboBoxEditYear.EditValue
            Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
            ReciboBAL = New CLS_ReciboNomina_BAL
            CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.getISREmpleados(CallBack, Anio, Mes)))
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Exports the summary grid to a user-chosen .xlsx through ExportarExcel. The bEnableEvents
    ''' guard and the WaitCursor are reset on each branch and in the Catch.
    ''' </summary>
    Private Sub BarButtonItem3_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        Dim ds As DataSet = New DataSet()
        Dim tbl As DataTable
        Try


            If bEnableEvents Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                tbl = New DataTable

                If Me.GridViewResumen.RowCount > 0 Then
                    ' Assumes the grid source is the DataTable set by the FINISHED step. Renaming
                    ' it to ResumeNom sets the worksheet name.
                    tbl = Me.GridControlResumen.DataSource

                    tbl.TableName = "ResumeNom"
                    ' A DataTable can belong to only one DataSet, so a copy is added and the
                    ' grid's own table stays unattached.
                    ds.Tables.Add(tbl.Copy)

                    Dim saveFile As SaveFileDialog = New SaveFileDialog()
                    saveFile.Filter = "Archivos Excel (*.xlsx*)|*.xlsx"
                    If (saveFile.ShowDialog() = DialogResult.OK) Then
                        ' The Boolean result is ignored. Any export error restores the cursor and
                        ' flag in the Catch and shows the message.
                        ExportarExcel(ds, saveFile.FileName, True)
                    End If
                    tbl = Nothing
                    ds.Dispose()
                    bEnableEvents = True
                    Me.Cursor = Cursors.Default
                Else
                    bEnableEvents = True
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            ds.Dispose()
            MessageBox.Show(String.Format("BarButtonItem3_ItemClick: {0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            bEnableEvents = True
            Me.Cursor = Cursors.Default

        End Try
    End Sub
#End Region

End Class
