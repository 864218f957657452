'Nomina Definitiva
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPNOM
''' <summary>
''' Filter form for the payroll ("NOMINA") or settlement ("FINIQUITO") detail report. The user
''' narrows a worker list by group, company, branch, worker type, grouping key, pay type, period and
''' dates. The workers left in the right-hand grid are written to a table through a stored
''' procedure, and a second procedure prepares the data for the PreNomina_Unico report.
''' </summary>
Public Class NR87A013
    Inherits System.Windows.Forms.Form

    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    ''' <summary>
    ''' Periods for the chosen payroll type, company, group and year; FiltraPeriodos rebinds
    ''' cmbPeriodos to it.
    ''' </summary>
    Dim dtPERIODOS As DataTable

    Dim dtCOMPANIAS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtDIVISIONES As DataTable
    Dim dtREGPATRONAL As DataTable
    Dim dtGRUPOS As DataTable
    Dim dtEJERCICIOS As DataTable
    ''' <summary>
    ''' The worker WHERE fragment saved by FiltraTrabajadores before the amount filter is built.
    ''' btnAceptar_Click starts from it, so FiltraTrabajadores must have run before the report is
    ''' requested.
    ''' </summary>
    Dim CadenaFiltroOriginal As String
    ''' <summary>
    ''' Worker filter built by FiltraTrabajadores: ANDed "(column in (...))" clauses.
    ''' btnAceptar_Click later rewrites it with plain column names for the report procedure.
    ''' </summary>
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Second filter passed to the worker query, on the importe column and, for payroll, on the
    ''' cancelada column.
    ''' </summary>
    Dim CadenaFiltro2 As String
    ''' <summary>
    ''' Stays False until FiltraPorGrupo finds at least one company. Every change handler checks it,
    ''' so the bindings and SelectedIndex sets done during setup do not start filtering early.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim NominaCan As String
    Dim _Operacion_Origen As String
    Dim _tipreporte As String
    ''' <summary>
    ''' Company key currently selected in cmbEmpresa. The value "*" turns on the multi-company check
    ''' list.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Group key currently selected in cmbGrupo, passed to every catalog query and to both report
    ''' procedures.
    ''' </summary>
    Dim FiltroGrupo As String
    ''' <summary>
    ''' Must be set before the form loads. "N" selects payroll mode; any other value selects
    ''' settlement mode and the "F." column names in the filters.
    ''' </summary>
    Public Property Operacion_Origen() As String
        Get
            Return Me._Operacion_Origen
        End Get
        Set(ByVal Value As String)
            Me._Operacion_Origen = Value
        End Set
    End Property

    Public cmbOpcionSeleccionada As String = ""

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Disables the company check list until FiltraPorEmpresa sees the "*" company, sets both date
    ''' pickers to today, then loads the catalogs.
    ''' </summary>
    Private Sub NR87A013_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkEmpresa.Enabled = False
        btnSeleccion1.Enabled = False
        chkMostrarFirma.Checked = True
        cmbFechaFin.SelectedIndex = 0

        ' Index 1 is later sent as the string "1" in @VEREMPSUC.
        cmbMostrarDatos.SelectedIndex = 1
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Switches the screen between payroll and settlement mode, prepares the grids, and loads the
    ''' groups. The first group starts the chain FiltraPorGrupo → FiltraPorEmpresa →
    ''' FiltraPeriodos/FiltraTrabajadores.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        If _Operacion_Origen = "N" Then
            pnlFiniquitos.Visible = False
            _tipreporte = "NOMINA"
            Label3.Text = "DETALLE DE NOMINA"
        Else
            pnlFiniquitos.Visible = True
            ' Settlement mode hides the year selector, but FiltraPeriodos still reads
            ' cmbEjercicio.Text.
            cmbEjercicio.Visible = False
            Label20.Visible = False
            _tipreporte = "FINIQUITO"
            Label3.Text = "DETALLE DE FINIQUITO"
        End If

        ' Both grids need their column styles before any worker table is bound.
        SetTableStyle1_()
        SetTableStyle2_()
        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")
        If Not dtGRUPOS Is Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupo.Enabled = True
            cmbGrupo.DataSource = dtGRUPOS
            cmbGrupo.DisplayMember = "DESCRIPCION"
            cmbGrupo.ValueMember = "CLAVE"
            cmbGrupo.SelectedIndex = 0
            FiltraPorGrupo()
        Else
            ' Without groups, every input is disabled and lContinua stays False, so no handler
            ' ever filters.
            HabilitaDesa(False)
        End If
    End Sub

    ''' <summary>
    ''' Loads the companies the current user may see in the selected group and selects the first
    ''' one. On the first pass, FiltraPorEmpresa runs before lContinua becomes True, so the
    ''' rebinding inside it does not re-enter through the handlers.
    ''' </summary>
    Private Sub FiltraPorGrupo()
        FiltroGrupo = CStr(cmbGrupo.SelectedValue)
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim, FiltroGrupo.Trim, "")
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "descripcion_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            ' From here on, later group, company or criteria changes refilter through the
            ' handlers.
            lContinua = True
        Else
            ' A group with no companies disables everything except cmbGrupo, so another group can
            ' still be picked.
            HabilitaDesa(False)
            cmbGrupo.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control, as Tab does.
    ''' </summary>
    Private Sub NR87A013_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Return Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Runs in two stages. Stage 1 clears the user's worker list with operation "C", then inserts
    ''' each worker in dtgTrab2 with operation "I". Stage 2 runs the P1 procedure with every
    ''' criterion and shows the report. A failure in stage 1 skips stage 2, and the Finally block
    ''' always restores the buttons and cursor.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim oRep As PreNomina_Unico
        Dim oVisor As CR_VISOR
        Dim sNombre As String = ""
        Dim i As Integer
        Dim rowsAffected As Integer
        Dim Sql_Cnn As SqlConnection
        Dim Sql_Cmd As SqlCommand

        Dim Fecha As String
        Dim Contrato As String
        Dim cArchivo As String
        Dim ruta_dir As String
        Dim cSoloResumen As String
        Dim cMostrarFirma As String

        Dim ListOfSelectedItems As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim strVendor As String
        Dim cTrabajador As String
        Dim cNumeroProveedor As String
        Dim row As DataRow
        Dim lPaso1 As Boolean = True

        Try
            ' The report parameters expect "SI"/"NO" strings, not Booleans.
            cSoloResumen = CStr(IIf(chkbSoloResumen.Checked, "SI", "NO"))
            cMostrarFirma = CStr(IIf(chkMostrarFirma.Checked, "SI", "NO"))
            ' The buttons stay disabled while the procedures and the viewer run, and are
            ' re-enabled in the Finally block.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            btnFirma.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            sNombre = ""
            ' Turns the aliased columns of the worker query into the plain column names the report
            ' procedure filters on. For example, "(T.cve340 in ('01'))" becomes "(CLAVE_COMPANIA
            ' in ('01'))".
            CadenaFiltro = CadenaFiltroOriginal
            CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
            CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
            CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
            CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
            CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
            CadenaFiltro = CadenaFiltro.Replace("T.cve110", "CLAVE_PUESTO")
            CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
            CadenaFiltro = CadenaFiltro.Replace("RP.cve13", "REGPAT_CLAVE")
            CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
            If InStr(CadenaFiltro, "/") <> 0 Then
                CadenaFiltro = Mid(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)
            End If

            ' One connection and one command serve both stages. Parameters are cleared after each
            ' call because the same command object is reused.
            Sql_Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Sql_Cnn.Open()
            Sql_Cmd = New SqlCommand
            Sql_Cmd.Connection = Sql_Cnn
            ' CommandTimeout is in seconds.
            Sql_Cmd.CommandTimeout = 30000
            Sql_Cmd.CommandType = CommandType.StoredProcedure
            Sql_Cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
            Sql_Cmd.Parameters.Add("@operacion", "C")
            Sql_Cmd.Parameters.Add("@clave_trabajador", "")
            Sql_Cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            rowsAffected = Sql_Cmd.ExecuteNonQuery()
            Sql_Cmd.Parameters.Clear()

            ' Only the rows currently in the right-hand grid reach the report, including any moved
            ' there by hand with the transfer buttons.
            For Each row In CType(dtgTrab2.DataSource, DataTable).Rows
                cTrabajador = CStr(row("CLAVE_TRABAJADOR"))
                Sql_Cmd.CommandType = CommandType.StoredProcedure
                Sql_Cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                Sql_Cmd.Parameters.Add("@operacion", "I")
                Sql_Cmd.Parameters.Add("@clave_trabajador", cTrabajador)
                Sql_Cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                rowsAffected = Sql_Cmd.ExecuteNonQuery()
                Sql_Cmd.Parameters.Clear()
            Next
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click (Paso 1)  : " & ex.Message)
            ' Marks stage 1 as failed so stage 2 exits at once without running the report
            ' procedure on a partial worker list.
            lPaso1 = False
        End Try

        Try
            If Not lPaso1 Then Exit Try
            Sql_Cmd.CommandType = CommandType.StoredProcedure
            ' Builds the report data from the worker list filled in stage 1, for the user passed
            ' in @USUARIO.
            Sql_Cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"

            Sql_Cmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
            Sql_Cmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
            Sql_Cmd.Parameters.Add("@FECHAPAGO", Now.Date)
            ' NominaCan is set by FiltraTrabajadores, so a report requested before any filtering
            ' receives no caption.
            Sql_Cmd.Parameters.Add("@NOMINACAN", NominaCan)
            Sql_Cmd.Parameters.Add("@VERSALDOS", "S")
            Sql_Cmd.Parameters.Add("@VALESESPECIE", "N")
            Sql_Cmd.Parameters.Add("@AGRUPACION", cmbOpcionSeleccionada.Trim)
            Sql_Cmd.Parameters.Add("@FORMATO", "D")
            Sql_Cmd.Parameters.Add("@OPERACION_ORIGEN", _Operacion_Origen)
            ' Several combos are sent by their SelectedIndex, not their text. The procedure
            ' therefore depends on the order of their items.
            Sql_Cmd.Parameters.Add("@FIN_ACTIVO", CObj(cmbEstadoFin.SelectedIndex))
            Sql_Cmd.Parameters.Add("@FECHA_I", dtpFechaIni.Value)
            Sql_Cmd.Parameters.Add("@FECHA_F", dtpFechaFin.Value)
            Sql_Cmd.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString) '5.2.3.3
            ' The filter rewritten at the top of this method, with the pay-type and
            ' active/inactive clauses removed.
            Sql_Cmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim) '5.2.2.13
            Sql_Cmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)  '5.2.3.3
            Sql_Cmd.Parameters.Add("@VERIMPORTES", CObj(cmbTipoRecibo.SelectedIndex))
            Sql_Cmd.Parameters.Add("@TIPONOMINA", cmbNomina.SelectedValue)
            Sql_Cmd.Parameters.Add("@TIPOINFORMACION", "N")
            Sql_Cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            Sql_Cmd.Parameters.Add("@CVEGRUPO", FiltroGrupo.Trim)
            rowsAffected = Sql_Cmd.ExecuteNonQuery()
            Sql_Cmd.Parameters.Clear()
            ' The report's parameters are set after the procedure has filled its data, and before
            ' the viewer logs on and binds it.
            oRep = New PreNomina_Unico()

            oRep.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)  ''5.2.3.3
            oRep.SetParameterValue("@SoloResumen", cSoloResumen.Trim.ToUpper)
            oRep.SetParameterValue("@MostrarFirmas", cMostrarFirma.Trim.ToUpper)
            oRep.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)

            oRep.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            oRep.SetParameterValue("@OPERACION", 0)


            ' Each grouping subreport receives the same grouping field as the main report, so
            ' subtotals match the main grouping.
            oRep.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada, "srPRECEPCIONESGRUPO")
            oRep.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada, "srDEDUCCIONESGRUPO")
            oRep.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada, "srFORMULASGRUPO")

            oVisor = New CR_VISOR()

            ' Logs the report on to the database before it is given to the viewer, so the report
            ' can load its data.
            oVisor.ReporteLogon(oRep)

            oVisor.crvVisor.ReportSource = oRep

            oVisor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click (Paso 2)  : " & ex.Message)
        Finally
            ' The dialog is disposed whether or not the report showed, then the UI state and the
            ' SQL objects are released.
            If Not oVisor Is Nothing Then
                oVisor.Dispose()
                oVisor.Close()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            btnFirma.Enabled = True
            If Not Sql_Cnn Is Nothing Then Sql_Cnn.Close()
            If Not Sql_Cmd Is Nothing Then Sql_Cmd.Dispose()
            If Not Sql_Cnn Is Nothing Then Sql_Cnn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Fills cmbPeriodos for the current payroll type, company, group and year.
    ''' </summary>
    Private Sub FiltraPeriodos()

        Dim ejer As Integer
        ' cmbEjercicio must hold a year; an empty or non-numeric text makes CInt throw. When no
        ' periods come back, cmbPeriodos is left empty.
        ejer = CInt(cmbEjercicio.Text.Trim)
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNominaEmpresaByGrupoEjercicio(CStr(cmbNomina.SelectedValue), FiltroEmpresa.Trim, FiltroGrupo.Trim, ejer)
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            cmbPeriodos.SelectedIndex = 0
        Else
            ' With no periods, cmbPeriodos.Text is empty, and ValidaCalculo then skips its
            ' pending-calculation check.
            cmbPeriodos.DataSource = Nothing
            cmbPeriodos.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Binds a DataTable to a check list with the given display and value columns. Binding leaves
    ''' every item unchecked, so callers follow it with CheckListItems_ where needed. It always
    ''' returns Nothing.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        Return Nothing
    End Function

    ''' <summary>
    ''' A payroll-type change only reloads periods. Worker refiltering follows through cmbPeriodos's
    ''' handler when the rebinding changes its selection.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all four select/deselect buttons and rebuilds the worker list after the
    ''' toggle.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(chkEmpresa, btnSeleccion1, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Uses the button caption as state. A caption starting with "S" means "select all", and so
    ''' does an empty selection. Checking all swaps the "S" for "Des", for example "Seleccionar"
    ''' becomes "Deseleccionar"; unchecking reverses the swap.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim texto As String

        texto = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or texto = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Checks every item of the list. The checked set is what FiltraTrabajadores reads to build its
    ''' IN clauses.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Rebinds the grouping check list to the catalog matching the chosen text, with every item
    ''' checked. Other choices clear and disable the list, and FiltraTrabajadores then filters them
    ''' with a not-equal test instead of a list.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        ' Binding a new list leaves its items unchecked, so each case checks them all and sets
        ' the caption to its "Deseleccionar" form.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Divisiones" Then
            infoLstconceptos(chkAgrupado, dtDIVISIONES, "DESCRIPCION", "CLAVE")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtREGPATRONAL, "descripcion_registro", "registro_patronal")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        ' Stored for the report's grouping parameters even when the list is disabled.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()
    End Sub

    ''' <summary>
    ''' Adds a single CLAVE_TRABAJADOR column to the first table style already defined on the left
    ''' grid. If the grid has no table style, the error is shown and the grid keeps its default
    ''' columns.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Dim cmn1 As DataGridTextBoxColumn

        Try
            Dim TableStyle As DataGridTableStyle = dtgTrab1.TableStyles(0)

            cmn1 = New DataGridTextBoxColumn
            cmn1.MappingName = "CLAVE_TRABAJADOR"
            cmn1.HeaderText = "Trabajador"
            cmn1.Alignment = HorizontalAlignment.Left
            cmn1.Width = 92
            cmn1.NullText = ""
            TableStyle.GridColumnStyles.Add(cmn1)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False
        Catch ex As System.Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same column setup as SetTableStyle1_, for the right-hand grid.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Dim cmn1 As DataGridTextBoxColumn

        Try
            Dim TableStyle As DataGridTableStyle = dtgTrab2.TableStyles(0)

            cmn1 = New DataGridTextBoxColumn
            cmn1.MappingName = "CLAVE_TRABAJADOR"
            cmn1.HeaderText = "Trabajador"
            cmn1.Alignment = HorizontalAlignment.Left
            cmn1.Width = 92
            cmn1.NullText = ""
            TableStyle.GridColumnStyles.Add(cmn1)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False
        Catch ex As System.Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds CadenaFiltro and CadenaFiltro2 from every filter control, queries the matching
    ''' workers, and resets both grids. All found workers go to the right grid; the left grid starts
    ''' empty with the same columns. Any prior manual moves between the grids are lost.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Dim dtTrabajadores As DataTable
        Dim dtTrabajadores2 As DataTable
        Dim NombreCampo As String
        Dim FiltroCompania As String
        Dim FiltroSucursal As String
        Dim FiltroFactor As String
        Dim FiltroAgrupado As String

        Dim ListOfSelectedItems As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim strVendor As String
        Dim i As Integer

        'filtro trabajadores 
        'filtro trabajadores - empresa 
        NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve340", "F.CLAVE_COMPANIA"))
        ' Each checked item is made the selected item so its SelectedValue can be read. For
        ' example, checked keys 01 and 02 give "(T.cve340 in ('01','02'))". No checked items give
        ' "in ('')", so the AND chain stays syntactically whole.
        ListOfSelectedItems = chkEmpresa.CheckedItems
        If ListOfSelectedItems.Count > 0 Then
            FiltroCompania = "(" & NombreCampo & " in ("
            For i = 0 To ListOfSelectedItems.Count - 1
                chkEmpresa.SelectedItem = ListOfSelectedItems.Item(i)
                strVendor = chkEmpresa.SelectedValue.ToString.Trim
                FiltroCompania += "'" & strVendor & "'"
                If i < ListOfSelectedItems.Count - 1 Then
                    FiltroCompania += ","
                End If
            Next
            FiltroCompania += "))"
        Else
            FiltroCompania = "(" & NombreCampo & " in (''))"
        End If

        'filtro trabajadores - sucursal
        NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve111", "F.CLAVE_SUCURSAL"))
        ListOfSelectedItems = chkSucursales.CheckedItems
        If ListOfSelectedItems.Count > 0 Then
            FiltroSucursal = "(" & NombreCampo & " in ("
            For i = 0 To ListOfSelectedItems.Count - 1
                chkSucursales.SelectedItem = ListOfSelectedItems.Item(i)
                strVendor = chkSucursales.SelectedValue.ToString.Trim
                FiltroSucursal += "'" & strVendor & "'"
                If i < ListOfSelectedItems.Count - 1 Then
                    FiltroSucursal += ","
                End If
            Next
            FiltroSucursal += "))"
        Else
            FiltroSucursal = "(" & NombreCampo & " in (''))"
        End If

        'filtro trabajadores - tipo trabajador
        NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve329", "F.TIPO_FACTOR"))
        ListOfSelectedItems = chkTipoTrabajador.CheckedItems
        If ListOfSelectedItems.Count > 0 Then
            FiltroFactor = "(" & NombreCampo & " in ("
            For i = 0 To ListOfSelectedItems.Count - 1
                chkTipoTrabajador.SelectedItem = ListOfSelectedItems.Item(i)
                strVendor = chkTipoTrabajador.SelectedValue.ToString.Trim
                FiltroFactor += "'" & strVendor & "'"
                If i < ListOfSelectedItems.Count - 1 Then
                    FiltroFactor += ","
                End If
            Next
            FiltroFactor += "))"
        Else
            FiltroFactor = "(" & NombreCampo & " in (''))"
        End If
        'FIN : filtro trabajadores 

        'FILTRO AGRUPACION
        If cmbAgrupar.SelectedIndex = 0 Then 'DEPARTAMENTOS
            ' Column chosen by cmbAgrupar.SelectedIndex. Indexes 0–3 and 6 filter on the checked
            ' grouping keys, and indexes 4 and 5 only require a non-empty key.
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve109", "F.CLAVE_DEPTO"))
        ElseIf cmbAgrupar.SelectedIndex = 1 Then 'CENTRO DE COSTOS
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve342", "F.CLAVE_CENTRO"))
        ElseIf cmbAgrupar.SelectedIndex = 2 Then 'DIVISIONES
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "DV.CLAVE", "F.CLAVE_DIVISION"))
        ElseIf cmbAgrupar.SelectedIndex = 3 Then 'PUESTOS
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve110", "F.CLAVE_PUESTO"))
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'SUCURSAL
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve111", "F.CLAVE_SUCURSAL"))
        ElseIf cmbAgrupar.SelectedIndex = 5 Then 'COMPAñIA
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "T.cve340", "F.CLAVE_COMPANIA"))
        ElseIf cmbAgrupar.SelectedIndex = 6 Then 'REG PATRONAL
            NombreCampo = CStr(IIf(_Operacion_Origen = "N", "RP.cve13", "F.REG_PATRONAL"))

        End If
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Or cmbAgrupar.SelectedIndex = 3 Or cmbAgrupar.SelectedIndex = 6 Then
            ListOfSelectedItems = chkAgrupado.CheckedItems
            If ListOfSelectedItems.Count > 0 Then
                FiltroAgrupado = "(" & NombreCampo & " in ("
                For i = 0 To ListOfSelectedItems.Count - 1
                    chkAgrupado.SelectedItem = ListOfSelectedItems.Item(i)
                    strVendor = chkAgrupado.SelectedValue.ToString.Trim
                    FiltroAgrupado += "'" & strVendor & "'"
                    If i < ListOfSelectedItems.Count - 1 Then
                        FiltroAgrupado += ","
                    End If
                Next
                FiltroAgrupado += "))"
            Else
                FiltroAgrupado = "(" & NombreCampo & " in (''))"
            End If
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'SUCURSAL 
            FiltroAgrupado = "(" & NombreCampo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 5 Then 'COMPAñIA 
            FiltroAgrupado = "(" & NombreCampo & " <> '')"
        End If
        'FIN FILTRO AGRUPACION

        CadenaFiltro = FiltroCompania & " AND " &
            FiltroSucursal & " AND " &
            FiltroFactor & " AND " &
            FiltroAgrupado


        'Filtrar para TipoPago
        If _Operacion_Origen = "N" Then
            If cmbTipoPago.SelectedIndex = 0 Then
                CadenaFiltro &= " AND (N.cve118 <> 'TODOS')"
            Else
                CadenaFiltro &= " AND (N.cve118 = '" & cmbTipoPago.Text.Trim & "')"
            End If
        Else
            If cmbTipoPago.SelectedIndex = 0 Then
                CadenaFiltro &= " AND (F.TIPO_PAGO <> 'TODOS')"
            Else
                CadenaFiltro &= " AND (F.TIPO_PAGO = '" & cmbTipoPago.Text.Trim & "')"
            End If
        End If

        'FILTRAR PARA PERSONAL ACTIVO/INACTIVO
        If _Operacion_Origen = "N" Then
            ' Payroll only: index 0 keeps active workers, index 1 inactive, index 2 adds no
            ' clause.
            If cmbPersonal.SelectedIndex = 0 Then
                CadenaFiltro &= " AND (T.cve343 = 'SI') "
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                CadenaFiltro &= " AND (T.cve343 = 'NO') "
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                CadenaFiltro &= " "
            End If
        End If

        ' Saved before the amount filter so btnAceptar_Click works with the worker clauses alone.
        CadenaFiltroOriginal = CadenaFiltro
        ' Index 0 matches every amount, 1 positive, 2 zero, 3 negative.
        If cmbTipoRecibo.SelectedIndex = 0 Then
            CadenaFiltro2 = " ((importe <> 0) or (importe = 0)) "
        ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
            CadenaFiltro2 = " (importe > 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
            CadenaFiltro2 = " (importe = 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 3 Then
            CadenaFiltro2 = " (importe < 0) "
        End If

        If _Operacion_Origen = "N" Then
            ' Index 2 adds no cancelada clause, so both calculated and cancelled payrolls are
            ' shown.
            If cmbNominaCancelada.SelectedIndex = 0 Then
                CadenaFiltro2 &= " and (cancelada = 'NO') "
                NominaCan = "* CALCULADA *"
            ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
                CadenaFiltro2 &= " and (cancelada = 'SI') "
                NominaCan = "* CANCELADA *"
            Else
                NominaCan = "* CALCULADA Y CANCELADA *"
            End If
        Else
            NominaCan = ""
        End If

        ' Cleared first so an empty result leaves both grids empty and the count at zero.
        dtgTrab1.DataSource = Nothing
        dtgTrab2.DataSource = Nothing
        Label11.Text = "Empleados: 0"

        dtTrabajadores2 = CLS_CATALOGOS.GetTrabajadoresByPeriodoByGrupo(
            cmbPeriodos.Text.Trim,
            CadenaFiltro,
            CadenaFiltro2,
            _Operacion_Origen,
            cmbEstadoFin.SelectedIndex,
            dtpFechaIni.Value,
            dtpFechaFin.Value,
            FiltroEmpresa.Trim,
            CStr(cmbNomina.SelectedValue),
            "N",
            FiltroGrupo.Trim,
            cmbFechaFin.SelectedIndex)

        If Not dtTrabajadores2 Is Nothing AndAlso dtTrabajadores2.Rows.Count > 0 Then
            dtTrabajadores2.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTrabajadores2.DefaultView.AllowNew = False
            ' Clone copies only the columns, so the left grid gets an empty table that rows can be
            ' moved into.
            dtTrabajadores = dtTrabajadores2.Clone
            dtTrabajadores.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTrabajadores.DefaultView.AllowNew = False
            dtgTrab1.DataSource = dtTrabajadores
            dtgTrab2.DataSource = dtTrabajadores2
            Label11.Text = "Empleados: " & dtTrabajadores2.Rows.Count
            btnAceptar.Enabled = True
            ' Runs after btnAceptar is enabled, so a period with pending calculations turns it off
            ' again.
            ValidaCalculo()
        Else
            btnAceptar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Every criterion combo refilters the workers, but only after setup has finished (lContinua).
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged, cmbTipoPago.SelectedIndexChanged, cmbTipoRecibo.SelectedIndexChanged, cmbNominaCancelada.SelectedIndexChanged, cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The check lists refilter when they lose focus, not on each click.
    ''' </summary>
    Private Sub chkEmpresa_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEmpresa.LostFocus, chkSucursales.LostFocus, chkTipoTrabajador.LostFocus, chkAgrupado.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Moves every row of the left grid to the right one, always taking the binding manager's
    ''' current row. Removing that row moves the current position to a remaining row, so the loop
    ''' repeats once per row counted at the start.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim dtTrab1 As DataTable
        Dim dtTrab2 As DataTable
        Dim drowFrom As DataRow
        Dim bm As BindingManagerBase
        Dim i As Integer
        Dim regs As Integer = 1

        Try
            dtTrab1 = CType(dtgTrab1.DataSource, DataTable)
            dtTrab2 = CType(dtgTrab2.DataSource, DataTable)
            regs = dtTrab1.Rows.Count
            For i = 1 To regs
                If Not dtTrab1 Is Nothing AndAlso dtTrab1.Rows.Count > 0 Then
                    bm = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    drowFrom = CType(bm.Current, DataRowView).Row
                    dtTrab2.ImportRow(drowFrom)
                    dtTrab1.Rows.Remove(drowFrom)
                    ' Clears any txtClave prefix filter after a move, so the whole left table is
                    ' visible again.
                    dtTrab1.DefaultView.RowFilter = ""
                End If
            Next
            Label11.Text = "Empleados: " & dtTrab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves only the current row of the left grid to the right grid, then clears the search box.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim dtTrab1 As DataTable
        Dim dtTrab2 As DataTable
        Dim drowFrom As DataRow
        Dim bm As BindingManagerBase
        Dim i As Integer

        Try
            dtTrab1 = CType(dtgTrab1.DataSource, DataTable)
            dtTrab2 = CType(dtgTrab2.DataSource, DataTable)

            If Not dtTrab1 Is Nothing AndAlso dtTrab1.Rows.Count > 0 Then
                bm = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                drowFrom = CType(bm.Current, DataRowView).Row
                dtTrab2.ImportRow(drowFrom)
                dtTrab1.Rows.Remove(drowFrom)
                dtTrab1.DefaultView.RowFilter = ""
            End If
            txtClave.Text = ""
            Label11.Text = "Empleados: " & dtTrab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of the right grid back to the left grid. The row count label always
    ''' shows the right grid, the workers that will be reported.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Dim dtTrab1 As DataTable
        Dim dtTrab2 As DataTable
        Dim drowFrom As DataRow
        Dim bm As BindingManagerBase
        Dim i As Integer

        Try
            dtTrab1 = CType(dtgTrab1.DataSource, DataTable)
            dtTrab2 = CType(dtgTrab2.DataSource, DataTable)

            If Not dtTrab2 Is Nothing AndAlso dtTrab2.Rows.Count > 0 Then
                bm = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                drowFrom = CType(bm.Current, DataRowView).Row
                dtTrab1.ImportRow(drowFrom)
                dtTrab2.Rows.Remove(drowFrom)
            End If
            Label11.Text = "Empleados: " & dtTrab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the right grid into the left one, one current row at a time, as btnCargaTodos_Click
    ''' does in the other direction.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Dim dtTrab1 As DataTable
        Dim dtTrab2 As DataTable
        Dim drowFrom As DataRow
        Dim bm As BindingManagerBase
        Dim i As Integer
        Dim regs As Integer

        Try
            dtTrab1 = CType(dtgTrab1.DataSource, DataTable)
            dtTrab2 = CType(dtgTrab2.DataSource, DataTable)

            regs = dtTrab2.Rows.Count
            For i = 1 To regs
                If Not dtTrab2 Is Nothing AndAlso dtTrab2.Rows.Count > 0 Then
                    bm = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    drowFrom = CType(bm.Current, DataRowView).Row
                    dtTrab1.ImportRow(drowFrom)
                    dtTrab2.Rows.Remove(drowFrom)
                End If
            Next
            Label11.Text = "Empleados: " & dtTrab2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows in the left grid only the workers whose key starts with the typed text. Quotes are
    ''' doubled so the filter stays valid; for example "ab'c" gives "CLAVE_TRABAJADOR like
    ''' 'ab''c%'".
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim dtTrab1 As DataTable
        Dim i As Integer
        Try
            dtTrab1 = CType(dtgTrab1.DataSource, DataTable)
            dtTrab1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            i = dtTrab1.DefaultView.Count
            If i > 0 Then
                ' Highlights the first matching row.
                dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Payroll mode only. When the catalog query for the chosen type, period, company and group
    ''' returns False, the report button is disabled and the user is told to recalculate first.
    ''' </summary>
    Private Sub ValidaCalculo()
        If _Operacion_Origen = "N" Then
            If cmbPeriodos.Text.Trim <> String.Empty Then
                If CLS_CATALOGOS.GetCalculoPendienteByPeriodoByGrupo(CStr(cmbNomina.SelectedValue), cmbPeriodos.Text.Trim, FiltroEmpresa.Trim, FiltroGrupo.Trim) = False Then
                    btnAceptar.Enabled = False
                    MessageBox.Show("En este periodo existen conceptos sin calcular" & vbNewLine &
                                    "debe realizar un calculo general o individual",
                                    "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Else
                    btnAceptar.Enabled = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' The active-state combo is also sent to the worker query and to the report as an index.
    ''' </summary>
    Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the start date no later than the end date. Raising the start date past the end date
    ''' moves the end date too, and the end date's handler then runs FiltraTrabajadores before this
    ''' one runs it again.
    ''' </summary>
    Private Sub dtpFechaIni_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaIni.ValueChanged
        If lContinua Then
            If dtpFechaIni.Value > dtpFechaFin.Value Then
                dtpFechaFin.Value = dtpFechaIni.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the start-date handler: lowering the end date below the start date pulls the start
    ''' date down with it.
    ''' </summary>
    Private Sub dtpFechaFin_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaFin.ValueChanged
        If lContinua Then
            If dtpFechaFin.Value < dtpFechaIni.Value Then
                dtpFechaIni.Value = dtpFechaFin.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Reloads every catalog for the selected company and group, resets the combos to their default
    ''' indexes, then refreshes periods, the calculation check and the worker list, in that order.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        ' Only the "*" company enables the company check list and its button. HabilitaDesa never
        ' touches these two controls.
        chkEmpresa.Enabled = CBool(IIf(FiltroEmpresa.Trim = "*", True, False)) '5.2.3.3
        btnSeleccion1.Enabled = CBool(IIf(FiltroEmpresa.Trim = "*", True, False))
        ' Each company change resets the active-state combo to index 1.
        cmbEstadoFin.SelectedIndex = 1
        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresasByGrupo(FiltroEmpresa.Trim, FiltroGrupo.Trim)
        infoLstconceptos(chkEmpresa, dtCOMPANIAS, "txt204", "cve153")
        CheckListItems_(chkEmpresa)

        ' The branch, worker-type and grouping catalogs depend on the user's login as well as
        ' company and group.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        'FILTROS DE AGRUPACION
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosByGruposPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCostoByGrupo(FiltroEmpresa.Trim, "*", FiltroGrupo.Trim)
        dtDIVISIONES = CLS_CATALOGOS.GetCatDivisionesByGrupo(FiltroEmpresa.Trim, "*", FiltroGrupo.Trim)
        dtREGPATRONAL = CLS_CATALOGOS.GetCatalogoRegistrosPatronalesByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)

        'FILTRO PARA TIPO NOMINA
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Selecting the first payroll type can raise cmbNomina's handler, which reloads periods
        ' once lContinua is True.
        cmbNomina.SelectedIndex = 0

        'FILTRO TIPO DE PAGO
        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"
        ' Years available for the company. FiltraPeriodos converts the selected one with CInt.
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        cmbEjercicio.SelectedIndex = 0
        ' Defaults: all personnel, calculated payroll, first grouping, all pay types, all amounts.
        cmbPersonal.SelectedIndex = 2
        cmbNominaCancelada.SelectedIndex = 0
        cmbAgrupar.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0
        cmbTipoRecibo.SelectedIndex = 0

        'Chequear los items de los check list
        CheckListItems_(chkSucursales)
        ' Every list starts fully checked, so the first worker query covers all branches, types
        ' and grouping keys.
        CheckListItems_(chkTipoTrabajador)
        CheckListItems_(chkAgrupado)
        'Renombra los botones de seleccion/deselecccion
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' Same rebinding as cmbAgrupar_SelectedIndexChanged, repeated here because setting
        ' cmbAgrupar.SelectedIndex may not raise that handler if the index was already 0.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Divisiones" Then
            infoLstconceptos(chkAgrupado, dtDIVISIONES, "DESCRIPCION", "CLAVE")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtREGPATRONAL, "descripcion_registro", "registro_patronal")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
        ' Periods must be loaded before FiltraTrabajadores, which reads cmbPeriodos.Text.
        FiltraPeriodos()
        ValidaCalculo()
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Company changes rebuild all dependent catalogs, once setup has finished.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables all filter and action controls together.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbEstadoFin.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPersonal.Enabled = Valor
        cmbTipoPago.Enabled = Valor
        cmbTipoRecibo.Enabled = Valor
        cmbNominaCancelada.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        chkbSoloResumen.Enabled = Valor
        txtClave.Enabled = Valor
        cmbAgrupar.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor
        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor
        cmbGrupo.Enabled = Valor
        chkMostrarFirma.Enabled = Valor
        btnFirma.Enabled = Valor

        cmbFechaFin.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Group changes reload the companies and everything below them, once setup has finished.
    ''' </summary>
    Private Sub cmbGrupo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGrupo.SelectedIndexChanged
        If lContinua Then FiltraPorGrupo()
    End Sub

    ''' <summary>
    ''' Opens NR720010 as a modal dialog and disposes it afterwards, even if it fails.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles btnFirma.Click
        Dim F As NR720010
        Try
            F = New NR720010()
            F.ShowDialog()
        Catch ex As System.Exception
            MessageBox.Show("frmf : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not F Is Nothing Then
                F.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' cmbFechaFin's index is passed as the last argument of the worker query.
    ''' </summary>
    Private Sub cmbFechaFin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFechaFin.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' A new year only reloads periods; workers follow when the period selection changes.
    ''' </summary>
    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua Then FiltraPeriodos()
    End Sub
End Class
End Namespace
