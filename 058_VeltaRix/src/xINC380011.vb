' Lets the user pick a business, a year, a month and a radio option, runs payroll-receipt queries
' on background threads, and shows the returned summary in a grouped grid. Every query follows the
' same path: a handler reads the combos and calls CallBack.RunMethod with a new Thread that runs a
' CLS_ReciboNomina_BAL method. That method reports back through the GralCallBack event, and its
' StepCustom string decides whether the splash is shown, updated or hidden, the grid is filled, or
' a detail form is opened with the returned table. The Load handler has to run first, because it
' creates ProfileUser, CallBack and Splash and fills the combos that every later handler reads.
' The search and totals buttons create ReciboBAL, and the grid actions reuse the instance those
' buttons last created. Summary rows can be exported to Excel through CLS_Excel or through
' ExportarExcel.
Imports GarreVel.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports System.Threading

Public Class xINC380011


#Region "Variables"

    Private TempGridCheckMarksSelection As GridCheckBoxRowSelector
    ''' <summary>
    ''' Replaced by a new instance on each search and totals click. The thread lambdas read this
    ''' field when they run, not when they are built.
    ''' </summary>
    Private ReciboBAL As CLS_ReciboNomina_BAL
    Private ProfileUser As CLS_ProfileUser_BAL

    ''' <summary>
    ''' Created once in Load. Its GralCallBack event is the only way results from background work
    ''' reach this form.
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash

#End Region


    ''' <summary>
    ''' Business key: the text before the first "-" of the business combo, trimmed. For example,
    ''' "0012 - Name" gives "0012". It is re-read from the combo before each call that uses it, and
    ''' the lambdas read the field when their thread runs.
    ''' </summary>
    Dim Empresa As String = String.Empty
    ''' <summary>
    ''' Fills the business combo from ProfileUser.GetBusiness for the logged-in user, so ProfileUser
    ''' must already exist; Load creates it just before calling this. When the table has no rows,
    ''' nothing is added or selected and the combo stays empty. Any error is shown in a message box.
    ''' </summary>
    Private Sub LoadEmpresas()
        Dim table As DataTable
        Try

            table = ProfileUser.GetBusiness(gUsuario.Login)

            If table.Rows.Count > 0 Then
                For Each row As DataRow In table.Rows
                    ' Each item takes the form "cve153 - txt204". Handlers rebuild the key by
                    ' splitting on "-", so only the part before the first dash counts as the key.
                    Me.ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", row.Item("cve153"), row.Item("txt204")))
                Next
                Me.ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Llenar los combos de fechas
    ''' </summary>
    Public Sub LoadCombos()
        ' The year list holds the current year and the six before it, newest first: in year Y it
        ' holds Y, Y-1 … Y-6. Any error is swallowed and leaves the combos partly filled.
        Try


            ComboBoxEditYear.Properties.Items.Add(Now.Year)
            ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-1).Year)
            ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-2).Year)
            ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-3).Year)
            ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-4).Year)
            ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-5).Year)
            ComboBoxEditYear.Properties.Items.Add(Now.AddYears(-6).Year)

            ' Selects the current year, the same value as the first item added.
            ComboBoxEditYear.EditValue = Now.Year
            ' Month combo positions are zero-based, so month 1 maps to index 0. The handlers add 1
            ' back to get a 1–12 month.
            ComboBoxEditMonth.SelectedIndex = Now.Month - 1

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes each table of dsXls to its own worksheet, named after the table's TableName, and
    ''' saves the workbook to FileName. It returns False without writing anything when dsXls is
    ''' Nothing or FileName is blank, and True once the file is saved (and opened, if AbrArchs is
    ''' set). Any failure is rethrown as a plain Exception whose message is prefixed with
    ''' "ExportarExcel: ", so callers see only the message text.
    ''' </summary>
    Public Function ExportarExcel(ByVal dsXls As DataSet, ByVal FileName As String, ByVal AbrArchs As Boolean) As Boolean
        Try
            ' `And` evaluates both operands, but neither one can throw here.
            If (dsXls IsNot Nothing) And Not String.IsNullOrWhiteSpace(FileName) Then
                Using libro As New ClosedXML.Excel.XLWorkbook
                For Each dt As DataTable In dsXls.Tables
                    Dim hoja As ClosedXML.Excel.IXLWorksheet
                    hoja = libro.Worksheets.Add(dt.TableName)

                    hoja.Range(1, 1, 1, dt.Columns.Count)

                    Dim rango As ClosedXML.Excel.IXLRange
                    ' Row 1 will hold the headers written by InsertTable, so data occupies rows 2
                    ' to Count+1. Number formatting starts at column 3, leaving the first two
                    ' columns as they are. For 10 rows and 6 columns the range is C2:F11.
                    rango = hoja.Range(2, 3, dt.Rows.Count + 1, dt.Columns.Count)
                    ' ClosedXML 0.105 no tiene DataType que asignar: el tipo lo da el valor (los números del DataTable llegan como Number).
                    rango.Style.NumberFormat.Format = "###,##0.00"

                    ' InsertTable writes the header row and then the rows starting at A1, which
                    ' matches the row arithmetic used for the range above.
                    hoja.Worksheet.Cell(1, 1).InsertTable(dt)
                    hoja.Worksheet.Columns.AdjustToContents()
                Next

                ' Saved inside the Using block, because the workbook is disposed when the block
                ' ends.
                libro.SaveAs(FileName)
                End Using

                If AbrArchs = True Then
                    ' Opens the saved file with the application the shell associates with its
                    ' extension.
                    System.Diagnostics.Process.Start(FileName)
                End If
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw New Exception(String.Format("ExportarExcel: {0}", ex.Message))
        End Try
    End Function

#Region "CallBacks"

    ''' <summary>
    ''' Dispatches each background report on its StepCustom string. Steps that match no case, and
    ''' the cases TOTAL, PROCESS and PROCESWSUPDATE, do nothing. Each OPEN* step hides the splash
    ''' and then opens a modal form fed with TableValue, so this handler blocks until that form is
    ''' closed. Any exception is rethrown with a "CallBack_GralCallBack:" prefix.
    ''' </summary>
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try

            Select Case e.Response.StepCustom
                Case "ERROR"
                    'Si hubo error mandamos la excepcion 
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                    Splash.Hide()
                Case "Load"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "MESAGGE"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "CLOSE"
                    Splash.Hide()
                    MessageBox.Show("XML Exportados")
                Case "TOTAL"

                Case "PROCESS"

                Case "FINISHED"
                    Splash.Hide()
                    ' FINISHED is the only step that fills the summary grid. Groups are expanded
                    ' so every row is visible straight away.
                    Me.GridControlResumen.DataSource = e.Response.TableValue
                    Me.GridViewResumen.ExpandAllGroups()
                Case "OPENXML"
                    Splash.Hide()
                    Dim xml As New xINC390010
                    xml.dtRes = e.Response.TableValue
                    ' Year and month are read from the combos when the step arrives, not when the
                    ' request started. A selection changed in the meantime is what gets passed.
                    xml.Anio = CInt(Me.ComboBoxEditYear.EditValue)
                    xml.CveConcepto = e.Response.StrValue
                    xml.ShowDialog()
                Case "OPENLAYOUT"
                    Splash.Hide()
                    Dim layout As New xINC420010
                    layout.CveConcepto = e.Response.StrValue
                    layout.dtRes = e.Response.TableValue
                    layout.ShowDialog()
                Case "OPENTOTNOM"
                    Splash.Hide()
                    Dim TotNomDetalle As New xINC450010
                    ' The zero-based index plus one gives the month as 1–12.
                    TotNomDetalle.Mes = Me.ComboBoxEditMonth.SelectedIndex + 1
                    TotNomDetalle.Anio = CInt(Me.ComboBoxEditYear.EditValue)
                    TotNomDetalle.dtRes = e.Response.TableValue
                    TotNomDetalle.ShowDialog()
                Case "OPENVARIACION"
                    Splash.Hide()
                    Dim frmIncidencias As New xINC400010
                    ' StrValue is expected to hold five dash-separated parts: year, month, type,
                    ' SAT key and concept key. The first three go through CInt. With fewer parts,
                    ' or non-numeric ones, the handler throws and the exception is rethrown.
                    Dim array As String() = e.Response.StrValue.Split("-")
                    frmIncidencias.dtRes = e.Response.TableValue
                    frmIncidencias.Anio = CInt(array(0))
                    frmIncidencias.Mes = CInt(array(1))
                    frmIncidencias.TipoConcepto = CInt(array(2))
                    frmIncidencias.CveSAT = array(3)
                    frmIncidencias.CveConcepto = array(4)
                    frmIncidencias.ShowDialog()
                Case "OPENTOTALES"
                    Splash.Hide()
                    Dim frmIncidencias As New xINC410010
                    frmIncidencias.Anio = CInt(Me.ComboBoxEditYear.EditValue)
                    frmIncidencias.Mes = Me.ComboBoxEditMonth.SelectedIndex
                    frmIncidencias.dtRes = e.Response.TableValue
                    frmIncidencias.ShowDialog()
                Case "OPENISREMP"
                    Splash.Hide()
                    Dim frmIsremp As New xINC480010
                    frmIsremp.Anio = CInt(Me.ComboBoxEditYear.EditValue)
                    frmIsremp.Mes = Me.ComboBoxEditMonth.SelectedIndex
                    frmIsremp.dtRes = e.Response.TableValue
                    frmIsremp.ShowDialog()
                Case "INITWS"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "PROCESWS"
                    ' PROCESWS updates the splash text and sets its progress from IntValue,
                    ' without showing or hiding it.
                    Splash.SetDescription(e.Response.MssgDet)
                    Splash.SetProgressValue(e.Response.IntValue)
                Case "PROCESWSUPDATE"
                Case "PROCESWSFIN"
                    Splash.Hide()
                    MessageBox.Show("Proceso terminado")
            End Select

        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Setup order matters. ProfileUser must exist before LoadEmpresas, and the GralCallBack
    ''' handler must be attached before any button starts a thread. Errors are swallowed, so the
    ''' form can open half initialised.
    ''' </summary>
    Private Sub xINC380011_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = "Reporte Detalles Concepto"
            FormNameBarStaticItem.Caption = "xINC380010"

            'Instanciamos la nueva clase para busquedas
            ProfileUser = New CLS_ProfileUser_BAL

            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            ' The splash is bound to this form and reused for every background operation.
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Default)

            LoadEmpresas()
            LoadCombos()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts the summary query. Year, month and radio index are copied into locals, so the thread
    ''' sees the values as they were at the click. The radio's zero-based index is passed unchanged
    ''' as the type. An empty year combo makes CInt throw, and that error is silently swallowed.
    ''' </summary>
    Private Sub SimpleButtonBuscar_Click(sender As Object, e As EventArgs) Handles SimpleButtonBuscar.Click
        Try
            ReciboBAL = New CLS_ReciboNomina_BAL

            Dim tipo As Integer = Me.RadioGroup1.SelectedIndex
            Dim anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
            Dim mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1

            ' If the business combo is empty, Text is "", so the key becomes an empty string
            ' rather than an error.
            Dim arreglo() As String = Me.ComboBoxEditBusiness.Text.Split("-")
            Empresa = arreglo(0).Trim

            CallBack.RunMethod(New Thread(Sub() ReciboBAL.GetResumen_XML_LAYOUT(CallBack, anio, mes, tipo, Empresa)))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Requests the XML detail for the focused summary row, using the ReciboBAL created by the
    ''' search that filled the grid. Nothing happens when the grid is empty. A null cell makes CStr
    ''' throw, and the Catch below swallows it.
    ''' </summary>
    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            If Me.GridViewResumen.RowCount > 0 Then
                Dim Anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
                Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1

                Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                If rowHandle >= 0 Then
                    Dim Concepto As String = String.Empty
                    Dim CveConcepto As String = CStr(Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc))
                    Dim CveSAT As String = CStr(Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT))

                    Dim array As String() = CveConcepto.Split("-")
                    Dim arraySAT As String() = CveSAT.Split("-")


                    ' The concept key is taken only when the cell contains a dash: "101-Salary"
                    ' gives "101", while a plain "101" leaves Concepto empty and leads to the
                    ' message below.
                    If array.Length > 1 Then
                        If Not String.IsNullOrEmpty(array(0)) Then
                            Concepto = array(0)
                        End If
                    End If

                    ' Unlike the concept, the SAT value keeps its whole text when it has no dash.
                    If arraySAT.Length > 1 Then
                        If Not String.IsNullOrEmpty(arraySAT(0)) Then
                            CveSAT = arraySAT(0)
                        End If
                    End If


                    If Not String.IsNullOrEmpty(Concepto) Then
                        Dim arreglo() As String = Me.ComboBoxEditBusiness.Text.Split("-")
                        Empresa = arreglo(0).Trim

                        CallBack.RunMethod(New Thread(Sub() ReciboBAL.GetRecibosXML_RESUMEN(CallBack, Anio, Mes, CveSAT, Concepto, Empresa)))
                    Else
                        MessageBox.Show("No se logró recuperar la clave del concepto", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    MessageBox.Show("Seleccione una fila valida", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' bEnableEvents acts as a re-entry guard while the export runs. The Finally block always sets
    ''' it back to True and restores the cursor, including on the path where the guard was already
    ''' off.
    ''' </summary>
    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        Try
            If Me.bEnableEvents Then
                Me.bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                If Me.GridViewResumen.RowCount > 0 Then
                    CLS_Excel.ExportAndOpenExcelFile(Me.GridControlResumen)
                Else
                    MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItem2_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            Me.bEnableEvents = True
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Hit-tests the double-click position, and reacts only when it lands on a data cell. Each of
    ''' three columns (variation, XML and layout) starts a different background query for the
    ''' focused row.
    ''' </summary>
    Private Sub GridViewResumen_DoubleClick(sender As Object, e As EventArgs) Handles GridViewResumen.DoubleClick
        Try
            Dim args As DevExpress.Utils.DXMouseEventArgs = CType(e, DevExpress.Utils.DXMouseEventArgs)
            Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            info = view.CalcHitInfo(args.Location)


            If info.InRowCell Then
                'Si se clickeo en La columna de Variacion mandamos llamar al proceso para traer sus incidencias.
                If info.Column.FieldName = GridColumnVAR.FieldName Then
                    Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                    ' Both cells are split without a length check. A cell with no dash makes the
                    ' index below throw, and the Catch at the end shows that error.
                    Dim CveSAT As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT.FieldName)
                    Dim Concepto As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc)
                    Dim tmpCveSAT As String = Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT.FieldName)
                    Dim tmpArreglo() As String = CveSAT.Split("-")
                    Dim tmpArreglo1() As String = Concepto.Split("-")

                    ' From a SAT cell "K-abCD", the part before the dash, "K", becomes tmpCveSAT.
                    ' The part after it, with its first two characters removed, becomes CveSAT:
                    ' "CD". If that part is shorter than two characters, Remove throws.
                    CveSAT = tmpArreglo(1)
                    tmpCveSAT = tmpArreglo(0)
                    Concepto = tmpArreglo1(0)
                    CveSAT = CveSAT.Remove(0, 2)

                    Dim Anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
                    Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
                    CallBack.RunMethod(New Thread(Sub() ReciboBAL.GetRecibosXML_RESUMENConcepto(CallBack, Anio, Mes, CveSAT, Concepto, tmpCveSAT)))

                End If

                ' Performs the same row parsing and the same GetRecibosXML_RESUMEN call as the
                ' toolbar XML button.
                If info.Column.FieldName = GridColumnXML.FieldName Then
                    If Me.GridViewResumen.RowCount > 0 Then
                        Dim Anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
                        Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1

                        Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                        If rowHandle >= 0 Then
                            Dim Concepto As String = String.Empty
                            Dim CveConcepto As String = CStr(Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc))
                            Dim CveSAT As String = CStr(Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT))

                            Dim array As String() = CveConcepto.Split("-")
                            Dim arraySAT As String() = CveSAT.Split("-")


                            If array.Length > 1 Then
                                If Not String.IsNullOrEmpty(array(0)) Then
                                    Concepto = array(0)
                                End If
                            End If

                            If arraySAT.Length > 1 Then
                                If Not String.IsNullOrEmpty(arraySAT(0)) Then
                                    CveSAT = arraySAT(0)
                                End If
                            End If


                            If Not String.IsNullOrEmpty(Concepto) Then
                                Dim arreglo() As String = Me.ComboBoxEditBusiness.Text.Split("-")
                                Empresa = arreglo(0).Trim

                                CallBack.RunMethod(New Thread(Sub() ReciboBAL.GetRecibosXML_RESUMEN(CallBack, Anio, Mes, CveSAT, Concepto, Empresa)))
                            Else
                                MessageBox.Show("No se logró recuperar la clave del concepto", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        Else
                            MessageBox.Show("Seleccione una fila valida", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                End If

                ' Uses the same parsing as the XML column, but calls GetResumeLayout with an empty
                ' string as its last argument.
                If info.Column.FieldName = GridColumnLayout.FieldName Then
                    Dim Anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
                    Dim Mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1

                    Dim rowHandle As Integer = Me.GridViewResumen.FocusedRowHandle
                    If rowHandle >= 0 Then
                        Dim Concepto As String = String.Empty
                        Dim CveConcepto As String = CStr(Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnConc))
                        Dim CveSAT As String = CStr(Me.GridViewResumen.GetRowCellValue(rowHandle, Me.GridColumnCatSAT))

                        Dim array As String() = CveConcepto.Split("-")
                        Dim arraySAT As String() = CveSAT.Split("-")


                        If array.Length > 1 Then
                            If Not String.IsNullOrEmpty(array(0)) Then
                                Concepto = array(0)
                            End If
                        End If

                        If arraySAT.Length > 1 Then
                            If Not String.IsNullOrEmpty(arraySAT(0)) Then
                                CveSAT = arraySAT(0)
                            End If
                        End If


                        If Not String.IsNullOrEmpty(Concepto) Then
                            Dim arreglo() As String = Me.ComboBoxEditBusiness.Text.Split("-")
                            Empresa = arreglo(0).Trim

                            ' Month and year are copied at the click. CveSAT holds the part before
                            ' the dash, or the whole cell when the cell has no dash.
                            CallBack.RunMethod(New Thread(Sub() ReciboBAL.GetResumeLayout(CallBack, Anio, Mes, CveSAT, Concepto, "")))
                        Else
                            MessageBox.Show("No se logró recuperar la clave del concepto", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("GridViewResumen_DoubleClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub BarButtonItemTotTimbrados_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemTotTimbrados.ItemClick
        Try
            Dim anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
            Dim mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
            ReciboBAL = New CLS_ReciboNomina_BAL

            ' Creates a fresh BAL and requests the stamped-payroll totals for the selected month,
            ' using the fixed arguments 1 and False.
            CallBack.RunMethod(New Thread(Sub() ReciboBAL.getTotNom(CallBack, anio, mes, 1, False)))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItemISREmp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemISREmp.ItemClick
        Try
            Dim anio As Integer = CInt(Me.ComboBoxEditYear.EditValue)
            Dim mes As Integer = Me.ComboBoxEditMonth.SelectedIndex + 1
            ReciboBAL = New CLS_ReciboNomina_BAL

            ' Creates a fresh BAL and requests the per-employee ISR data for the selected year and
            ' month.
            CallBack.RunMethod(New Thread(Sub() ReciboBAL.getISREmpleados(CallBack, anio, mes)))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Exports the summary grid through ExportarExcel and opens the file afterwards. The grid's
    ''' DataSource must be a DataTable, or the cast throws into the Catch. Nothing happens, and no
    ''' message appears, when the grid is empty or the guard is already off.
    ''' </summary>
    Private Sub BarButtonItem3_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        Dim ds As New DataSet
        Try
            If Me.bEnableEvents Then
                Me.bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                Dim DatosResumen As New DataTable
                If Me.GridViewResumen.RowCount > 0 Then
                    DatosResumen = CType(Me.GridControlResumen.DataSource, DataTable)
                    ' This renames the grid's own table, which becomes the worksheet name in
                    ' ExportarExcel.
                    DatosResumen.TableName = "ResumeNom"
                    ' A copy is added, so the grid's bound table never joins ds, which is disposed
                    ' below.
                    ds.Tables.Add(DatosResumen.Copy)
                    Dim Dia As New SaveFileDialog
                    ' Only .xlsx files are listed. The name chosen in the dialog is passed to
                    ' ExportarExcel as given.
                    Dia.Filter = "Archivos Excel (*.xlsx*)|*.xlsx"
                    If Dia.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' An export error ends up in the Catch below, which restores the
                        ' guard and the cursor and shows the message.
                        Call ExportarExcel(ds, Dia.FileName, True)
                    End If
                    DatosResumen = Nothing
                    ' Reached only when the grid has rows. The guard and the cursor are restored
                    ' right after, outside this If.
                    ds.Dispose()
                End If
                Me.bEnableEvents = True
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            ds.Dispose()
            MessageBox.Show(String.Format("BarButtonItem3_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
