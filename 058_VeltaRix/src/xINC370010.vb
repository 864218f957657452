' Builds a monthly report filtered by a list of RFC values. The user pastes RFCs into a grid with
' Ctrl+V. They collect in a two-column DataTable that the grid binds to, and the user can remove
' single rows through the delete column or clear them all. On load the form fills the year and
' month pickers. The first toolbar button joins the grid's RFCs into one comma-separated string
' and passes it, with the chosen month and year, to GeneraReporte, which looks up the report by
' key and runs it.
Imports GarreVel.EntityObjects
Imports GarreVel.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.eBook

Public Class xINC370010
    ''' <summary>
    ''' Backing table for the RFC grid, created on load; the paste handler appends to it and the
    ''' second toolbar button empties it.
    ''' </summary>
    Private dtRFC As DataTable
    Private NorberiaConfigInfo As CLS_NorberiaConfig_INFO
    Private NorberiaConfigBAL As CLS_NorberiaConfig_BAL


#Region "Metodos y funciones privadas"
    ''' <summary>
    ''' Both columns are added without a type, so they hold strings. This must run before any paste,
    ''' since the paste handler writes to dtRFC directly.
    ''' </summary>
    Public Sub InitDataTable()
        Try
            dtRFC = New DataTable()
            dtRFC.Columns.Add("rfc")
            dtRFC.Columns.Add("eliminar")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Offers seven years, from next year down to five years back, with the current year
    ''' preselected; the report button reads the chosen value with CType to Integer.
    ''' </summary>
    Public Sub setComboYear()
        Try

            If True Then
                With AnioComboBoxEdit
                    .Properties.Items.Add(Now.AddYears(1).Year)
                    .Properties.Items.Add(Now.Year)
                    .Properties.Items.Add(Now.AddYears(-1).Year)
                    .Properties.Items.Add(Now.AddYears(-2).Year)
                    .Properties.Items.Add(Now.AddYears(-3).Year)
                    .Properties.Items.Add(Now.AddYears(-4).Year)
                    .Properties.Items.Add(Now.AddYears(-5).Year)
                    .EditValue = Now.Year
                End With
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The editor shows the same delete icon in all three check states, so the "eliminar" column
    ''' looks like a delete button rather than a checkbox; the click itself is handled in
    ''' RFCGridView_MouseDown.
    ''' </summary>
    Public Sub SetImage()
        Try
            Dim DelCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
            With DelCheckEdit
                .CheckStyle = CType(16, DevExpress.XtraEditors.Controls.CheckStyles)
                .ImageOptions.ImageChecked = My.Resources.Symbol_Delete_12x12
                .ImageOptions.ImageGrayed = My.Resources.Symbol_Delete_12x12
                .ImageOptions.ImageUnchecked = My.Resources.Symbol_Delete_12x12

                .Name = "DelCheckEdit"
            End With

            RFCGridControl.RepositoryItems.Add(DelCheckEdit)
            If RFCGridView.Columns.ColumnByFieldName("eliminar") IsNot Nothing Then
                RFCGridView.Columns("eliminar").ColumnEdit = DelCheckEdit
            Else
                RFCGridView.Columns("eliminar").ColumnEdit = DelCheckEdit
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps 1 to 12 to Spanish month names; any other number, such as 0 or 13, falls through the
    ''' Select and returns an empty string.
    ''' </summary>
    Public Function setComboMonth(Mes As Integer) As String
        Dim MesName As String = String.Empty
        Try

            Select Case Mes
                Case 1
                    MesName = "Enero"
                Case 2
                    MesName = "Febrero"
                Case 3
                    MesName = "Marzo"
                Case 4
                    MesName = "Abril"
                Case 5
                    MesName = "Mayo"
                Case 6
                    MesName = "Junio"
                Case 7
                    MesName = "Julio"
                Case 8
                    MesName = "Agosto"
                Case 9
                    MesName = "Septiembre"
                Case 10
                    MesName = "Octubre"
                Case 11
                    MesName = "Noviembre"
                Case 12
                    MesName = "Diciembre"
            End Select
            Return MesName
        Catch ex As Exception
            Return MesName
        End Try
    End Function

    ''' <summary>
    ''' Rfcs is the comma-joined list built by the first toolbar button; the status caption is shown
    ''' while the report is requested and cleared after either outcome.
    ''' </summary>
    Public Sub GeneraReporte(Anio As Integer, Mes As Integer, Rfcs As String)
        Try
            ProgramMessageBarStaticItem.Caption = "Generando reporte espere por favor..."
            ' The parameters are positional: RFC list first, then month, then year, and
            ' PerformReport receives them in this order.
            Dim MyParameters As New ArrayList
            MyParameters.Add(Rfcs)
            MyParameters.Add(Mes)
            MyParameters.Add(Anio)
            Dim business As New CLS_ReportBAL()

            Dim ReportInfo As New CLS_ReportInfo()
            ReportInfo = business.GetReport("CONCILIANOMINASPORMES")
            ' A missing report, or one whose Id is 0 or below, only produces an information
            ' message and nothing is run.
            If (Not ReportInfo Is Nothing) AndAlso ReportInfo.Id > 0 Then
                Try
                    Dim oCLS_report = New CLS_Report()
                    oCLS_report.connectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                    ' Failures while running the report are shown to the user with the exception
                    ' text, unlike the outer Catch, which shows nothing.
                    oCLS_report.PerformReport(ReportInfo.Id, MyParameters, 0)
                Catch ex As Exception
                    MessageBox.Show(String.Format("No ha sido posible generar el reporte.{0}{1}", vbCrLf, ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Else
                MessageBox.Show(String.Format("No ha sido posible crear el reporte.{0}No se realizará ninguna acción.", vbCrLf), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ProgramMessageBarStaticItem.Caption = ""


        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Setup order: attach the delete editor, create the table, fill the pickers, then select the
    ''' current month.
    ''' </summary>
    Private Sub xINC370010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            SetImage()
            InitDataTable()
            setComboYear()
            ' The month index is zero-based, so the current month number minus one selects it; the
            ' report button adds the one back, e.g. March gives index 2 and Mes 3.
            MesComboBoxEdit.SelectedIndex = Now.Month - 1

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Ctrl+V replaces the grid's own paste: clipboard text is split on CR and LF with empty pieces
    ''' dropped, so Windows line endings and blank lines produce no rows.
    ''' </summary>
    Private Sub GridControl1_ProcessGridKey(sender As Object, e As KeyEventArgs) Handles RFCGridControl.ProcessGridKey
        Try
            If e.KeyCode = Keys.V AndAlso e.Control Then
                Dim clipBoardData As IDataObject = Clipboard.GetDataObject()
                If clipBoardData.GetDataPresent(DataFormats.Text) Then

                    Dim DataText As String = clipBoardData.GetData(DataFormats.Text).ToString
                    Dim charsToremove() As Char = {vbCr, vbLf}
                    Dim arrRFC() As String = DataText.Split(charsToremove, StringSplitOptions.RemoveEmptyEntries)
                    For Each RFCS As String In arrRFC
                        ' Pieces of 15 characters or more are skipped; shorter ones are appended
                        ' with no duplicate check, so pasting the same list twice doubles the
                        ' rows.
                        If RFCS.Length < 15 And RFCS IsNot Nothing Then
                            Dim dr As DataRow = dtRFC.NewRow
                            If Not dr Is Nothing Then
                                dr("rfc") = RFCS
                                dr("eliminar") = True
                                dtRFC.Rows.Add(dr)
                            End If
                        End If
                    Next
                    ' The grid is bound only once the table has rows; later pastes add to the same
                    ' bound table.
                    If dtRFC.Rows.Count > 0 Then
                        RFCGridControl.DataSource = dtRFC
                    End If
                    ' Marking the key handled stops the grid from also pasting the text into the
                    ' focused cell.
                    e.SuppressKeyPress = True
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub


    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            Dim Anio As Integer = CType(AnioComboBoxEdit.EditValue, Integer)
            Dim Mes As Integer = MesComboBoxEdit.SelectedIndex + 1
            Dim Rfcs As String = String.Empty
            ' A nonzero row count converts to True; with an empty grid no report is requested.
            If RFCGridView.RowCount Then
                For index As Integer = 0 To RFCGridView.RowCount - 1
                    ' A comma follows every value but the last, so rows "A", "B", "C" give
                    ' "A,B,C", and a single row gives just "A".
                    Rfcs += String.Format("{0}{1}", RFCGridView.GetRowCellValue(index, RFCGridView.Columns("rfc")).ToString, If((RFCGridView.RowCount > 1) And (index <> RFCGridView.RowCount - 1), ",", ""))
                Next
                GeneraReporte(Anio, Mes, Rfcs)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The click is hit-tested; only a click inside a row cell of the delete column asks for
    ''' confirmation.
    ''' </summary>
    Private Sub RFCGridView_MouseDown(sender As Object, e As MouseEventArgs) Handles RFCGridView.MouseDown
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim ee As DevExpress.Utils.DXMouseEventArgs = CType(e, DevExpress.Utils.DXMouseEventArgs)
            Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(e.Location)

            If info.InRowCell Then
                ' Both spellings of the field name are accepted.
                If info.Column.FieldName = "Eliminar" OrElse info.Column.FieldName = "eliminar" Then
                    bEnableEvents = True
                    RFCGridView.FocusedRowHandle = info.RowHandle
                    RFCGridView.FocusedColumn = info.Column
                    ' Pending messages are processed so the new focus is painted before the modal
                    ' confirmation opens.
                    Application.DoEvents()
                    If MessageBox.Show(String.Format("¿Eliminar el rfc [{0}]?", RFCGridView.GetRowCellValue(info.RowHandle, RFCGridView.Columns("rfc")).ToString), "Eliminar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Deleting through the view also removes the row from dtRFC, which the
                        ' grid is bound to.
                        RFCGridView.DeleteRow(info.RowHandle)
                    End If
                    RFCGridView.ClearSelection()
                End If

            End If

        Catch ex As Exception
            Me.Cursor = Cursors.Default
        End Try
        ' This runs after both the normal and the caught-exception paths, so the wait cursor does
        ' not outlast the handler.
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Unbinds the grid and empties dtRFC. AcceptChanges drops pending row states, so the next
    ''' paste starts from an empty table and binds it again.
    ''' </summary>
    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        RFCGridControl.DataSource = Nothing
        dtRFC.Rows.Clear()
        dtRFC.AcceptChanges()
    End Sub
End Class
