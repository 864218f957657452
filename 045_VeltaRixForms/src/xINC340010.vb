' Lets the user pick a company and year, query payroll receipts through the business layer on a
' background thread, view one receipt's XML, and export selected receipts as XML files into a
' chosen folder. Background work runs through CallBack.RunMethod, and progress comes back as
' CLS_BackgroundResponseInfo events whose StepCustom value drives the splash and grid in
' CallBack_GralCallBack. ReciboBAL shares the same CallBack, so events raised inside the business
' layer reach that handler too. Selecting a company fills the year list, and a search uses the
' company key from the combo text plus the chosen year. Origen switches between per-company
' queries (1) and queries without a company key (0).
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.IO
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.GLOBAL
Imports DevExpress.XtraEditors
Public Class xINC340010
    Dim ReciboBAL As GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
    Dim TempGridCheckMarksSelection As LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector
    ''' <summary>
    ''' Read only when a search starts. Toggling it does not re-query, so the change shows only on
    ''' the next search.
    ''' </summary>
    Dim IsCancelledVisible As Boolean = False
    Dim CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Dim Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    Dim EmpresasBAL As GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
    Dim ProfileUser As GarreVel.BusinessLayer.CLS_ProfileUser_BAL
    ''' <summary>
    ''' Total set by the TOTAL event and used as the denominator for the PROCESS percentage.
    ''' </summary>
    Dim CountRows As Integer = 0
    ''' <summary>
    ''' Defaults to 1, so companies load on Load unless Origen is set to another value before the
    ''' form loads.
    ''' </summary>
    Dim m_Origen As Integer = 1
    Dim Empresa As String = String.Empty

    Public Property Origen() As Integer
        Get
            Return m_Origen
        End Get
        Set(ByVal value As Integer)
            m_Origen = value
        End Set
    End Property

    Private Sub xINC170010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ''**** Control que se utilizara para mostrar información durante un proceso *****
            CallBack = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            ''**** Control que mostrara el splash para espera de procesos *****
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(CType(Me, Control), LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Normal, DevExpress.Utils.HorzAlignment.Default)

            ''***** Clases de negocio *****
            EmpresasBAL = New GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
            ProfileUser = New GarreVel.BusinessLayer.CLS_ProfileUser_BAL
            ReciboBAL = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
            ' Sharing the form's callback lets events raised by the business layer reach
            ' CallBack_GralCallBack.
            ReciboBAL.CallBack = CallBack

            ''***** Objeto que servirá p'ara seleccionar registros con el selectionBox *****
            TempGridCheckMarksSelection = New GridCheckBoxRowSelector(Me.GridViewData)

            ''***** indicamos el nombre de la forma en la barra de estado para el mecanismo de ayuda *****
            Me.FormNameBarStaticItem.Caption = Me.Name
            ' Placeholder year. When LoadEmpresas selects the first company, the year list is
            ' rebuilt and index 0 replaces this text.
            Me.ComboBoxEditYear.Text = Date.Now.Year

            ' Setting SelectedIndex inside LoadEmpresas raises SelectedIndexChanged, which loads
            ' the years for that company.
            If m_Origen = 1 Then LoadEmpresas()

        Catch ex As Exception
            MessageBox.Show(String.Format("xINC170010_Load:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SimpleButtonBuscar_Click(sender As Object, e As EventArgs) Handles SimpleButtonBuscar.Click
        Try
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(CType(Me, Control), LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Normal, DevExpress.Utils.HorzAlignment.Default)
            ' Copied to a local so the background thread uses the value as it was at click time,
            ' even if the toggle changes during the query.
            Dim IsCancelled = Me.IsCancelledVisible
            ' CInt throws on the "No existe año de importación" placeholder. The Catch below turns
            ' that into a message box.
            Dim Ejercicio As Integer = CInt(Me.ComboBoxEditYear.Text)
            Dim EmpresaEntity As GarreVel.EntityObjects.CLS_DatosEmpresasInfo

            ' The combo text is built as "key - name" in LoadEmpresas, so the part before the
            ' first dash is the company key.
            Dim NameEmpresa() As String = Me.ComboBoxEditBusiness.Text.Split("-")
            Empresa = NameEmpresa(0).Trim()

            ' With Origen 0 an empty key is passed, so GetEntity is looked up with no company.
            If m_Origen = 0 Then Empresa = String.Empty

            EmpresaEntity = EmpresasBAL.GetEntity(Empresa)

            ' Runs the query off the UI thread. In CallBack_GralCallBack, the FINISHED branch is
            ' the one that binds a result table to the grid.
            CallBack.RunMethod(New System.Threading.Thread(Sub() ReciboBAL.GetRecibosDuplicados(Ejercicio, EmpresaEntity.RFC, IsCancelled)))

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemXML_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemXML.ItemClick
        ' Exactly one checked row is required. Zero or several checked rows fall through to the
        ' information message.
        If TempGridCheckMarksSelection IsNot Nothing AndAlso TempGridCheckMarksSelection.SelectedCount = 1 Then
            Using ViewXMLPDF As New xINV100010
                Dim dtDocumento As New DataTable

                dtDocumento.Columns.Add("UUID")
                dtDocumento.Columns.Add("XML")


                Dim dtrDocumento As DataRow
                dtrDocumento = dtDocumento.NewRow
                dtrDocumento("UUID") = TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")
                ' Fetches the XML by the selected row's UUID, using the current Origen to choose
                ' the source.
                dtrDocumento("XML") = ReciboBAL.GetXMLRecibo(TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID"), m_Origen)
                dtDocumento.Rows.Add(dtrDocumento)

                If dtDocumento.Rows.Count > 0 Then
                    ViewXMLPDF.Data = dtDocumento
                    ViewXMLPDF.ShowDialog()
                End If
                dtDocumento.Dispose()
            End Using
        Else
            MessageBox.Show("Solo debe seleccionar un Xml para poder visualizarlo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub BarButtonItemDownload_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemDownload.ItemClick
        ' Guards against re-entry while this handler runs. The Finally block restores the flag
        ' even when Exit Sub leaves early.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ' A determinate splash is used so the PROCESS events can drive a percentage bar.
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(CType(Me, Control), LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.DeterminateProgress, DevExpress.Utils.HorzAlignment.Default)
            Try
                If Me.TempGridCheckMarksSelection.SelectedCount = 0 Then
                    MessageBox.Show("No se ha seleccionado ninguna Factura para Exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf Me.TempGridCheckMarksSelection.SelectedCount > 0 Then
                    If MessageBox.Show("¿Desea exportar los XML seleccionados?.", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Dim Uuids As String
                        Dim Path As String
                        Dim RecibosSelect As DataTable

                        Using FolderBrowserDialog1 As New FolderBrowserDialog
                        ' Show the FolderBrowserDialog.
                        FolderBrowserDialog1.ShowDialog()

                        If String.IsNullOrEmpty(FolderBrowserDialog1.SelectedPath) Then
                            MessageBox.Show("No seleccionó ningún directorio para guardar la información, favor de verificar")
                            Exit Sub
                        End If

                        Splash.Show("Exportando XML(s)", "")

                        RecibosSelect = New DataTable
                        RecibosSelect.Columns.Add(New DataColumn("UUID", System.Type.GetType("System.String")))

                        Uuids = String.Empty

                        'Descargar los UUIDS seleccionados
                        For idx As Integer = 0 To Me.TempGridCheckMarksSelection.SelectedCount - 1
                            ' The UUIDs are copied into a separate table before Finally clears the
                            ' grid selection, so the background thread does not depend on the
                            ' selection.
                            RecibosSelect.Rows.Add(Me.TempGridCheckMarksSelection.GetSelectedRow(idx).Row("UUID"))
                        Next

                        Dim dv As DataView = New DataView(RecibosSelect)
                        ' ToTable with distinct=True keeps one row per UUID. If the same UUID is
                        ' checked twice, only one file is written.
                        RecibosSelect = dv.ToTable(True, "UUID")
                        Path = FolderBrowserDialog1.SelectedPath
                        ' Only starts the thread. Finally then runs right away, so the selection
                        ' is cleared and events are re-enabled while the export is still in
                        ' progress.
                        CallBack.RunMethod(New System.Threading.Thread(Sub() Me.Descargar(Uuids, Origen, Path, RecibosSelect)))
                        End Using

                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                TempGridCheckMarksSelection.ClearSelection()
                Me.SetProgramMessage("")
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The m_Origen parameter hides the field of the same name and receives Origen converted to
    ''' String. The incoming Uuids is ignored because it is reset below.
    ''' </summary>
    Sub Descargar(ByVal Uuids As String, ByVal m_Origen As String, ByVal Path As String, ByVal RecibosSelect As DataTable)
        Try
            ''**** Indicamos el número total de procesos ****
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "TOTAL", .IntValue = RecibosSelect.Rows.Count})

            'OBTIENE EL XML DE LA FACTURA
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROCESS", .MssgDet = "Consultado recibos"})

            Uuids = String.Empty
            Dim contador As Int32 = 0
            Dim Repeticiones As Int32 = 0

            ' Builds a comma-separated list of quoted UUIDs such as 'a','b'. The list is sent to
            ' DescargarXML whenever the counter hits 2000, then restarted.
            For Each item As DataRow In RecibosSelect.Rows
                Uuids += IIf(Uuids.Length = 0, "", ",")
                Uuids += String.Format("'{0}'", item("UUID"))
                ' The check happens before the increment. For 4500 UUIDs, two batches are sent
                ' inside the loop and the remainder goes in the call after it.
                If contador = 2000 Then
                    DescargarXML(Uuids, m_Origen, Path, Repeticiones, RecibosSelect.Rows.Count)
                    ' The batch number becomes the progress offset in DescargarXML.
                    Repeticiones += 1
                    contador = 0
                    Uuids = String.Empty
                End If
                contador += 1
            Next

            ' Sends whatever remains after the last full batch.
            DescargarXML(Uuids, m_Origen, Path, Repeticiones, RecibosSelect.Rows.Count)

            ''***** Ocultamos el control de progreso *****
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "CLOSE"})

        Catch ex As Exception
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Writes each returned receipt's XmlSat content to "&lt;UUID&gt;.xml" in Path, overwriting a
    ''' file with the same name. Errors are reported through an ERROR event instead of being thrown.
    ''' </summary>
    Sub DescargarXML(ByVal Uuids As String, ByVal m_Origen As String, ByVal Path As String, ByVal Repet As Integer, ByVal top As Integer)
        Try

            ' Progress offset for this batch. For Repet=1, the first row reports 2000+0+1 = 2001.
            Dim n As Integer = 2000 * Repet
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROCESS", .MssgDet = "Consultado recibos", .IntValue = n})
            'DESCARGAR FACTURAS

            Dim Recibos As DataTable = ReciboBAL.GetXMLRecibos(Uuids, m_Origen)
            Dim mXMLDoc As New Xml.XmlDocument

            For idx As Integer = 0 To Recibos.Rows.Count - 1
                Dim strFactura As String = Recibos.Rows(idx).Item("UUID")
                CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROCESS", .MssgDet = strFactura, .IntValue = n + idx + 1})
                Dim strFacturaXMLName As String = String.Format("{0}.xml", strFactura)

                ' LoadXml parses the stored text, so malformed XML throws and ends this batch
                ' through the ERROR event.
                mXMLDoc.LoadXml(Recibos.Rows(idx).Item("XmlSat"))
                mXMLDoc.Save(System.IO.Path.Combine(Path, strFacturaXMLName))

            Next
        Catch ex As Exception
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try
    End Sub


    Private Sub GridViewData_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridViewData.RowStyle
        ' Negative handles belong to non-data rows such as group rows, which have no Cancelado
        ' cell to read.
        If e.RowHandle >= 0 Then
            Dim row As Integer = Convert.ToInt32(GridViewData.GetRowCellValue(e.RowHandle, GridViewData.Columns("Cancelado")))
            ' A Cancelado value of 1 marks a cancelled receipt, painted with a salmon-to-seashell
            ' gradient.
            If (row = 1) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
        End If
    End Sub

    Private Sub BarButtonItemCancel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick
        If Me.IsCancelledVisible Then
            Me.BarButtonItemCancel.Caption = "Mostrar Cancelados"
            Me.IsCancelledVisible = False
        Else
            Me.BarButtonItemCancel.Caption = "Ocultar Cancelados"
            Me.IsCancelledVisible = True
        End If
        ' Clears the selection so checked rows do not carry over to results of a different kind.
        Me.TempGridCheckMarksSelection.ClearSelection()
        Me.GridControlData.RefreshDataSource()

    End Sub

    Private Sub LoadEmpresas()
        Dim tb As DataTable

        Try
            ' Companies come from the logged-in user's profile. Each row becomes "cve153 -
            ' txt204", the format the search splits on.
            tb = ProfileUser.GetBusiness(gUsuario.Login)

            If tb.Rows.Count > 0 Then
                For Each row As DataRow In tb.Rows
                    Me.ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", row("cve153"), row("txt204")))
                Next
                ' Selecting index 0 raises SelectedIndexChanged, which loads that company's years.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            ' StepCustom picks the UI action. Values that match no case are ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    ' Resets the bar to 0 and shows, then hides, the splash so the next run starts
                    ' from a clean state.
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
                    CountRows = e.Response.IntValue

                Case "PROCESS"
                    Splash.SetDescription(e.Response.MssgDet)
                    ' Math.Max keeps the divisor at least 1 before TOTAL arrives. With CountRows
                    ' 500 and IntValue 125, the bar shows 25.
                    Dim Porcentaje As Double = (100 * e.Response.IntValue) / Math.Max(1, CountRows)
                    Splash.SetProgressValue(Convert.ToInt32(Math.Round(Porcentaje)))

                Case "FINISHED"
                    Splash.Hide()
                    ' Binds the table delivered by the background query to the grid.
                    Me.GridControlData.DataSource = e.Response.TableValue

            End Select
        Catch ex As Exception
            ' The error is rethrown with a prefix rather than shown here.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Dim empresa As String = String.Empty
        Dim tb As DataTable
        Dim NameEmpresa() As String
        Dim EmpresaEntity As GarreVel.EntityObjects.CLS_DatosEmpresasInfo

        Try

            NameEmpresa = Me.ComboBoxEditBusiness.Text.Split("-")
            empresa = NameEmpresa(0).Trim()

            EmpresaEntity = EmpresasBAL.GetEntity(empresa)
            ' A fresh business object is created here without a callback, since GetYearImport's
            ' result is used directly.
            tb = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL().GetYearImport(EmpresaEntity.RFC)

            Me.ComboBoxEditYear.Properties.Items.Clear()

            If tb.Rows.Count > 0 Then
                For Each r As DataRow In tb.Rows
                    Me.ComboBoxEditYear.Properties.Items.Add(r("Anio"))
                Next
            Else
                ' With no years, a text item is added instead. A search on it fails the CInt
                ' conversion.
                Me.ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If

            ' Selects the first year, or the placeholder when no years exist.
            Me.ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

End Class
