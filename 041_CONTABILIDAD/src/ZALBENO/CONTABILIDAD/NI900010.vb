' Builds payroll accounting entries (polizas) for three kinds, chosen in cmbPoliza: the current
' payroll (index 0), Finiquito (1) and Sindicalizados (2). It then shows the matching Crystal
' report. On load, the form fills the company list for the user. FiltraPorEmpresa then loads
' branches, payroll types, periods and fiscal years, and ValoresPeriodo sets the period key, its
' date bounds and mPERIODO in form fields. btnArchivo_Click checks the period and the accounts,
' builds a branch SQL filter and calls GeneraPolizaContable. GeneraReporteSINF picks a report by
' gPARAMS02.ClaveFormulario. The lContinua flag keeps the selection handlers idle until Load has
' finished.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Espirit
Imports LORVAVEX.ESPIRIT
Imports CONTABILIDAD.ZALBENO.CONTABILIDAD.MOD_GENERAL
Imports LORVAVEX.PROCNASA
Imports CrystalDecisions.ReportSource

Namespace ZALBENO.CONTABILIDAD
Public Class NI900010

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Lookup tables that serve as data sources for the combos and the branch list; each is
    ''' replaced whenever its catalog is reloaded.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtPERIODOS As DataTable
    Private dtPath As DataTable
    Private dtEJERCICIOS As DataTable
    Private dtTIPONOMINA As DataTable
    ''' <summary>
    ''' Period object loaded by ValoresPeriodo or GeneraReporteSINF; btnDetalle_Click reads its
    ''' Clave and dates, so it must be loaded before the detail export.
    ''' </summary>
    Private mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
    Private mCONTA As CLS_CONTABILIDADb
    ''' <summary>
    ''' False until NI900010_Load ends. Binding data sources during load raises the
    ''' SelectedIndexChanged and SelectedValueChanged handlers, and this flag makes them return
    ''' early so that loading runs only through the explicit calls.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' Period key and date range shared by every step. ValoresPeriodo sets them from the period,
    ''' btnArchivo_Click resets them to a whole month for Finiquito and Sindicalizados, and
    ''' GeneraReporteSINF sets them again before building a report.
    ''' </summary>
    Private m_periodo As String
    Private m_fechaI As Date
    Private m_fechaF As Date
    ''' <summary>
    ''' Output folder passed to GeneraPolizaContable; it comes from TomaRuta at load time or from
    ''' the folder dialog in Button1_Click.
    ''' </summary>
    Private file_path As String

    Private frm As CR_VISOR
    ''' <summary>
    ''' Commission percentage. btnArchivo_Click resets it to 0 on each run and sets it only for the
    ''' payroll entry when chkAplicar is checked; the GARDAZO report reads it later.
    ''' </summary>
    Private _porcComision As Double
    ''' <summary>
    ''' "SI" or "NO" from chkInactivos, sent to the entry generator and to the GARDAZO report.
    ''' </summary>
    Private _PersonalInactivos As String
    ''' <summary>
    ''' SQL fragment such as CLAVE_SUCURSAL in ('01','02'), built by ArmaCadenaSql. It is set only
    ''' in btnArchivo_Click, so a report shown through btnReporte alone gets the value from the last
    ''' run, or Nothing.
    ''' </summary>
    Private filtroSucursal As String
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Fiscal year from cmbEjercicio, used for payroll and Finiquito; Ejercicio2 comes from
    ''' cmbEjercicio2 and is used for Sindicalizados.
    ''' </summary>
    Private Ejercicio As Integer
    Private Ejercicio2 As Integer
    Private _CveTipoNomina As String

#Region "PROCEDIMIENTOS EVENTOS DEL FORMULARIO"

    ''' <summary>
    ''' Order matters here. The panels and combo indexes are set first, then the catalogs, then the
    ''' global parameters, and only then is lContinua raised. Until this handler ends,
    ''' GeneraReporteSINF has no gPARAMS02 to read.
    ''' </summary>
    Private Sub NI900010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pnlProceso.SendToBack()

        txtPorcentaje.Enabled = chkAplicar.Checked
        lblPorcentaje.Enabled = chkAplicar.Checked

        ' Setting cmbPoliza to index 0 can raise cmbPoliza_SelectedIndexChanged, which lays out
        ' the payroll panel. That handler does not check lContinua.
        cmbPoliza.SelectedIndex = 0
        cmbMes.SelectedIndex = 0
        cmbMes2.SelectedIndex = 0
        cmbInterfase.SelectedIndex = 0

        pnlFiniquito.Enabled = False
        pnlFiniquito.SendToBack()

        pnlNomina.Enabled = True
        pnlNomina.BringToFront()

        ' If the user has no companies, the controls stay disabled and the branch, period and path
        ' data are never loaded.
        SetCatalogosGenerales()

        ' Global parameters; their ClaveFormulario picks the report in GeneraReporteSINF.
        gPARAMS02 = New CLS_PARAMETROS
        gPARAMS02.LoadParametrosSistema()

        lContinua = True
    End Sub

    ''' <summary>
    ''' Shows the report for the kind of entry selected, without generating anything; the filter and
    ''' commission it passes come from the last run of btnArchivo_Click.
    ''' </summary>
    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        GeneraReporteSINF()
    End Sub

    ''' <summary>
    ''' Generates the selected kind of entry. The steps run in order: check the period, work out the
    ''' month range, check that the accounts exist, build the branch filter, validate the input,
    ''' generate, then show the report for payroll and Finiquito.
    ''' </summary>
    Private Sub btnArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchivo.Click
        Dim m_poliza As String
        Dim MesG As Integer
        Dim EjercicioG As Integer
        Dim _montosind As Double
        Dim lNomina As Boolean
        Dim lProvisiones As Boolean
        Dim dtCuentas As DataTable
        Dim aplicacuenta As String

        ' Asks whether there is data for the entry type, period, dates, month and cmbEjercicio
        ' year. For Finiquito and Sindicalizados it runs before the month range below is worked
        ' out, so it gets the dates the fields hold at that moment.
        Dim dtPERIODOS_DEL_MES As DataTable = _
        CLS_CONTABILIDADb.ValidaPeriodo(cmbPoliza.SelectedIndex, m_periodo.Trim, m_fechaI, m_fechaF, cmbMes.SelectedIndex + 1, CInt(cmbEjercicio.Text.Trim))

        ' Only the first row's "existe" column is read; "NO" ends the click with a message.
        Dim mensaje As String = CStr(dtPERIODOS_DEL_MES.Rows(0).Item("existe"))

        If mensaje = "NO" Then
            MessageBox.Show("No existe informacion a generar", "Presione le botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        Else
            aplicacuenta = "S"
        End If

        ' The payroll kind keeps the period dates set by ValoresPeriodo. The other two kinds use a
        ' whole calendar month. For example, cmbMes index 1 in a leap year gives month 2, so the
        ' range runs from the 1st to the 29th.
        If cmbPoliza.SelectedIndex = 0 Then
            EjercicioG = Ejercicio
        ElseIf cmbPoliza.SelectedIndex = 1 Then
            EjercicioG = Ejercicio
            MesG = cmbMes.SelectedIndex + 1
            m_fechaI = New Date(EjercicioG, MesG, 1)
            m_fechaF = New Date(EjercicioG, MesG, Date.DaysInMonth(EjercicioG, MesG))
        ElseIf cmbPoliza.SelectedIndex = 2 Then
            EjercicioG = Ejercicio2
            MesG = cmbMes2.SelectedIndex + 1
            m_fechaI = New Date(EjercicioG, MesG, 1)
            m_fechaF = New Date(EjercicioG, MesG, Date.DaysInMonth(EjercicioG, MesG))
        End If

        ' chkInactivos is forced on for Finiquito by cmbPoliza_SelectedIndexChanged, so that kind
        ' always sends "SI".
        _PersonalInactivos = IIf(chkInactivos.Checked, "SI", "NO")

        ' Checks that every concept in the range has its accounting accounts. An "N" in the first
        ' row's APLICA column shows the list of missing accounts and ends the run before any file
        ' work.
        dtCuentas = CLS_CONTABILIDADb.ValidaCuentas _
        (cmbPoliza.SelectedIndex, m_periodo.Trim, m_fechaI, m_fechaF)
        aplicacuenta = CStr(dtCuentas.Rows(0).Item("APLICA"))

        If aplicacuenta = "N" Then
            MessageBox.Show("Existen conceptos sin cuentas contables ... Proceso ABORTADO")
            Dim rpt As New RPT_INTERFASE_Cuentas
            Me.frm = New CR_VISOR
            frm.ReporteLogon(rpt)
            Me.frm.crvVisor.ReportSource = rpt
            Me.frm.ShowDialog()

            Exit Sub
        End If

        Try
            ' With no branch checked, ArmaCadenaSql drops the opening "(" and returns
            ' "CLAVE_SUCURSAL in )", which is the exact text tested here.
            filtroSucursal = ArmaCadenaSql(Me.chkLSucursal, "CLAVE_SUCURSAL", "(", ")")

            If filtroSucursal = "CLAVE_SUCURSAL in )" Then
                MessageBox.Show("Indique la Sucursal", "Presione le botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Exit Try leaves before the busy panel is shown, so no controls need restoring.
                Exit Try
            End If

            If Not ValidaDatos() Then Exit Sub

            ' A new generator object is made for each run.
            mCONTA = New CLS_CONTABILIDADb
            sfdFile.FileName = "ENL_OK.DBF"
            m_poliza = cmbPoliza.Text.Trim

            ' The busy panel is shown and both buttons are disabled during generation. They are
            ' restored both after success and in the Catch, so a failure does not leave the form
            ' locked.
            pnlProceso.BringToFront()
            Me.btnReporte.Enabled = False
            Me.btnArchivo.Enabled = False
            ' Reset on each run, so only the payroll branch can send a non-zero commission.
            _porcComision = 0.0

            If cmbPoliza.SelectedIndex = 0 Then
                ' Each checkbox chooses whether that entry is produced; ValidaDatos has already
                ' required at least one of them.
                lNomina = chkPolizaNomina.Checked
                lProvisiones = chkPolizaNominaPro.Checked
                If chkAplicar.Checked Then
                    ' A blank box gives a commission of 0. Other text that will not convert stops
                    ' the run and ends in the outer Catch message.
                    Try
                        _porcComision = CDbl(txtPorcentaje.Text.Trim)
                    Catch ex As Exception
                        _porcComision = 0.0
                        If txtPorcentaje.Text.Trim <> "" Then Throw New Exception("Porcentaje de comision no valido: " & txtPorcentaje.Text.Trim, ex)
                    End Try
                End If

                ' The payroll entry uses the period key and its own date bounds. _montosind is
                ' never assigned on this path, so it is sent as 0.
                mCONTA.GeneraPolizaContable(PolizaContableType.vbNominaActual, _
                                            m_periodo, _
                                             m_fechaI, _
                                              m_fechaF, _
                                               file_path, _
                                                lNomina, _
                                                lProvisiones, _
                                                filtroSucursal, _
                                                _montosind, _
                                                _porcComision, _
                                            _PersonalInactivos, _
                                            Me.FiltroEmpresa.Trim, _
                                            Me._CveTipoNomina.Trim, _
                                            cmbInterfase.SelectedIndex)
            ElseIf cmbPoliza.SelectedIndex = 1 Then
                ' Finiquito uses the month range worked out above together with the Finiquito
                ' checkboxes.
                lNomina = chkPolizaFiniquitos.Checked
                lProvisiones = chkPolizaFiniquitosPro.Checked

                mCONTA.GeneraPolizaContable(PolizaContableType.vbFiniquito, _
                                            m_periodo, _
                                             m_fechaI, _
                                              m_fechaF, _
                                               file_path, _
                                                lNomina, _
                                                lProvisiones, _
                                                filtroSucursal, _
                                                _montosind, _
                                                _porcComision, _
                                            _PersonalInactivos, _
                                             Me.FiltroEmpresa.Trim, _
                                            Me._CveTipoNomina.Trim, _
                                            cmbInterfase.SelectedIndex)
            Else
                ' ValidaDatos only rejects an empty box, so text that CDbl cannot convert throws
                ' here and ends in the Catch message with the controls restored.
                _montosind = CDbl(TxtMontoSind.Text)
                ' Sindicalizados reuses the Finiquito checkboxes to choose which entries are
                ' produced.
                lNomina = chkPolizaFiniquitos.Checked
                lProvisiones = chkPolizaFiniquitosPro.Checked

                mCONTA.GeneraPolizaContable(PolizaContableType.vbSindicalizados, _
                                              m_periodo, _
                                             m_fechaI, _
                                              m_fechaF, _
                                               file_path, _
                                                lNomina, _
                                                lProvisiones, _
                                                filtroSucursal, _
                                                _montosind, _
                                                _porcComision, _
                                            _PersonalInactivos, _
                                             Me.FiltroEmpresa.Trim, _
                                            Me._CveTipoNomina.Trim, _
                                            cmbInterfase.SelectedIndex)
            End If

            pnlProceso.SendToBack()
            Me.btnReporte.Enabled = True
            Me.btnArchivo.Enabled = True

            ' Sindicalizados shows no report on its own here; its report comes only from
            ' btnReporte.
            If cmbPoliza.SelectedIndex = 0 Or cmbPoliza.SelectedIndex = 1 Then GeneraReporteSINF()

        Catch ex As Exception
            ' Any failure in generation, in the commission conversion or in the amount conversion
            ' ends here, and the busy panel and buttons are restored.
            pnlProceso.SendToBack()
            Me.btnReporte.Enabled = True
            Me.btnArchivo.Enabled = True
            MessageBox.Show("btnArchivo_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' A change of payroll type reloads the periods for it; this is skipped during load.
    ''' </summary>
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        If Not lContinua Then Exit Sub

        FiltraPeriodos()
    End Sub

#End Region

    ''' <summary>
    ''' Loads the companies allowed for the user login. When there is at least one, it selects the
    ''' first, enables the controls, loads everything for that company and reads the output folder.
    ''' Any exception is shown as a message, and Load still raises lContinua afterwards.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Try
            Me.dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtCOMPANIAS Is Nothing AndAlso Me.dtCOMPANIAS.Rows.Count > 0 Then
                cmbCompania.DataSource = dtCOMPANIAS
                cmbCompania.DisplayMember = "nombre_compania"
                cmbCompania.ValueMember = "CLAVE_COMPANIA"
                ' lContinua is still False here, so the company change handler does nothing;
                ' FiltraPorEmpresa is called directly on the next lines instead.
                cmbCompania.SelectedIndex = 0

                ' HabilitaDesa clears txtfechas, so it must run before FiltraPorEmpresa, which
                ' fills that box through ValoresPeriodo.
                HabilitaDesa(True)
                FiltraPorEmpresa()

                Me.dtPath = CLS_CONTABILIDADb.TomaRuta
                ' The first row's path_archivo is the folder used by default.
                Me.txtPath.Text = CStr(dtPath.Rows(0).Item("path_archivo"))
                file_path = txtPath.Text.Trim
            Else
                ' With no companies, every control is disabled and FiltroEmpresa stays unset.
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches between three layouts. Index 0 shows the payroll panel and the period selector.
    ''' Index 1 shows the Finiquito panel and the month combo, and forces chkInactivos on. Any other
    ''' index shows the Sindicalizados panel and the amount box.
    ''' </summary>
    Private Sub cmbPoliza_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPoliza.SelectedIndexChanged
        If cmbPoliza.SelectedIndex = 0 Then
            pnlFiniquito.Enabled = False
            pnlFiniquito.SendToBack()
            pnlNomina.Enabled = True
            pnlNomina.BringToFront()
            PnlSindicalizados.Enabled = False
            PnlSindicalizados.SendToBack()
            cmbMes.Visible = False
            Label13.Visible = False

            Label10.Visible = True
            cmbNomina.Visible = True
            Label4.Visible = True

            Label15.Visible = False
            Label16.Visible = False
            TxtMontoSind.Visible = False

            chkInactivos.Enabled = True
            chkInactivos.Checked = False

        ElseIf cmbPoliza.SelectedIndex = 1 Then
            pnlFiniquito.Enabled = True
            pnlFiniquito.BringToFront()
            pnlNomina.Enabled = False
            pnlNomina.SendToBack()
            PnlSindicalizados.Enabled = False
            PnlSindicalizados.SendToBack()
            cmbMes.Visible = True
            Label13.Visible = True

            Label10.Visible = False
            cmbNomina.Visible = False
            Label4.Visible = False

            Label15.Visible = False
            Label16.Visible = False
            TxtMontoSind.Visible = False

            chkInactivos.Enabled = False
            chkInactivos.Checked = True

        Else
            ' Each time index 2 is chosen the amount box is reset to this default, and any amount
            ' typed earlier is replaced.
            TxtMontoSind.Text = "19045.20"
            pnlFiniquito.Enabled = False
            pnlFiniquito.SendToBack()
            pnlNomina.Enabled = False
            pnlNomina.SendToBack()
            PnlSindicalizados.Enabled = True
            PnlSindicalizados.BringToFront()
            cmbMes.Visible = False
            Label13.Visible = False

            Label10.Visible = False
            cmbNomina.Visible = False
            Label4.Visible = False

            Label15.Visible = True
            Label16.Visible = True
            TxtMontoSind.Visible = True

            chkInactivos.Enabled = True
            chkInactivos.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Checks that, for the current kind, at least one entry checkbox is set, or for Sindicalizados
    ''' that the amount box is not empty. It shows a message and returns False otherwise. It does
    ''' not check whether the amount is numeric.
    ''' </summary>
    Private Function ValidaDatos() As Boolean
        If cmbPoliza.SelectedIndex = 0 Then
            If chkPolizaNomina.Checked = False And chkPolizaNominaPro.Checked = False Then
                MessageBox.Show("Indique poliza a generar", "Presione le botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        ElseIf cmbPoliza.SelectedIndex = 1 Then
            If chkPolizaFiniquitos.Checked = False And chkPolizaFiniquitosPro.Checked = False Then
                MessageBox.Show("Indique poliza a generar", "Presione le botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Else
            If TxtMontoSind.Text = "" Then
                MessageBox.Show("Indique Monto a Repartir", "Presione le botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Exports the entry detail to Excel. It builds a DataGrid that is never shown, gives it a
    ''' column style, binds the detail table and passes it to Funciones.ExportaDataGrid2Excel. Any
    ''' failure, including an unloaded mPERIODO, ends in the message.
    ''' </summary>
    Private Sub btnDetalle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle.Click

        Try

            Me.mCONTA = New CLS_CONTABILIDADb
            Dim dgDetalle As New DataGrid
            Dim TS As New DataGridTableStyle
            ' The table style has to be added before SetTableStyle, which reads TableStyles(0).
            dgDetalle.TableStyles.Add(TS)
            SetTableStyle(dgDetalle)

            Dim dtDetallePoliza As DataTable
            Dim _FechaI As Date
            Dim _FechaF As Date
            Dim _mes As Integer
            Dim EjercicioD As Integer

            ' Payroll and Finiquito take the month from cmbMes and the year from Ejercicio;
            ' Sindicalizados takes cmbMes2 and Ejercicio2. For payroll these dates are worked out
            ' but the call below uses the period bounds.
            If cmbPoliza.SelectedIndex = 0 Or cmbPoliza.SelectedIndex = 1 Then
                EjercicioD = Ejercicio
                _mes = cmbMes.SelectedIndex + 1
                _FechaI = New Date(EjercicioD, _mes, 1)
                _FechaF = New Date(EjercicioD, _mes, Date.DaysInMonth(EjercicioD, _mes))
            Else
                EjercicioD = Ejercicio2
                _mes = cmbMes2.SelectedIndex + 1
                _FechaI = New Date(EjercicioD, _mes, 1)
                _FechaF = New Date(EjercicioD, _mes, Date.DaysInMonth(EjercicioD, _mes))
            End If


            If cmbPoliza.SelectedIndex = 0 Then
                ' The Nomina detail uses the period held in mPERIODO, which ValoresPeriodo or
                ' GeneraReporteSINF last loaded.
                dtDetallePoliza = mCONTA.GetDetallePolizaNomina(mPERIODO.Clave, _
                                                                mPERIODO.FechaInicial, _
                                                                mPERIODO.FechaFinal)
            Else
                ' Finiquito and Sindicalizados still pass mPERIODO.Clave, with the calendar month
                ' range in place of the period bounds.
                dtDetallePoliza = mCONTA.GetDetallePolizaNomina(mPERIODO.Clave, _
                                                                _FechaI, _
                                                                _FechaF)
            End If


            dgDetalle.DataSource = dtDetallePoliza
            Funciones.ExportaDataGrid2Excel(dgDetalle)
        Catch ex As Exception
            MessageBox.Show("btnDetalle_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds 16 text columns to the first table style and makes the style read-only with no row
    ''' headers. Each MappingName must match a column name in the detail table for that column to
    ''' show. Amount columns show "0" for nulls; the others show an empty string.
    ''' </summary>
    Private Sub SetTableStyle(ByVal dg As DataGrid)
        Try
            Dim col As DataGridTextBoxColumn
            ' This needs at least one table style already on the grid; otherwise the exception is
            ' caught and shown.
            Dim TS As DataGridTableStyle = dg.TableStyles(0)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_TRABAJADOR"
            col.HeaderText = "Clave Trabajador"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_COMPANIA"
            col.HeaderText = "Clave Compañia"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_SUCURSAL"
            col.HeaderText = "Clave Sucursal"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_DEPTO"
            col.HeaderText = "Clave Depto"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_PUESTO"
            col.HeaderText = "Clave Puesto"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_CENTRO"
            col.HeaderText = "Clave Centro"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_CONCEPTO"
            col.HeaderText = "Concepto"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "total"
            col.HeaderText = "Total"
            ' For example, 1234.5 is shown as "1,234.50".
            col.Format = "###,##0.00"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = "0"
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "cargo"
            col.HeaderText = "Cargo"
            col.Format = "##,##0.00"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = "0"
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "credito"
            col.HeaderText = "Credito"
            col.Format = "##,##0.00"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = "0"
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "cuenta_cargo"
            col.HeaderText = "Cta Cargo"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "cuenta_credito"
            col.HeaderText = "Cta Credito"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "fecha"
            col.HeaderText = "Fecha"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "tipo_poliza"
            col.HeaderText = "Tipo Poliza"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "descripcion"
            col.HeaderText = "Descripcion"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "origen"
            col.HeaderText = "Origen"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 50
            col.NullText = ""
            TS.GridColumnStyles.Add(col)

            TS.ReadOnly = True
            TS.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an SQL IN list from the checked items' ValueMember values. For example, Campo
    ''' "CLAVE_SUCURSAL" with items 01 and 02 checked gives "CLAVE_SUCURSAL in ('01','02')".
    ''' </summary>
    Function ArmaCadenaSql(ByVal CheckList As CheckedListBox, ByVal Campo As String, ByVal StartChar As String, ByVal EndChar As String) As String
        Dim CadenaFiltro As String = Campo & " in " & StartChar
        Dim ItemCollection As CheckedListBox.CheckedItemCollection = CheckList.CheckedItems
        Dim Conta As Integer

        For Conta = 0 To ItemCollection.Count - 1
            ' Each checked item is selected so that SelectedValue returns its value member. As a
            ' result, the last checked item is left selected in the list.
            CheckList.SelectedItem = ItemCollection(Conta)
            ' Single quotes inside a value are doubled, so AB'C becomes 'AB''C' in the SQL text.
            CadenaFiltro = CadenaFiltro & "'" & CheckList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next
        ' Drops the last character: the trailing comma when items are checked, or StartChar itself
        ' when none are.
        CadenaFiltro = Mid(CadenaFiltro, 1, Len(CadenaFiltro) - 1)
        CadenaFiltro += EndChar

        Return CadenaFiltro
    End Function

    ''' <summary>
    ''' Reads the payroll type from cmbNomina, loads that type's periods for the current company,
    ''' selects the first one and loads its values. It expects at least one period row, and
    ''' cmbNomina must already be bound.
    ''' </summary>
    Private Sub FiltraPeriodos()
        Me._CveTipoNomina = CStr(Me.cmbNomina.SelectedValue)

        Me.dtPERIODOS = CLS_CONTABILIDADb.GetPeriodosByTipoNominaEmpresa(Me._CveTipoNomina.Trim, Me.FiltroEmpresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' After load, this can also raise cmbPeriodos_SelectedIndexChanged, so ValoresPeriodo may
        ' run twice; it only reads the values again.
        cmbPeriodos.SelectedIndex = 0
        ValoresPeriodo()
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If Not lContinua Then Exit Sub
        ValoresPeriodo()
    End Sub

    ''' <summary>
    ''' Loads the period shown in cmbPeriodos for the current company and payroll type, and copies
    ''' its bounds into m_fechaI and m_fechaF. The dates pass through ToString and CDate, which
    ''' keeps any time part; GeneraReporteSINF uses ToShortDateString, which drops it.
    ''' </summary>
    Private Sub ValoresPeriodo()
        m_periodo = cmbPeriodos.Text.Trim
        Me.mPERIODO = CLS_PERIODO.GetPeriodoByClaveEmpresaTN(m_periodo, Me.FiltroEmpresa.Trim, Me._CveTipoNomina.Trim)

        m_fechaI = CDate(mPERIODO.FechaInicial.ToString)
        m_fechaF = CDate(mPERIODO.FechaFinal.ToString)

        ' Shows the range in the read-only text box, for example "Del <start> al <end>".
        txtfechas.Text = "Del " & m_fechaI & " al " & m_fechaF
    End Sub

    ''' <summary>
    ''' Picks and shows one Crystal report, based on the entry kind and gPARAMS02.ClaveFormulario.
    ''' Payroll first loads the period again; the other two kinds set a calendar month range. Some
    ''' keys show nothing. The Finally block closes and disposes the report and its viewer once the
    ''' modal viewer has closed.
    ''' </summary>
    Private Sub GeneraReporteSINF()
        Dim rpt_sinf2 As RPT_INTERFASE_SINF2

        Try
            Dim rpt_sinf As RPT_INTERFASE_SINFGPESASA
            Dim rpt_sinffin As RPT_INTERFASE_SINF_FIN
            Dim rpt_sinfest As RPT_INTERFASE_SINF_EST
            Dim rpt_gardazo As RPT_INTERFASE_GARDAZO
            Dim rpt_estandar As RPT_INTERFASE_SINFESTANDAR
            Dim rpt_sinfprissman As RPT_INTERFASE_SINFGVELRARIASA
            Dim nombrePoliza As String
            ' Sindicalizados uses Ejercicio2 and the other kinds use Ejercicio. The year is kept
            ' as text and turned back into an integer with CInt below.
            Dim anio_ejercicio As String = CStr(IIf(cmbPoliza.SelectedIndex = 2, Ejercicio2, Ejercicio))
            nombrePoliza = cmbPoliza.Text.Trim

            If cmbPoliza.SelectedIndex = 0 Then
                m_periodo = cmbPeriodos.Text.Trim
                ' This lookup is by period, company and payroll type. It overwrites m_fechaI and
                ' m_fechaF with the date part of the period bounds.
                Me.mPERIODO = CLS_PERIODO.GetPeriodoByClaveEmpresaTN(m_periodo, Me.FiltroEmpresa.Trim, Me._CveTipoNomina.Trim)

                m_fechaI = CDate(mPERIODO.FechaInicial.ToShortDateString)
                m_fechaF = CDate(mPERIODO.FechaFinal.ToShortDateString)

                Select Case gPARAMS02.ClaveFormulario.Trim

                    Case "ZENRANOR"
                        ' ZENRANOR and IXBEFEN show a report only for the two E-SASA interfaces,
                        ' items 2 and 3 of cmbInterfase.
                        If cmbInterfase.SelectedIndex = 2 Or cmbInterfase.SelectedIndex = 3 Then
                            rpt_sinf = New RPT_INTERFASE_SINFGPESASA
                            ' @TIPO is set to 0 for the payroll version of this report.
                            rpt_sinf.SetParameterValue("@TIPO", 0)
                            Me.frm = New CR_VISOR
                            frm.ReporteLogon(rpt_sinf)
                            Me.frm.crvVisor.ReportSource = rpt_sinf
                            Me.frm.ShowDialog()
                        End If
                    Case "RSA"
                        rpt_sinfest = New RPT_INTERFASE_SINF_EST
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_sinfest)
                        Me.frm.crvVisor.ReportSource = rpt_sinfest
                        Me.frm.ShowDialog()
                    Case "GARDAZO"
                        rpt_gardazo = New RPT_INTERFASE_GARDAZO
                        ' GARDAZO receives the entry type and every run value. The branch filter,
                        ' commission and inactive flag come from fields that only btnArchivo_Click
                        ' sets.
                        rpt_gardazo.SetParameterValue("@TIPOPOLIZA", PolizaContableType.vbNominaActual)
                        rpt_gardazo.SetParameterValue("@CLAVE_PERIODO", m_periodo)
                        rpt_gardazo.SetParameterValue("@fecha_i", m_fechaI)
                        rpt_gardazo.SetParameterValue("@fecha_f", m_fechaF)
                        rpt_gardazo.SetParameterValue("@filtroSucursal", filtroSucursal)
                        rpt_gardazo.SetParameterValue("@Comision", _porcComision)
                        rpt_gardazo.SetParameterValue("@INACTIVOS", _PersonalInactivos)
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_gardazo)
                        Me.frm.crvVisor.ReportSource = rpt_gardazo
                        Me.frm.ShowDialog()
                    Case "PELDADOR"
                        rpt_sinfest = New RPT_INTERFASE_SINF_EST
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_sinfest)
                        Me.frm.crvVisor.ReportSource = rpt_sinfest
                        Me.frm.ShowDialog()
                    Case "BAHIA"
                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()

                    Case "IXBEFEN"
                        If cmbInterfase.SelectedIndex = 2 Or cmbInterfase.SelectedIndex = 3 Then
                            rpt_sinfprissman = New RPT_INTERFASE_SINFGVELRARIASA
                            rpt_sinfprissman.SetParameterValue("@TIPO", 0)
                            frm = New CR_VISOR
                            frm.ReporteLogon(rpt_sinfprissman)
                            Me.frm.crvVisor.ReportSource = rpt_sinfprissman
                            Me.frm.ShowDialog()
                        End If

                    Case "FENDAZO"
                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()

                    Case "TELBEREN"
                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()

                    Case "JALSARA"

                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()

                    Case "IXRALIO"

                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()
                    Case "ALMEVEL"

                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()

                    ' For these keys the payroll case shows no report.
                    Case "BRAREMEX", "ALLE", "VELNENEX", "MELVIZO", "LORVADEX", "GFX", "ROYAL"

                    Case "VELNOTRO"

                    ' Keys not listed above get the standard report for payroll.
                    Case Else

                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()

                End Select

            Else

                ' The month dates are taken as btnArchivo_Click takes them: cmbMes for Finiquito,
                ' cmbMes2 for Sindicalizados, in the fiscal year held in anio_ejercicio.
                Dim mesR As Integer = CInt(IIf(cmbPoliza.SelectedIndex = 2, cmbMes2.SelectedIndex, cmbMes.SelectedIndex)) + 1
                m_fechaI = New Date(CInt(anio_ejercicio), mesR, 1)
                m_fechaF = New Date(CInt(anio_ejercicio), mesR, Date.DaysInMonth(CInt(anio_ejercicio), mesR))

                ' BAHIA, FENDAZO, TELBEREN, JALSARA and ALMEVEL have no case here, so for
                ' Finiquito and Sindicalizados they fall to Case Else.
                Select Case gPARAMS02.ClaveFormulario.Trim

                    Case "ZENRANOR"
                        If cmbInterfase.SelectedIndex = 2 Or cmbInterfase.SelectedIndex = 3 Then
                            rpt_sinf = New RPT_INTERFASE_SINFGPESASA
                            Me.frm = New CR_VISOR
                            frm.ReporteLogon(rpt_sinf)
                            Me.frm.crvVisor.ReportSource = rpt_sinf
                            Me.frm.ShowDialog()
                        End If
                    Case "RSA"
                        rpt_sinfest = New RPT_INTERFASE_SINF_EST
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_sinfest)
                        Me.frm.crvVisor.ReportSource = rpt_sinfest
                        Me.frm.ShowDialog()
                    Case "GARDAZO"
                        rpt_gardazo = New RPT_INTERFASE_GARDAZO
                        ' GARDAZO is passed vbFiniquito here for both Finiquito and
                        ' Sindicalizados, and m_periodo is whatever period was last loaded.
                        rpt_gardazo.SetParameterValue("@TIPOPOLIZA", PolizaContableType.vbFiniquito)
                        rpt_gardazo.SetParameterValue("@CLAVE_PERIODO", m_periodo)
                        rpt_gardazo.SetParameterValue("@fecha_i", m_fechaI)
                        rpt_gardazo.SetParameterValue("@fecha_f", m_fechaF)
                        rpt_gardazo.SetParameterValue("@filtroSucursal", filtroSucursal)
                        rpt_gardazo.SetParameterValue("@Comision", _porcComision)
                        rpt_gardazo.SetParameterValue("@INACTIVOS", _PersonalInactivos)
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_gardazo)
                        Me.frm.crvVisor.ReportSource = rpt_gardazo
                        Me.frm.ShowDialog()
                    Case "PELDADOR"
                        rpt_sinfest = New RPT_INTERFASE_SINF_EST
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_sinfest)
                        Me.frm.crvVisor.ReportSource = rpt_sinfest
                        Me.frm.ShowDialog()

                    Case "IXBEFEN"
                        If cmbInterfase.SelectedIndex = 2 Or cmbInterfase.SelectedIndex = 3 Then
                            rpt_sinfprissman = New RPT_INTERFASE_SINFGVELRARIASA
                            rpt_sinfprissman.SetParameterValue("@TIPO", 0)
                            frm = New CR_VISOR
                            frm.ReporteLogon(rpt_sinfprissman)
                            Me.frm.crvVisor.ReportSource = rpt_sinfprissman
                            Me.frm.ShowDialog()
                        End If
                    Case "IXRALIO"
                        rpt_estandar = New RPT_INTERFASE_SINFESTANDAR
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_estandar)
                        Me.frm.crvVisor.ReportSource = rpt_estandar
                        Me.frm.ShowDialog()
                    ' These keys, and VELNOTRO below, show no report for Finiquito or
                    ' Sindicalizados.
                    Case "BRAREMEX", "ALLE", "VELNENEX", "MELVIZO", "LORVADEX", "GFX", "ROYAL"


                    Case "VELNOTRO"


                    Case Else
                        rpt_sinffin = New RPT_INTERFASE_SINF_FIN
                        ' The fallback report gets an empty period key and only the month bounds.
                        rpt_sinffin.SetParameterValue("@CLAVE_PERIODO", "")
                        rpt_sinffin.SetParameterValue("@fecha_i", m_fechaI)
                        rpt_sinffin.SetParameterValue("@fecha_f", m_fechaF)
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt_sinffin)
                        Me.frm.crvVisor.ReportSource = rpt_sinffin
                        Me.frm.ShowDialog()

                End Select

            End If


        Catch ex As Exception
            ' The message says btnReporte_Click, but this method is also called from
            ' btnArchivo_Click.
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            ' ShowDialog is modal, so the viewer is already closed when this runs. Releasing the
            ' report and the viewer here, and clearing frm, happens both on success and on
            ' failure.
            If Not Me.frm Is Nothing Then
                Dim doc As ReportDocument = TryCast(Me.frm.crvVisor.ReportSource, ReportDocument)
                If Not doc Is Nothing Then
                    doc.Close()
                    doc.Dispose()
                End If
                Me.frm.Dispose()
                Me.frm = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick the output folder, starting from the current one. The chosen path goes
    ''' through Funciones.mod_path_ and is saved with ActualizaRuta; Cancel leaves the path as it
    ''' was.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        folbDialog.SelectedPath = Me.txtPath.Text
        If folbDialog.ShowDialog = DialogResult.OK Then
            file_path = Funciones.mod_path_(Me.folbDialog.SelectedPath)
            Me.txtPath.Text = file_path.Trim
            CLS_CONTABILIDADb.ActualizaRuta(Me.txtPath.Text)
        End If
    End Sub

    Private Sub chkAplicar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicar.CheckedChanged
        ' The percentage box and its label are active only while chkAplicar is checked.
        txtPorcentaje.Enabled = chkAplicar.Checked
        lblPorcentaje.Enabled = chkAplicar.Checked
    End Sub

    Private Sub PnlSindicalizados_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PnlSindicalizados.Paint

    End Sub

    Private Sub cmbCompania_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCompania.SelectedIndexChanged
        ' After load, a change of company reloads every catalog that depends on it.
        If Me.lContinua Then FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the selected company. Order matters: cmbNomina is bound
    ''' before FiltraPeriodos reads its value, and the years are bound before Ejercicio and
    ''' Ejercicio2 are read.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        Me.FiltroEmpresa = CStr(Me.cmbCompania.SelectedValue)

        ' The branch list shows names but returns CLAVE_SUCURSAL values, which ArmaCadenaSql puts
        ' into the filter.
        Me.dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, Me.FiltroEmpresa)

        Me.chkLSucursal.DataSource = Me.dtSUCURSALES
        Me.chkLSucursal.DisplayMember = "nombre_sucursal"
        Me.chkLSucursal.ValueMember = "CLAVE_SUCURSAL"

        Me.dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, Me.FiltroEmpresa.Trim)
        cmbNomina.DataSource = Me.dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"


        FiltraPeriodos()

        Me.dtEJERCICIOS = CLS_CONTABILIDAD.GetEjerciciosAcumuladosEmpresa(Me.FiltroEmpresa.Trim)
        Me.cmbEjercicio.DataSource = Me.dtEJERCICIOS
        Me.cmbEjercicio.DisplayMember = "ejercicio"
        Me.cmbEjercicio.ValueMember = "ejercicio"

        ' Both year combos bind the same DataTable through the form's BindingContext, so they
        ' share one current position.
        Me.cmbEjercicio2.DataSource = Me.dtEJERCICIOS
        Me.cmbEjercicio2.DisplayMember = "ejercicio"
        Me.cmbEjercicio2.ValueMember = "ejercicio"

        Me.cmbEjercicio.SelectedIndex = 0
        Me.cmbEjercicio2.SelectedIndex = 0

        ' The years are copied into fields because btnArchivo_Click, btnDetalle_Click and
        ' GeneraReporteSINF read the fields, not the combos.
        Me.Ejercicio = CInt(Me.cmbEjercicio.SelectedValue)
        Me.Ejercicio2 = CInt(Me.cmbEjercicio2.SelectedValue)

    End Sub

    ''' <summary>
    ''' After load, each year combo keeps its field up to date; during load FiltraPorEmpresa sets
    ''' the fields directly.
    ''' </summary>
    Private Sub cmbEjercicio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If Me.lContinua Then
            Me.Ejercicio = CInt(Me.cmbEjercicio.SelectedValue)
        End If
    End Sub

    Private Sub cmbEjercicio2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicio2.SelectedIndexChanged
        If Me.lContinua Then
            Me.Ejercicio2 = CInt(Me.cmbEjercicio2.SelectedValue)
        End If
    End Sub


    ''' <summary>
    ''' Enables or disables every working control at once, and always clears the period date text.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbCompania.Enabled = Valor
        Me.cmbPoliza.Enabled = Valor
        Me.cmbEjercicio2.Enabled = Valor
        Me.cmbMes2.Enabled = Valor
        Me.TxtMontoSind.Enabled = Valor
        Me.chkInactivos.Enabled = Valor
        Me.cmbInterfase.Enabled = Valor
        Me.txtPath.Enabled = Valor
        Me.Button1.Enabled = Valor
        Me.btnReporte.Enabled = Valor
        Me.btnArchivo.Enabled = Valor
        Me.btnDetalle.Enabled = Valor
        Me.cmbNomina.Enabled = Valor
        Me.cmbPeriodos.Enabled = Valor
        Me.chkPolizaNomina.Enabled = Valor
        Me.chkPolizaNominaPro.Enabled = Valor
        Me.chkAplicar.Enabled = Valor
        Me.txtPorcentaje.Enabled = Valor
        Me.txtfechas.Enabled = Valor
        Me.txtfechas.Text = ""
    End Sub

End Class
End Namespace
