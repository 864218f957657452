' Lists payroll receipts flagged as duplicates for a chosen company and year, and exports the
' stored XML of the selected receipts to a folder. A search or an export runs its query on a
' background thread started through CallBack. Progress and results come back as step events
' ("TOTAL", "PROCESS", "CLOSE", "ERROR", "FINISHED") that CallBack_GralCallBack turns into splash
' updates, a message or a new grid data source. Origen is read on load, on search and on export,
' so it must be set before the form is shown.
Imports System.IO
Imports System.Threading
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.Enterprise

Namespace Forms
Public Class xINC340010
   Inherits eBookGeneralRibbonForm

#Region "-   Variables  -"

    Private ReciboBAL As CLS_ReciboNomina_BAL
    Private TempGridCheckMarksSelection As LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector
    ''' <summary>
    ''' Toggled by the cancel button; it is only read when the next search starts, so toggling does
    ''' not re-query the grid by itself.
    ''' </summary>
    Private IsCancelledVisible As Boolean = False
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private EmpresasBAL As CLS_DatosEmpresasBAL
    Private ProfileUser As CLS_ProfileUser_BAL
    ''' <summary>
    ''' Total number of distinct UUIDs being exported, set by the "TOTAL" step and used as the
    ''' denominator of the progress percentage.
    ''' </summary>
    Private CountRows As Integer = 0
    ''' <summary>
    ''' Origen 1 fills the company combo on load and searches by the chosen company; 0 searches with
    ''' an empty company key. It is also passed through to the XML queries.
    ''' </summary>
    Private m_Origen As Integer = 1
    Private Empresa As String = String.Empty

#End Region

#Region "-   Properties  -"

    Public Property Origen As Integer
        Get
            Return m_Origen
        End Get
        Set(value As Integer)
            m_Origen = value
        End Set
    End Property

#End Region

#Region "-    Load System Data   -"

    Private Sub xINC170010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            ' Inicializar objetos.
            CallBack = New CLS_BackgroundCallBack
            ' The handler must be attached before any background work runs, because every result
            ' and progress step arrives through this event.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            ' Loader
            Splash = New CTRL_LoadingSplash(Me)

            ' Catalogos.
            EmpresasBAL = New CLS_DatosEmpresasBAL
            ProfileUser = New CLS_ProfileUser_BAL

            ' Timbres
            ReciboBAL = New CLS_ReciboNomina_BAL
            ' ReciboBAL reports its background results through this shared callback, which is how
            ' a search's "FINISHED" table reaches the grid.
            ReciboBAL.CallBack = CallBack
            TempGridCheckMarksSelection = New LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector(GridViewData)
            FormNameBarStaticItem.Caption = Name
            ' Only a default; when LoadEmpresas selects a company, SelectedIndexChanged replaces
            ' the year list and this text with the company's import years.
            ComboBoxEditYear.Text = Date.Now().Year

            If m_Origen = 1 Then
                LoadEmpresas()
            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("xINC170010_Load:{0}", ex.Message),
                              "Información",
                              MessageBoxButtons.OK,
                              MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

#End Region

#Region "-   Section "

    ''' <summary>
    ''' Sets the grid's data only indirectly: the query runs on a thread and its table arrives later
    ''' through the "FINISHED" step.
    ''' </summary>
    Private Sub SimpleButtonBuscar_Click(sender As Object, e As EventArgs) Handles SimpleButtonBuscar.Click
        Try
            Splash = New CTRL_LoadingSplash(Me)

            ' Copied to a local so the thread uses the value at click time even if the toggle
            ' changes while it runs.
            Dim mostrarCancelados = IsCancelledVisible
            ' Throws, and shows the error box, when the year combo holds the "No existe año de
            ' importación" placeholder instead of a number.
            Dim iEjercicio = CInt(ComboBoxEditYear.Text)

            Dim Value = ComboBoxEditBusiness.Text
            ' The combo text has the form "key - name"; only the part before the first hyphen,
            ' trimmed, is used, e.g. "ABC01 - Some Name" gives "ABC01".
            Dim Parts() As String = Value.Split("-")
            Dim Value2 As String = Parts(0)
            Empresa = Value2.Trim

            If m_Origen = 0 Then
                Empresa = String.Empty
            End If

            Dim datos = EmpresasBAL.GetEntity(Empresa)

            CallBack.RunMethod(New Thread(Sub() ReciboBAL.GetRecibosDuplicados(iEjercicio, datos.RFC, mostrarCancelados)))

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemXML_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemXML.ItemClick
        ' Exactly one checked row is required, since the viewer is given a single UUID and its
        ' XML.
        If TempGridCheckMarksSelection IsNot Nothing AndAlso TempGridCheckMarksSelection.SelectedCount = 1 Then
            Using xml As New xINV100010
                Dim dt As New System.Data.DataTable
                dt.Columns.Add("UUID")
                dt.Columns.Add("XML")

                Dim LastRows = dt.NewRow()

                LastRows("UUID") = TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")
                ' The XML is read from the database by UUID and origin, not from the grid.
                LastRows("XML") = ReciboBAL.GetXMLRecibo(TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID"), m_Origen)  ' Me permite ver el xml desde la base de datos

                dt.Rows.Add(LastRows)

                If dt.Rows.Count > 0 Then
                    xml.Data = dt
                    xml.ShowDialog()
                End If
                dt.Dispose()
            End Using
        Else
            MessageBox.Show("Solo debe seleccionar un Xml para poder visualizarlo.",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Writes one file per distinct selected UUID into a chosen folder, on a background thread with
    ''' a progress-bar splash.
    ''' </summary>
    Private Sub BarButtonItemDownload_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemDownload.ItemClick
        ' bEnableEvents blocks a second click from starting another export while this handler is
        ' still running.
        If Not bEnableEvents Then Exit Sub

        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressBar)
        Try

            ' Validar que almenos haya un registro seleccionado
            If TempGridCheckMarksSelection.SelectedCount = 0 Then
                MessageBox.Show("No se ha seleccionado ninguna Factura para Exportar.",
                                  "Información",
                                  MessageBoxButtons.OK,
                                  MessageBoxIcon.Information)
                Exit Sub
            End If

            If TempGridCheckMarksSelection.SelectedCount > 0 Then
                If MessageBox.Show("¿Desea exportar los XML seleccionados?.",
                            "",
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                    Dim Uuids, Path As String
                    Dim RecibosSelect As System.Data.DataTable

                    ' A cancelled dialog leaves SelectedPath empty, which ends the export below;
                    ' the Finally block still restores the cursor and events.
                    Using fd As New FolderBrowserDialog
                    fd.ShowDialog()

                    If String.IsNullOrEmpty(fd.SelectedPath) Then
                        MessageBox.Show("No seleccionó ningún directorio para guardar la información, favor de verificar")
                        Exit Sub
                    End If

                    Splash.Show("Exportando XML(s)", "")
                    RecibosSelect = New DataTable
                    RecibosSelect.Columns.Add(New DataColumn("UUID", Type.GetType("System.String")))
                    Uuids = String.Empty
                    For id = 0 To TempGridCheckMarksSelection.SelectedCount - 1
                        RecibosSelect.Rows.Add(TempGridCheckMarksSelection.GetSelectedRow(id).Row("UUID"))
                    Next
                    Dim dv As New DataView(RecibosSelect)
                    ' Keeps one row per UUID, so a UUID checked on several rows is exported once
                    ' and counted once in the progress total.
                    RecibosSelect = dv.ToTable(True, "UUID")
                    Path = fd.SelectedPath
                    ' The thread gets its own UUID table and path, so clearing the grid selection
                    ' in Finally right after the thread starts does not change what is exported.
                    CallBack.RunMethod(New Thread(Sub() Descargar(Uuids, CStr(m_Origen), Path, RecibosSelect)))
                    End Using
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            TempGridCheckMarksSelection.ClearSelection()
            SetProgramMessage()
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Splits the UUIDs into quoted, comma-separated batches and hands each to DescargarXML, then
    ''' reports "CLOSE". The first "TOTAL" event must come before any "PROCESS" event so the
    ''' percentage has its denominator.
    ''' </summary>
    Sub Descargar(ByVal Uuids As String, ByVal m_Origen As String, ByVal Path As String, ByVal RecibosSelect As System.Data.DataTable)
        Try
            ' Indicar la cantidad de pasos que se van a realizar en esta pantalla
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "TOTAL",
                               .IntValue = RecibosSelect.Rows.Count})

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "PROCESS",
                               .MssgDet = "Consultado recibos"})

            Dim Uudis = String.Empty
            Dim cont, cont2 As Integer
            cont = 0
            cont2 = 0
            ' Each UUID is appended as 'uuid' with a comma before all but the first, e.g.
            ' "'A','B'".
            For Each row As DataRow In RecibosSelect.Rows
                Uudis = Uudis + IIf(Uudis.Length = 0, "", ",")
                Uudis = Uudis + String.Format("'{0}'", row("UUID"))
                ' The check runs before cont is incremented, so tracing it, the first batch holds
                ' 2001 UUIDs and each later full batch 2000; cont2 numbers the batches from 0.
                If cont = 2000 Then
                    DescargarXML(Uudis, m_Origen, Path, cont2, RecibosSelect.Rows.Count)
                    cont2 += 1
                    cont = 0
                    Uudis = String.Empty
                End If
                cont = cont + 1
            Next
            ' Sends whatever is left after the loop, so a selection smaller than a full batch goes
            ' out here as the only call.
            DescargarXML(Uudis, m_Origen, Path, cont2, RecibosSelect.Rows.Count)

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "CLOSE"})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "ERROR",
                               .MssgError = ex.Message})
        End Try
    End Sub


    ''' <summary>
    ''' Fetches the XML of one batch of UUIDs and saves each as "&lt;UUID&gt;.xml" in Path. Errors
    ''' are caught here and sent as "ERROR", so Descargar continues with the next batch and still
    ''' fires "CLOSE".
    ''' </summary>
    Sub DescargarXML(ByVal Uuids As String, ByVal m_Origen As String, ByVal Path As String, ByVal Repet As Integer, ByVal top As Integer)
        Try

            ' Consultar tablas

            Dim Cont = 2000 * Repet

            ' The progress base is batch number times 2000, e.g. batch 1 starts reporting from
            ' 2000.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                              .StepCustom = "PROCESS",
                              .MssgDet = "Consultado recibos",
                              .IntValue = Cont})

            Dim Recibos = ReciboBAL.GetXMLRecibos(Uuids, CInt(m_Origen))
            Dim doc As New Xml.XmlDocument

            For i = 0 To Recibos.Rows.Count - 1
                Dim UUid As String = Recibos.Rows(i)("UUID")
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                              .StepCustom = "PROCESS",
                              .MssgDet = UUid,
                              .IntValue = Cont + i + 1})
                Dim fileName As String = String.Format("{0}.xml", UUid)
                ' One XmlDocument is reused; LoadXml replaces its whole content for each row.
                doc.LoadXml(Recibos.Rows(i)("XmlSat"))
                ' A file with the same UUID name already in the folder is overwritten.
                doc.Save(IO.Path.Combine(Path, fileName))
            Next

        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                              .StepCustom = "ERROR",
                              .MssgError = ex.Message})
        End Try
    End Sub


    ''' <summary>
    ''' Rows whose "Cancelado" value is 1 are drawn with a salmon-to-seashell background; negative
    ''' handles such as group rows are skipped.
    ''' </summary>
    Private Sub GridViewData_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridViewData.RowStyle
        If e.RowHandle >= 0 Then
            Dim Cancelado As Integer = Convert.ToInt32(GridViewData.GetRowCellValue(e.RowHandle, GridViewData.Columns("Cancelado")))
            If Cancelado = 1 Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
        End If
    End Sub

    Private Sub BarButtonItemCancel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCancel.ItemClick
        If IsCancelledVisible = True Then
            BarButtonItemCancel.Caption = "Mostrar Cancelados"
            IsCancelledVisible = False
        Else
            BarButtonItemCancel.Caption = "Ocultar Cancelados"
            IsCancelledVisible = True
        End If
        ' Selection is cleared so no checked row stays selected across a change of the filter that
        ' the next search will use.
        TempGridCheckMarksSelection.ClearSelection()
        GridControlData.RefreshDataSource()
    End Sub

    Private Sub LoadEmpresas()
        Try
            ' Companies come from the logged-in user's profile; nothing is added when the table is
            ' empty, and then the combo has no selection.
            Dim dtEmpresas As DataTable = ProfileUser.GetBusiness(gUsuario.Login)
            If dtEmpresas.Rows.Count > 0 Then
                For Each row As DataRow In dtEmpresas.Rows
                    ' Cargar combos del perifl del usuario
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", row("cve153"), row("txt204")))
                Next
                ' Selecting the first company raises SelectedIndexChanged, which loads that
                ' company's import years.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Maps background steps to UI actions; any failure here is rethrown with the handler's name as
    ''' a prefix.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom

                Case "ERROR"

                    ' The progress bar is reset to 0 before the splash is hidden, so the next
                    ' operation does not start with a stale value.
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.SetProgressValue(0)
                    Splash.Show("Procesando", "Cargando...")
                    Splash.Hide()
                    Exit Select

                Case "Load"

                    Splash.Show("Consultado Recibos.", "Este proceso puede demorar varios minutos ...")

                Case "MESAGGE"

                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "CLOSE"

                    Splash.Hide()

                    MessageBox.Show("XML Exportados")

                Case "TOTAL"

                    Me.CountRows = e.Response.IntValue

                ' For example, with CountRows 500 and IntValue 125 the bar shows 25; the
                ' description shows the current UUID or stage text.
                Case "PROCESS"

                    Splash.SetDescription(e.Response.MssgDet)
                    Dim percentageProgress As Double = ((100 * e.Response.IntValue) / Math.Max(1, CountRows)) 'El Math.Max evita la división por cero
                    Splash.SetProgressValue(Convert.ToInt32(Math.Round(percentageProgress)))

                Case "FINISHED"

                    Splash.Hide()

                    ' The search result replaces the grid's data source as a whole.
                    GridControlData.DataSource = e.Response.TableValue

                Case Else

            End Select

        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the year list from the years imported for the selected company's RFC, keyed by the
    ''' text before the first hyphen.
    ''' </summary>
    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Try
            Dim Value As String = String.Empty

            Dim IdValue = ComboBoxEditBusiness.Text
            Dim Parts() As String = IdValue.Split("-")
            Dim IdValue2 As String = Parts(0)
            Dim NewIdValue As String = IdValue2.Trim

            ' Cargar los años de Importacion de la empresa
            Dim datos As CLS_DatosEmpresasInfo = EmpresasBAL.GetEntity(NewIdValue)
            Dim dtd As DataTable = New CLS_ReciboNomina_BAL().GetYearImport(datos.RFC)
            Me.ComboBoxEditYear.Properties.Items.Clear()
            If dtd.Rows.Count > 0 Then
                For Each row As DataRow In dtd.Rows
                    Me.ComboBoxEditYear.Properties.Items.Add(row("Anio"))
                Next
            Else
                ' A placeholder entry keeps the combo non-empty so SelectedIndex 0 below is valid,
                ' but a search with it fails when the year is converted to a number.
                Me.ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If

           Me.ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub

#End Region

End Class
End Namespace
