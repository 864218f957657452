' Shows a DataTable comparing TimbresSAT with TimbresEsperados per employee in a DevExpress grid,
' and lets the user drill into one employee's month or re-query the totals with or without
' viaticos. The opener sets Anio, Mes, dtRes and optionally the concept filters before the form
' loads. The Load handler binds dtRes, adds column totals and creates CallBack and Splash, so
' every later handler expects Load to have run. Queries run on threads started through CallBack,
' and CLS_ReciboNomina_BAL reports back through the GralCallBack event, which
' CallBack_GralCallBack turns into splash updates, a rebound grid or a child dialog.
Imports GarreVel.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.MINETRA.WinForms

Public Class xINC460010

    ''' <summary>
    ''' Created anew before each query; the thread lambdas read this field when the thread runs, not
    ''' when it is started.
    ''' </summary>
    Private ReciboBAL As CLS_ReciboNomina_BAL
    ''' <summary>
    ''' Created in Load; every background step started by this form reports through its GralCallBack
    ''' event.
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash

    ''' <summary>
    ''' Anio and Mes are set by the opener and passed to every query this form starts.
    ''' </summary>
    Private _Anio As Integer
    Private _Mes As Integer
    ''' <summary>
    ''' Read once, in Load; assigning it after the form has loaded does not rebind the grid.
    ''' </summary>
    Private _dtRes As DataTable
    Private _CveConcepto As String
    Private _TipoConcepto As String

    Public Property Anio As Integer
        Get
            Return _Anio
        End Get
        Set(value As Integer)
            _Anio = value
        End Set
    End Property

    Public Property Mes As Integer
        Get
            Return _Mes
        End Get
        Set(value As Integer)
            _Mes = value
        End Set
    End Property

    Public Property dtRes As DataTable
        Get
            Return _dtRes
        End Get
        Set(value As DataTable)
            _dtRes = value
        End Set
    End Property

    ''' <summary>
    ''' When blank or whitespace, this and TipoConcepto are sent to the business layer as empty
    ''' strings.
    ''' </summary>
    Public Property CveConcepto As String
        Get
            Return _CveConcepto
        End Get
        Set(value As String)
            _CveConcepto = value
        End Set
    End Property

    Public Property TipoConcepto As String
        Get
            Return _TipoConcepto
        End Get
        Set(value As String)
            _TipoConcepto = value
        End Set
    End Property
    ''' <summary>
    ''' Dispatches on e.Response.StepCustom; an unrecognised step does nothing, and any exception is
    ''' rethrown with this method's name prefixed to its message.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    ' Resets progress to 0 and restores the default captions before hiding, so the
                    ' next Show starts from a clean state.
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
                Case "FINISHED"
                    Splash.Hide()
                Case "OPENTOTNOM"
                    Splash.Hide()

                    ' Clearing first makes the grid release the old table before the new one is
                    ' bound. Summaries, the hidden NumViaticos column and the check-box editors
                    ' are set up only in Load and ImgColEstatus.
                    GridControlTopNomDet.DataSource = Nothing

                    GridControlTopNomDet.DataSource = e.Response.TableValue

                Case "OPENRESUMEXML"
                    Splash.Hide()

                    ' Opened modally and disposed once it closes; it receives Anio but not Mes.
                    Dim rc As New xINC440010
                    rc.dtRes = e.Response.TableValue
                    rc.Anio = Anio
                    rc.TipoConcepto = -1
                    rc.ShowDialog()
                    rc.Dispose()

                Case "INITWS"
                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")
                Case "PROCESWS"
                    ' PROCESWS steps update the splash in place, so it must already be visible
                    ' from an earlier INITWS step.
                    Splash.SetDescription(e.Response.MssgDet)
                    Splash.SetProgressValue(e.Response.IntValue)
                Case "PROCESWSFIN"
                    Splash.Hide()
                    MessageBox.Show("Proceso terminado")
            End Select

        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the check glyphs of the Estatus and EstatusTrabajador columns when present: checked
    ''' shows a check mark, while unchecked and grayed both show the delete symbol. Each editor is
    ''' added to RepositoryItems, so the grid holds it, and each call adds new editors.
    ''' </summary>
    Sub ImgColEstatus()
        Try
            If GridViewTopNomDet.Columns.ColumnByFieldName("Estatus") IsNot Nothing Then
                Dim checkbox As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
                checkbox.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.UserDefined

                checkbox.ImageOptions.ImageChecked = My.Resources.Symbol_Check
                checkbox.ImageOptions.ImageGrayed = My.Resources.Symbol_Delete_12x12
                checkbox.ImageOptions.ImageUnchecked = My.Resources.Symbol_Delete_12x12

                checkbox.Name = "Estatus"
                GridControlTopNomDet.RepositoryItems.Add(checkbox)

                If GridViewTopNomDet.Columns.ColumnByFieldName("Estatus") IsNot Nothing Then
                    GridViewTopNomDet.Columns("Estatus").ColumnEdit = checkbox
                Else
                    GridViewTopNomDet.Columns("ESTATUS").ColumnEdit = checkbox
                End If
            End If

            If GridViewTopNomDet.Columns.ColumnByFieldName("EstatusTrabajador") IsNot Nothing Then
                Dim checkbox As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
                checkbox.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.UserDefined

                checkbox.ImageOptions.ImageChecked = My.Resources.Symbol_Check
                checkbox.ImageOptions.ImageGrayed = My.Resources.Symbol_Delete_12x12
                checkbox.ImageOptions.ImageUnchecked = My.Resources.Symbol_Delete_12x12

                checkbox.Name = "EstatusTrabajador"
                GridControlTopNomDet.RepositoryItems.Add(checkbox)

                If GridViewTopNomDet.Columns.ColumnByFieldName("EstatusTrabajador") IsNot Nothing Then
                    GridViewTopNomDet.Columns("EstatusTrabajador").ColumnEdit = checkbox
                Else
                    GridViewTopNomDet.Columns("ESTATUSTRABAJADOR").ColumnEdit = checkbox
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' CallBack, its handler and Splash are created here, before any button or double-click can
    ''' start a query.
    ''' </summary>
    Private Sub xINC460010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Me.Text = "Encontrados vs Esperados Detallado"
            FormNameBarStaticItem.Caption = "xINC460010"

            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me)

            ' A null or empty table leaves the grid unbound and skips all column setup below.
            If dtRes IsNot Nothing Then
                If dtRes.Rows.Count > 0 Then
                    GridControlTopNomDet.DataSource = dtRes

                    ' Each column is looked up by name; if one is absent, the exception skips the
                    ' remaining setup, including ImgColEstatus.
                    GridViewTopNomDet.Columns("TimbresSAT").Summary.Add(DevExpress.Data.SummaryItemType.Sum, "TimbresSAT", "{0:n0}")
                    GridViewTopNomDet.Columns("TimbresEsperados").Summary.Add(DevExpress.Data.SummaryItemType.Sum, "TimbresEsperados", "{0:n0}")
                    GridViewTopNomDet.Columns("Diferencia").Summary.Add(DevExpress.Data.SummaryItemType.Sum, "Diferencia", "{0:n0}")

                    ' NumViaticos stays in the bound data for the Excel export but is not shown.
                    GridViewTopNomDet.Columns("NumViaticos").Visible = False

                    ImgColEstatus()
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts the same per-employee query as BarButtonItem2, but only for a double-click that lands
    ''' on a data cell.
    ''' </summary>
    Private Sub GridViewTopNomDet_DoubleClick(sender As Object, e As EventArgs) Handles GridViewTopNomDet.DoubleClick
        Dim Result As Integer

        Try
            Dim eev As DevExpress.Utils.DXMouseEventArgs
            Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo

            eev = e
            ' Hit-testing the mouse position filters out clicks on headers, indicators or empty
            ' space, where InRowCell is False.
            info = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(eev.Location)

            If info.InRowCell Then
                Dim FieldName As String = info.Column.FieldName
                If FieldName IsNot Nothing Then

                    ReciboBAL = New CLS_ReciboNomina_BAL

                    ' The double-click has already focused the clicked row, so its handle
                    ' identifies the employee.
                    Result = GridViewTopNomDet.FocusedRowHandle

                    Dim NumEmpleado As String = GridViewTopNomDet.GetRowCellValue(Result, "NumEmpleadoSAT")
                    ' Anio and Mes are copied to locals so the thread uses their values from click
                    ' time. TipoConcepto and CveConcepto are read inside the lambda, for example "
                    ' " becomes "" and "P01" passes through unchanged.
                    Dim AnioConsulta As Integer = Anio
                    Dim MesConsulta As Integer = Mes

                    CallBack.RunMethod(New Threading.Thread(Sub()
                                                                ReciboBAL.GetNominaPorEmpleadoMes(CallBack, AnioConsulta, MesConsulta, NumEmpleado, If(Not String.IsNullOrWhiteSpace(TipoConcepto), TipoConcepto, ""), If(Not String.IsNullOrWhiteSpace(CveConcepto), CveConcepto, ""))
                                                            End Sub))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("GridViewTopNomDet_DoubleClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            ' The flag blocks a second export while one is running; Finally re-enables it and
            ' restores the cursor even if the export throws.
            If bEnableEvents = True Then
                bEnableEvents = False
                Cursor = Cursors.WaitCursor
                If GridViewTopNomDet.RowCount > 0 Then
                    ' Exports whatever the grid view shows, so RowCount counts rows after any
                    ' filtering.
                    LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlTopNomDet)
                Else
                    MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItem2_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        Dim Result As Integer

        Try

            Result = GridViewTopNomDet.FocusedRowHandle

            ' Negative handles are excluded, such as group rows or no focused row, because they
            ' have no NumEmpleadoSAT cell to read.
            If Result >= 0 Then

                ReciboBAL = New CLS_ReciboNomina_BAL

                Dim NumEmpleado As String = GridViewTopNomDet.GetRowCellValue(Result, "NumEmpleadoSAT")
                Dim AnioConsulta As Integer = Anio
                Dim MesConsulta As Integer = Mes

                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ReciboBAL.GetNominaPorEmpleadoMes(CallBack, AnioConsulta, MesConsulta, NumEmpleado, If(Not String.IsNullOrWhiteSpace(TipoConcepto), TipoConcepto, ""), If(Not String.IsNullOrWhiteSpace(CveConcepto), CveConcepto, ""))
                                                        End Sub))
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItem2_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
    End Sub

    Private Sub BarButtonItem3_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        Try
            ReciboBAL = New CLS_ReciboNomina_BAL

            ' The caption doubles as the toggle state. It switches before the query starts, so it
            ' always names the next action, and any other caption starts nothing.
            If BarButtonItem3.Caption = "Incluir Viaticos" Then
                BarButtonItem3.Caption = "Excluir Viaticos"

                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ' Anio and Mes are read when the thread runs. True
                                                            ' is passed when the caption offered to include
                                                            ' viaticos, False when it offered to exclude them.
                                                            ReciboBAL.getTotNom(CallBack, Anio, Mes, 0, True)
                                                        End Sub))


            ElseIf BarButtonItem3.Caption = "Excluir Viaticos" Then
                BarButtonItem3.Caption = "Incluir Viaticos"

                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            ReciboBAL.getTotNom(CallBack, Anio, Mes, 0, False)
                                                        End Sub))
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
