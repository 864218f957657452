' Lets a user pick one of their businesses and an import year, run a background check of that
' business's XML data for the year, and then review, open or export the resulting rows. The Load
' handler creates the business-layer objects, wires the background callback and fills the business
' list. Picking a business refills the year list. The Verificar button calls GetData, which starts
' GetValidaXML on a new thread. That work reports back through GralCallBack with the steps INIT,
' LOADDATA, FINISHED or ERROR, which drive the splash and the grid. A single checked grid row can
' be opened as XML, and the grid can be exported to Excel.
Imports System.Data.SqlClient

Imports System.Threading
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.DL.DLTools
Imports LORVAVEX.MINETRA.DL
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.WinForms.Common
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects

Namespace Forms
''' <summary>
''' Every business-layer field is created in the Load handler, so no other handler here can run
''' before Load has finished.
''' </summary>
Public Class xINC230010
    ''' <summary>
    ''' Instancia de la clase CLS_ReciboNomina_BAL para obtener la información;
    ''' </summary>
    Private ReciboBAL As GarreVel.BusinessLayer.CLS_ReciboNomina_BAL
    ''' <summary>
    ''' Instancia de la clase CLS_ProfileUser_BAL para obtener la información del usuario;
    ''' </summary>
    Private ProfileUserBAL As GarreVel.BusinessLayer.CLS_ProfileUser_BAL
    ''' <summary>
    ''' Instancia de la clase CLS_DatosEmpresasBAL para obtener la información de la empresa;
    ''' </summary>
    Private EmpresaBall As GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
    ''' <summary>
    ''' Instancia de la clase CLS_VISORSATNOMINA_BAL para obtener la información de la tabla VisorNomina;
    ''' </summary>
    Private VisorNominaBLL As GarreVel.BusinessLayer.CLS_VISORSATNOMINA_BAL
    ''' <summary>
    ''' Instancia de la clase CLS_BackgroundCallBack de manera asincrona;
    ''' </summary>
    Private CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Instancia de la clase CTRL_LoadingSplash;
    ''' </summary>
    Private Splash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    ''' <summary>
    ''' Instancia de DataTable para obtener la información;
    ''' </summary>
    Private DataTa As DataTable
    ''' <summary>
    ''' Instancia de la clase GridCheckBoxRowSelector para obtener la información seleccionada;
    ''' </summary>
    Private TempGridCheckMarksSelection As GridCheckBoxRowSelector ' Instancia necesaria para el seleccionador de resultados
    ''' <summary>
    ''' Fills the business combo from the businesses tied to the logged-in user. Each entry holds
    ''' the key first and the name after a hyphen, and GetData and the year handler both rely on
    ''' that layout.
    ''' </summary>
    Private Sub LoadEmpresas()
        Try
            ' Llena el combo con los valores de ConsoftPro;
            Dim Empresas As DataTable
            Empresas = ProfileUserBAL.GetBusiness(gUsuario.Login)

            If Empresas.Rows.Count > 0 Then
                For Each Renglon As DataRow In Empresas.Rows
                    ' An entry reads as "cve153 - txt204". Later code splits the text on the first
                    ' hyphen to get the key back.
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", Renglon("cve153"), Renglon("txt204")))
                Next
                ' Selects the first business only when at least one exists. With no rows the combo
                ' stays empty and no years are loaded.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads both combos, resolves the business entity and starts the validation on a worker
    ''' thread. It returns at once, and the results arrive later through CallBack_GralCallBack.
    ''' </summary>
    Private Sub GetData()
        Try
            Dim Mes As String = String.Empty
            Dim Anio As String = String.Empty
            Dim Semana As String = String.Empty
            Dim AnioSel As Integer
            ' CInt throws when the year combo holds the placeholder text or is empty. The Catch
            ' block then reports the error and no thread is started.
            AnioSel = CInt(ComboBoxEditYear.Text)
            Dim Resultado As String = ComboBoxEditBusiness.Text
            Dim DatosEmpresaInfo As CLS_DatosEmpresasInfo
            ' For the entry "ABC010101XYZ - Empresa Uno", splitting on "-" and trimming part 0
            ' gives "ABC010101XYZ".
            Dim RFCSel As String = Resultado.Split("-"c)(0).Trim()
            DatosEmpresaInfo = EmpresaBall.GetEntity(RFCSel)
            Dim RegimendeduPerc As CLS_RegimenDeduPerc_BAL = New CLS_RegimenDeduPerc_BAL()
            ' The CallBack instance is passed into GetValidaXML so the worker can raise the step
            ' events that this form handles.
            CallBack.RunMethod(New Thread(Sub() RegimendeduPerc.GetValidaXML(CallBack, DatosEmpresaInfo.RFC, AnioSel)))
        Catch ex As Exception
            MessageBox.Show(String.Format("GetData:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub xINC220010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Instanciamos los componentes necesarios para trabajar la consulta en capa de acceso a datos;
            ProfileUserBAL = New CLS_ProfileUser_BAL()
            ' Instanciamos los componentes necesarios para trabajar la consulta en capa de acceso a datos;
            EmpresaBall = New CLS_DatosEmpresasBAL()
            ' Instanciamos los componentes necesarios para trabajar la consulta en capa de acceso a datos;
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL()
            ' Instanciamos los componentes necesarios para trabajar la consulta en capa de acceso a datos;
            ReciboBAL = New CLS_ReciboNomina_BAL()
            ' GralCallBack must be wired before any background run starts, or the step events
            ' would reach no handler.
            CallBack = New CLS_BackgroundCallBack()
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.LoadingIndicator, DevExpress.Utils.HorzAlignment.Default)
            ' Tracks the checked rows of GridView1. BarButtonItem1 reads it to find the receipt to
            ' open.
            TempGridCheckMarksSelection = New GridCheckBoxRowSelector(GridView1)
            ' Runs after EmpresaBall exists, because choosing a business runs the year handler,
            ' and that handler calls EmpresaBall.GetEntity.
            LoadEmpresas()
            Me.FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reacts to each step that the background work reports. INIT clears the grid and shows the
    ''' splash, LOADDATA binds the returned table, FINISHED turns events back on, and ERROR shows
    ''' the message.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
                Case "INIT"
                    ' Events stay off from INIT until FINISHED. The ERROR case only hides the
                    ' splash.
                    Me.bEnableEvents = False
                    Me.GridControl1.DataSource = Nothing
                    Splash.Show("Procesando", "Consultado Datos...")
                Case "LOADDATA"
                    Splash.Hide()
                    Me.GridControl1.DataSource = e.Response.TableValue
                Case "FINISHED"
                    Me.bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Wraps the failure with the handler name and throws it again to the caller that
            ' raised the event.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub


    Private Sub BarButtonItemExportar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        ' Exports whatever table is bound to GridControl1 at the time of the click.
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(Me.GridControl1)
    End Sub

    ''' <summary>
    ''' Opens the XML of exactly one checked receipt. A count of zero or more than one only shows a
    ''' message.
    ''' </summary>
    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        If Me.TempGridCheckMarksSelection IsNot Nothing AndAlso Me.TempGridCheckMarksSelection.SelectedCount = 0 Then
            MessageBox.Show("Debe seleccionar un Xml para poder visualizarlo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' If the selector is Nothing, both checks fail and the "only one" message is shown.
            If Me.TempGridCheckMarksSelection IsNot Nothing AndAlso Me.TempGridCheckMarksSelection.SelectedCount = 1 Then
                Using xINV100010 As New xINV100010
                    Dim TableRecibos As DataTable = New DataTable
                    TableRecibos.Columns.Add("UUID")
                    TableRecibos.Columns.Add("XML")
                    Dim DataRow As DataRow = TableRecibos.NewRow()
                    DataRow("UUID") = Me.TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")
                    ' Looks up the XML by the UUID of the checked row, passing 1 as the second
                    ' argument. It is packed with that UUID into a one-row UUID/XML table, which
                    ' is given to xINV100010 and shown as a modal dialog.
                    DataRow("XML") = Me.ReciboBAL.GetXMLRecibo(CStr(Me.TempGridCheckMarksSelection.GetSelectedRow(0).Row("UUID")), 1)
                    TableRecibos.Rows.Add(DataRow)
                    If TableRecibos.Rows.Count > 0 Then
                        xINV100010.Data = TableRecibos
                        Call xINV100010.ShowDialog()
                    End If
                    TableRecibos.Dispose()
                End Using
            Else
                MessageBox.Show("Solo debe seleccionar un Xml para poder visualizarlo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the year list each time the chosen business changes, using the years of imported
    ''' receipts for that business's RFC.
    ''' </summary>
    Private Sub ComboBoxEditBusiness_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedValueChanged
        Try
            Dim DatosEmpresaInfo As CLS_DatosEmpresasInfo = New CLS_DatosEmpresasInfo()
            Dim SerieSel As String = String.Empty
            Dim Resultado As String = ComboBoxEditBusiness.Text
            Dim RFCSel As String = Resultado.Split("-"c)(0).Trim()
            DatosEmpresaInfo = EmpresaBall.GetEntity(RFCSel)
            Dim RecibosDT As DataTable = New CLS_ReciboNomina_BAL().GetYearImport(DatosEmpresaInfo.RFC)
            ComboBoxEditYear.Properties.Items.Clear()
            If RecibosDT.Rows.Count > 0 Then
                For Each dr As DataRow In RecibosDT.Rows
                    ComboBoxEditYear.Properties.Items.Add(dr("Anio"))
                Next
            Else
                ' The placeholder makes sure SelectedIndex 0 always has an item to select. GetData
                ' cannot convert it to a year.
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
