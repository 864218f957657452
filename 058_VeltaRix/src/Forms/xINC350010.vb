' A form that loads the tax-only payroll receipt data for a chosen company, year and month into a
' grid and can export that grid to Excel. On load it builds its business objects, the background
' callback and the splash, then fills the company list. Picking a company refills the year list.
' The verify button calls GetData, which starts the query on a worker thread and returns at once.
' The results come back through CallBack_GralCallBack as named steps, and the bEnableEvents flag
' blocks export while a load is running.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.WinForms

Namespace Forms
Public Class xINC350010
    Private ProfileUserBAL As GarreVel.BusinessLayer.CLS_ProfileUser_BAL
    Private EmpresaBall As GarreVel.BusinessLayer.CLS_DatosEmpresasBAL
    Private ReporteNominaBall As GarreVel.BusinessLayer.CLS_ReporteNominaBAL
    Private CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private Splash As PROCNASA.Controls.CTRL_LoadingSplash
    Private DataTa As DataTable

    'Definimos la funcion callback...
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    Splash.Hide()

                Case "INIT" 'Inicia carga...
                    ' Turning events off here makes the export handler ignore clicks until
                    ' FINISHED turns them back on.
                    bEnableEvents = False

                    'Limpiamos el grid.
                    GridControlNomina.DataSource = Nothing

                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)

                Case "LOADDATA"
                    Splash.Hide()

                    'cargamos la información
                    GridControlNomina.DataSource = e.Response.TableValue

                Case "FINISHED" 'Finalizó carga de datos.
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' The exception is raised again with the method name in front of its message instead
            ' of being shown to the user.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    Private Sub LoadBusiness()
        Dim dt As DataTable

        Try
            ' Each company becomes "cve153 - txt204" text, and later code recovers the key by
            ' splitting that text on the first hyphen.
            dt = ProfileUserBAL.GetBusiness(PROCNASA.GLOBAL.gUsuario.Login)
            If dt.Rows.Count > 0 Then
                'Recorremos la tabla para cargar las empresas del usuario.
                For Each dr As DataRow In dt.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", dr("cve153"), dr("txt204")))
                Next

                'Nos posicionamos sobre el primer elemento
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetData()
        Try
            Dim _Year As Integer
            Dim _Occurrence As String
            Dim _Mes As Integer
            Dim RFC As String = String.Empty
            Dim TIPO_RECIBO As String = String.Empty
            Dim SUBTIPO_RECIBO As String = String.Empty
            Dim RegEmpresa As GarreVel.EntityObjects.CLS_DatosEmpresasInfo
            Dim ReciboNominaBall As GarreVel.BusinessLayer.CLS_ReciboNomina_BAL

            ' If the year list holds only the placeholder text, this conversion throws and the
            ' Catch shows the error message.
            _Year = ComboBoxEditProcessYear.Text
            ' The month text is converted to Integer implicitly, so text that is not a number
            ' throws and the Catch below shows it.
            _Mes = ComboBoxEditMes.Text

            'Recuperamos los datos de la empresa
            _Occurrence = ComboBoxEditBusiness.Text.Split("-")(0).Trim()
            RegEmpresa = EmpresaBall.GetEntity(_Occurrence)

            'Procedemos a enviar los parámetros para los proyectos
            ReciboNominaBall = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL()
            ' Handing over the form's callback lets the worker's progress steps reach
            ' CallBack_GralCallBack.
            ReciboNominaBall.CallBack = CallBack
            ' The lambda captures _Year, _Mes and the company RFC, and the grid is filled later
            ' through the callback steps.
            CallBack.RunMethod(New Threading.Thread(Sub() ReciboNominaBall.GetOnlyImpuestos(_Year, _Mes, RegEmpresa.RFC)))
        Catch ex As Exception
            'Mostramos el error al usuario.
            MessageBox.Show($"GetData:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub xINC250010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            FormNameBarStaticItem.Caption = Name

            ProfileUserBAL = New GarreVel.BusinessLayer.CLS_ProfileUser_BAL()
            EmpresaBall = New GarreVel.BusinessLayer.CLS_DatosEmpresasBAL()
            ReporteNominaBall = New GarreVel.BusinessLayer.CLS_ReporteNominaBAL()

            'Iniciamos el callback
            CallBack = New PROCNASA.BackgroundTask.CLS_BackgroundCallBack()
            ' The handler must be attached before GetData runs anything, or the step responses
            ' would go unhandled.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack

            'IniciaLizamos el splash
            Splash = New PROCNASA.Controls.CTRL_LoadingSplash(Me, PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Default)

            ' LoadBusiness comes last because it uses ProfileUserBAL, and selecting the first
            ' company runs the year handler, which uses EmpresaBall.
            LoadBusiness()

        Catch ex As Exception
            MessageBox.Show($"xINC250010_Load:{ex.Message}")
        End Try
    End Sub

    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemVerify.ItemClick
        GetData()
    End Sub

    Private Sub BarButtonItemExportExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportExcel.ItemClick
        Dim bExporting As Boolean = False
        Try
            ' Clicks are ignored while a load or another export has the flag cleared.
            If bEnableEvents Then
                bEnableEvents = False
                ' The Finally block restores the flag only when this handler cleared it, so a
                ' click during a load does not end the loading lock.
                bExporting = True
                Cursor = Cursors.WaitCursor
                'Llamos al metodo para exportar  el archivo a excel
                If GridViewNomina.RowCount > 0 Then
                    Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlNomina)
                Else
                    MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemExportExcel_ItemClick: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            If bExporting Then bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedValueChanged
        Try
            Dim RegEmpresa = New GarreVel.EntityObjects.CLS_DatosEmpresasInfo()
            Dim RFC = String.Empty
            Dim Occurrence = ComboBoxEditBusiness.Text.Split("-")(0).Trim()

            'Recuperamos los datos de la empresa
            RegEmpresa = EmpresaBall.GetEntity(Occurrence)
            'Recuperamos los años de importaciones
            Dim dt_Years = New GarreVel.BusinessLayer.CLS_ReciboNomina_BAL().GetYearImport(RegEmpresa.RFC)
            'limpiamos los años
            ComboBoxEditProcessYear.Properties.Items.Clear()

            If dt_Years.Rows.Count > 0 Then
                For Each item As DataRow In dt_Years.Rows
                    ComboBoxEditProcessYear.Properties.Items.Add(item("Anio"))
                Next
            Else
                ' This placeholder keeps the list from being empty, but GetData cannot convert it
                ' to a year.
                ComboBoxEditProcessYear.Properties.Items.Add("No existe año de importación")
            End If

            ' Selecting index 0 works in both branches because the list always has at least one
            ' entry at this point.
            ComboBoxEditProcessYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show($"ComboBoxEditBusiness_SelectedValueChanged:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
End Class
End Namespace
