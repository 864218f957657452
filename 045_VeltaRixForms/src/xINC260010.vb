' Lets the user pick a company and a year, loads that company's workers for the year on a
' background thread, and requests accumulated payroll data for the checked months and workers.
' Load resolves a connection string from configuration and builds the business objects, then fills
' the company list and the year list. Changing either combo runs ChangeBusiness, which starts
' LoadTrab in the background. Background work reports through CallBack, and CallBack_GralCallBack
' uses each event's StepCustom value to drive the splash, the worker checklist and the grid. The
' grid can then be exported to Excel or handed to another form.
Imports GarreVel
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports DevExpress.XtraBars

Public Class xINC260010
    Private ConfigBALL As GarreVel.BusinessLayer.CLS_NorberiaConfig_BAL
    Private AcumMensualBAL As BusinessLayer.CLS_AcumuladosMensualBAL
    Private EmpresaBall As BusinessLayer.CLS_DatosEmpresasBAL
    Private VisorNominaBLL As BusinessLayer.CLS_VISORSATNOMINA_BAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private DataTa As DataTable
    Private TempGridCheckMarksSelection As Common.GridCheckBoxRowSelector
    Private dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Company key taken from the business combo by GetClaveEmpresa; ChangeBusiness sets it before
    ''' passing it to LoadTrab.
    ''' </summary>
    Private m_BusinessActive As String = String.Empty
    ''' <summary>
    ''' Toggle state for the worker mark/unmark button. It starts True because LOADTRAB adds every
    ''' worker already checked, so the first click unchecks all.
    ''' </summary>
    Private TotalNum As Boolean = True
    ''' <summary>
    ''' Same toggle state as TotalNum, for the month checklist and its button.
    ''' </summary>
    Private TotalMes As Boolean = True
    ''' <summary>
    ''' Stays empty until Load resolves it from the configured project; every business object that
    ''' takes a connection string is built from it.
    ''' </summary>
    Private ConnectionString As String = String.Empty
    Private dtAnios As DataTable
    Private _Anios As Integer

    ''' <summary>
    ''' Runs on a background thread; its parameters shadow the fields of the same names. It builds
    ''' its own AcumMensualBAL from the given connection string, replacing the shared field. It
    ''' fires MESSAGER first so the splash shows while GetNumTrab runs, then LOADTRAB carrying the
    ''' result.
    ''' </summary>
    Private Sub LoadTrab(ByVal CallBack As CLS_BackgroundCallBack, ByVal m_BusinessActive As String, ByVal Anio As Integer, ByVal ConnectionString As String)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGER", .MssgGral = "Actualizando trabajadores", .MssgDet = "Este proceso puede demorar unos minutos"})
            AcumMensualBAL = New BusinessLayer.CLS_AcumuladosMensualBAL(ConnectionString)
            Dim mDTTrab As DataTable = AcumMensualBAL.GetNumTrab(m_BusinessActive, Anio)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADTRAB", .TableValue = mDTTrab})
        Catch ex As Exception
            ' On failure an empty table is sent first, so the handler still clears the worker list
            ' and hides the splash before the ERROR message appears.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADTRAB", .TableValue = New DataTable()})
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgDet = ex.Message})
        End Try

    End Sub

    Private Function GetClaveEmpresa() As String
        Dim ClaveEmpresa As String = String.Empty
        ' Keeps the text before the first hyphen, so "0012 - Name" gives "0012". Text without a
        ' hyphen is returned whole and trimmed, and empty text gives an empty key.
        ClaveEmpresa = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim
        Return ClaveEmpresa
    End Function
    Private Sub ChangeBusiness()
        Dim ValueYear As Integer
        ' The grid is cleared even when no year is selected, so old results never stay under a new
        ' company or year.
        Me.GridControl1.DataSource = Nothing
        If Not String.IsNullOrWhiteSpace(Me.ComboBoxEditYear.Text) Then
            m_BusinessActive = GetClaveEmpresa()
            ' CInt throws if the year text is not numeric. Only a non-blank year gets this far.
            ValueYear = CInt(Me.ComboBoxEditYear.Text)
            ' ValueYear is a local, so the lambda captures the year read here, while the company
            ' key is read from the field when the thread runs.
            CallBack.RunMethod(New Threading.Thread(Sub() LoadTrab(Me.CallBack, Me.m_BusinessActive, ValueYear, ConnectionString)))
        End If
    End Sub
    Private Sub GetYearsOfProyect()
        Try
            ' Years are read for the company currently shown in the business combo, so that combo
            ' must already have a selection.
            Me.dtAnios = Me.AcumMensualBAL.GetYearImport(GetClaveEmpresa())
            Me.ComboBoxEditYear.Properties.Items.Clear()
            If Me.dtAnios.Rows.Count > 0 Then
                For Each row As DataRow In Me.dtAnios.Rows
                    Me.ComboBoxEditYear.Properties.Items.Add(row.Item("Anio"))
                Next
            End If
            ' Selecting the first year can raise the year combo's SelectedValueChanged, which runs
            ' ChangeBusiness.
            Me.ComboBoxEditYear.SelectedIndex = 0
        Catch ex As Exception
            ' Prefixes the method name. During Load, the Load handler catches this, shows the
            ' message and closes the form.
            Throw New Exception("GetYearsOfProyect : " & ex.Message)
        End Try
    End Sub
    Private Sub LoadEmpresas()
        Try
            Dim tableBusiness As DataTable = EmpresaBall.GetKeyBusiness()
            If tableBusiness.Rows.Count > 0 Then
                For Each row As DataRow In tableBusiness.Rows
                    ' Builds "key - name" items, the format GetClaveEmpresa splits back into the
                    ' key.
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", row("cve153").ToString.Trim, row("txt204")))
                Next
                ' Selecting the first company raises SelectedIndexChanged, whose handler uses
                ' AcumMensualBAL and CallBack. That is why Load creates both before calling this
                ' method.
                Me.ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(String.Format("{0}", ex.Message), "Información", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub GetData()
        Try
            Dim ClaveTrab As String = String.Empty
            Dim Year As String = String.Empty
            ' Throws for a blank or non-numeric year; the catch below shows the message instead.
            Dim AnioC As Integer = CInt(Me.ComboBoxEditYear.Text)
            Dim EmpresaBE As EntityObjects.CLS_DatosEmpresasInfo = EmpresaBall.GetEntity(GetClaveEmpresa)
            Dim Migrate_BAL As New BusinessLayer.MigrateEspirit_BAL
            Dim Meses As String = String.Empty
            Dim Trabajadores As String = String.Empty
            For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In CheckedListBoxControlMeses.CheckedItems
                ' A comma goes in only before the second and later values, so checked months 1, 2
                ' and 3 give "1,2,3". With nothing checked, the string stays empty.
                Meses += IIf(Meses.Length > 0, ",", "")
                Meses += item.Value
            Next

            For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In CheckedListBoxControlTrab.CheckedItems
                Trabajadores += IIf(Trabajadores.Length > 0, ",", "")
                Trabajadores += item.Value
            Next
            ' GetAcum runs on a background thread with the company's RFC and both comma lists. It
            ' receives CallBack, so its progress reaches CallBack_GralCallBack.
            CallBack.RunMethod(New Threading.Thread(Sub() Migrate_BAL.GetAcum(Me.CallBack, EmpresaBE.RFC, AnioC, Trabajadores, Meses)))
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Información", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub xINC220010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ConfigBALL = New BusinessLayer.CLS_NorberiaConfig_BAL
            Dim config As EntityObjects.CLS_NorberiaConfig_INFO = ConfigBALL.GetConfig
            ' A missing configuration or an IdProyectoEspirit of "0" stops the load. The catch
            ' below reports it and closes the form.
            If config Is Nothing Then
                Throw New Exception("Favor de agregar configuración XML")
            End If
            If config.IdProyectoEspirit.Equals("0") Then
                Throw New Exception("Favor de agregar proyecto Espirit en configuración XML")
            End If
            Dim gMaestraProyectoBAL As New BusinessLayer.CLS_gMaestra_BAL()
            ' CInt throws for a non-numeric project id, and that is handled the same way.
            ConnectionString = gMaestraProyectoBAL.VerifySelectProject(CInt(config.IdProyectoEspirit))
            AcumMensualBAL = New BusinessLayer.CLS_AcumuladosMensualBAL(ConnectionString)
            EmpresaBall = New BusinessLayer.CLS_DatosEmpresasBAL(ConnectionString)
            VisorNominaBLL = New BusinessLayer.CLS_VISORSATNOMINA_BAL
            CallBack = New CLS_BackgroundCallBack()
            ' The handler is attached before any method that can start a background load.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.General, Global.DevExpress.Utils.HorzAlignment.Default)
            ' Filling the companies already triggers a year refill and a worker load through
            ' SelectedIndexChanged. GetYearsOfProyect then runs again for the same company.
            LoadEmpresas()
            GetYearsOfProyect()
            FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Información", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub
    Private Sub WorkersHelp()
        Try
            ayudaF4x_(dtTRABAJADORES, String.Empty, "Catálogo de Trabajadores", "Nombre_C", "Nombre", "cve107", "Clave", String.Empty, String.Empty, String.Empty, String.Empty)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Información", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        ' Exports whatever the grid currently shows.
        CLS_Excel.ExportAndOpenExcelFile(GridControl1)
    End Sub

    Private Sub BarButtonItem1_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            Dim Migrate_BAL As New BusinessLayer.MigrateEspirit_BAL
            ' Returns Nothing when no data has been loaded, because ChangeBusiness and INIT set
            ' the grid's DataSource to Nothing.
            Dim dtAcum As DataTable = CType(GridControl1.DataSource, DataTable)
            ' Using disposes the dialog once ShowDialog returns.
            Using frm As New xINC140010()
                frm.DataAcum = dtAcum
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub ButtonEditNumTra_DoubleClick(sender As Object, e As EventArgs)
        WorkersHelp()
    End Sub

    Private Sub SimpleButtonDesNum_Click(sender As Object, e As EventArgs) Handles SimpleButtonDesNum.Click
        ' The button text always names the next action. The flag is flipped only after the list
        ' has been changed.
        If Me.TotalNum Then
            Me.CheckedListBoxControlTrab.UnCheckAll()
            Me.SimpleButtonDesNum.Text = "Marcar Todos"
        Else
            Me.CheckedListBoxControlTrab.CheckAll()
            Me.SimpleButtonDesNum.Text = "Desmarcar Todos"
        End If
        Me.TotalNum = Not Me.TotalNum
    End Sub

    Private Sub SimpleButtonDesmarcr_Click(sender As Object, e As EventArgs) Handles SimpleButtonDesmarcr.Click
        If Me.TotalMes Then
            Me.CheckedListBoxControlMeses.UnCheckAll()
            Me.SimpleButtonDesmarcr.Text = "Marcar Todos"
        Else
            Me.CheckedListBoxControlMeses.CheckAll()
            Me.SimpleButtonDesmarcr.Text = "Desmarcar Todos"
        End If
        Me.TotalMes = Not Me.TotalMes
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        ' This refills the years for the new company and selects the first one. That can raise
        ' SelectedValueChanged and reload the workers for that year. The ChangeBusiness call just
        ' after it uses the year that is now selected.
        GetYearsOfProyect()
        ChangeBusiness()
    End Sub

    Private Sub ComboBoxEditYear_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditYear.SelectedValueChanged
        ChangeBusiness()
    End Sub
    ''' <summary>
    ''' Dispatches on StepCustom, and steps not listed here are ignored. The handler updates
    ''' controls directly from each response.
    ''' </summary>
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    System.Windows.Forms.MessageBox.Show(String.Format("{0}", e.Response.MssgDet))
                    Me.Splash.Hide()
                Case "MESSAGER"
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADTRAB"
                    Me.CheckedListBoxControlTrab.Items.Clear()
                    ' Each row's CLAVE_TRABAJADOR becomes both the value and the text of an item
                    ' that is added checked and enabled.
                    For Each row As DataRow In e.Response.TableValue.Rows
                        Me.CheckedListBoxControlTrab.Items.Add(row.Item("CLAVE_TRABAJADOR"), CStr(row.Item("CLAVE_TRABAJADOR")), Windows.Forms.CheckState.Checked, True)
                    Next
                    ' Shows the worker count. An empty table from a failed load shows 0.
                    Me.TextEditNumEmple.Text = CStr(e.Response.TableValue.Rows.Count)
                    Me.Splash.Hide()
                Case "INIT"
                    ' bEnableEvents stays False from INIT until FINISHED, covering the whole data
                    ' load. The grid is cleared so old results do not show during the load.
                    Me.bEnableEvents = False
                    Me.GridControl1.DataSource = Nothing
                    Me.Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Me.Splash.Hide()
                    Me.GridControl1.DataSource = e.Response.TableValue
                    ' Sizes the columns to the newly bound data.
                    Me.GridViewAcum.BestFitColumns()
                Case "FINISHED"
                    Me.bEnableEvents = True
                    Me.Splash.Hide()
            End Select

        Catch ex As Exception
            ' Rethrows with the handler's name prefixed to the message.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message))
        End Try
    End Sub
End Class
