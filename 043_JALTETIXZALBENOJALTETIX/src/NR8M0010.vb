' Builds a report window for employee expiry notices in two modes, picked by radio button: current
' notices for employees checked in a list, or earlier notices for one worker's chosen contract.
' The prefilter control and the two date pickers drive infoLstEmpleados, which reloads the
' employee list on each change. The worker key box, help lookup and contract grid drive the
' earlier-notice mode, and btnAceptar_Click turns either state into report parameters and shows
' the report modally. The dt field is reused both for the employee list and for the worker-name
' lookup.
Imports CrystalDecisions.CrystalReports.Engine

Public Class NR8M0010
    Inherits System.Windows.Forms.Form

    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dtTRABAJADORES As DataTable
    Dim dt As DataTable
    Dim row As DataRow
    Dim WithEvents mPREFILTRO As CTRL_PREFILTRO
    ''' <summary>
    ''' Current select-all state for lstEmpleados; btnSeleccionar_Click flips it, and each list
    ''' reload resets it to False.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    ''' <summary>
    ''' Cleared while the F4 help runs, so a LostFocus raised during that time skips the database
    ''' lookup of the worker key.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Set only at the end of Load, so radio-button events raised while the form is still being
    ''' built are ignored.
    ''' </summary>
    Dim lCargado As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs the report. In the current-notices mode, the prefilter lists and the employee checks
    ''' are validated first. In the earlier-notices mode nothing is checked here, because the button
    ''' is only enabled once a worker with contracts has been loaded.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim sCADENA_SQL_RESUMEN As String = ""

        Try
            If pnlVigentes.Visible Then
                If mPREFILTRO.validaListas() = False Then
                    Exit Sub
                ElseIf validaCampos_() = False Then
                    Exit Sub
                End If
            Else
                'Se genera aviso por trabajador
            End If

            ' Both buttons are disabled during the run; the Finally block enables them again
            ' whether the report succeeds or fails.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            Dim rd_LIST_EMPLEADOS As New EVALUACION_INDIVIDUAL

            Dim id_contrato As Integer = 0
            Dim porTrabajador As Boolean = False

            ' Current mode filters the report by the checked employees and sends contract 0 with
            ' the per-worker flag False. Earlier mode sends no selection formula and passes the
            ' chosen contract with the flag True.
            If rbActual.Checked Then
                sCADENA_SQL_RESUMEN = armaCadenaSQL("{sp_CON_AvisoVencimiento2_;1.CLAVE_TRABAJADOR}", lstEmpleados)
                ' Drops the trailing " And " (five characters) that armaCadenaSQL appends, leaving
                ' a bare "... in ['001','002']" clause.
                sCADENA_SQL_RESUMEN = Mid(sCADENA_SQL_RESUMEN, 1, Len(sCADENA_SQL_RESUMEN) - 5)
                rd_LIST_EMPLEADOS.RecordSelectionFormula = sCADENA_SQL_RESUMEN
            Else
                ' Reads the first column of the current grid row, which the table style maps to
                ' the zero-width ID column.
                id_contrato = CInt(dgContratos(dgContratos.CurrentRowIndex, 0))
                porTrabajador = True
            End If

            rd_LIST_EMPLEADOS.SetParameterValue("@fecha_i", dtpFechaIni.Value)
            rd_LIST_EMPLEADOS.SetParameterValue("@fecha_f", dtpFechaFin.Value)
            rd_LIST_EMPLEADOS.SetParameterValue("@ID_CONTRATO", id_contrato)
            rd_LIST_EMPLEADOS.SetParameterValue("@por_trabajador", porTrabajador)

            Dim v_ As New CR_VISOR
            v_.ReporteLogon(rd_LIST_EMPLEADOS)
            v_.crvVisor.ReportSource = rd_LIST_EMPLEADOS

            ' The viewer is modal, so the report is closed and disposed only after the user shuts
            ' the viewer.
            v_.ShowDialog()
            v_.Dispose()
            rd_LIST_EMPLEADOS.Close()
            rd_LIST_EMPLEADOS.Dispose()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default

            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Order matters: the prefilter must exist and be on the panel before infoLstEmpleados reads
    ''' its keys, and lCargado is set last so that setup changes do not fire the radio-button logic.
    ''' </summary>
    Private Sub NR8M0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' The department part of the prefilter is disabled; only company and branch keys feed the
        ' employee list.
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        mPREFILTRO.campoCia = ""
        mPREFILTRO.campoSuc = ""
        mPREFILTRO.campoDepto = ""

        ' Company or branch changes in the prefilter reload the employee list through the same
        ' handler the date pickers use.
        AddHandler mPREFILTRO.clb_SelectedIndexChanged, AddressOf Campos_TextChanged

        infoLstEmpleados()
        SetTableStyle_()
        LimpiaCampos_()

        dtpFechaIni.Value = Date.Now
        dtpFechaFin.Value = Date.Now

        ' Active workers are loaded once here and used as the source of the F4 help in Ayuda.
        dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresActivos()
        lblTrabajador.Text = ""

        lCargado = True
    End Sub

    Private Sub NR8M0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter acts as Tab to move focus to the next control.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Ayuda()
            lContinua = True
        End If
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        lContinua = False
        Ayuda()
        lContinua = True
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim x As Integer
        lSeleccionado = Not lSeleccionado

        For x = 0 To lstEmpleados.Items.Count - 1
            lstEmpleados.SetItemChecked(x, lSeleccionado)
        Next x

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todos los Empleados"
        Else
            btnSeleccionar.Text = "Selecionar Todos los Empleados"
        End If

    End Sub

    ''' <summary>
    ''' Shows a status-bar hint for whichever control gained focus; the accept button clears the
    ''' hint.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.GotFocus, pnlPrefiltro.GotFocus, dtpFechaIni.GotFocus, lstEmpleados.GotFocus, dtpFechaFin.GotFocus, rbActual.GotFocus, rbAnterior.GotFocus, txtTrabajador.GotFocus, btnAceptar.GotFocus
        If sender Is rbActual Then
            sbpMensaje.Text = "Seleccione para generar Vencimientos Actuales"
        ElseIf sender Is rbAnterior Then
            sbpMensaje.Text = "Seleccione para generar Vencimientos Anteriores"
        ElseIf sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is dtpFechaIni Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"
        ElseIf sender Is dtpFechaFin Then
            sbpMensaje.Text = "Seleccione la Fecha Final"
        ElseIf sender Is lstEmpleados Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda trabajadores"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Validates a typed worker key when the box loses focus. A match shows the name and loads that
    ''' worker's contracts; no match clears the worker fields and disables accept; an empty box only
    ''' disables accept.
    ''' </summary>
    Private Sub txtTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.LostFocus
        Try

            If lContinua Then
                If txtTrabajador.Text <> String.Empty Then

                    ' Builds the full name from three columns, turning nulls into empty text.
                    ' Single quotes in the key are doubled before it is placed in the query
                    ' string.
                    dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select (CASE WHEN txt91 IS NOT NULL THEN RTRIM(txt91) ELSE '' END) + ' ' + (CASE WHEN txt92 IS NOT NULL THEN RTRIM(txt92) ELSE '' END) + ' ' + (CASE WHEN txt93 IS NOT NULL THEN RTRIM(txt93) ELSE '' END) as nombre_completo from dbenc77 where cve107 = '" + txtTrabajador.Text.Trim().Replace("'", "''") + "' AND UPPER(cve343) = 'Si'", LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)

                    If dt.Rows.Count = 0 Then
                        MessageBox.Show("La Clave del Trabajador no existe o el Trabajador no se encuentra activo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtTrabajador.Text = ""
                        lblTrabajador.Text = ""
                        dgContratos.DataSource = Nothing
                        btnAceptar.Enabled = False
                        txtTrabajador.Focus()
                    Else
                        lblTrabajador.Text = dt.Rows(0).Item("nombre_completo").TRIM()
                        GetContratosByTrabajador_(txtTrabajador.Text.Trim())
                    End If
                Else
                    btnAceptar.Enabled = False
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtTrabajador_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Both radio buttons raise this on a switch, and each branch acts only for its own sender.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAnterior.CheckedChanged, rbActual.CheckedChanged
        If lCargado Then
            If sender Is rbActual Then
                pnlVigentes.Visible = True
                mPREFILTRO.CheckAllItems()
                lSeleccionado = False
                btnSeleccionar.Text = "Seleccionar Todos los Empleados"
                ' Current mode is ready at once because the prefilter has just been rechecked.
                btnAceptar.Enabled = True
            ElseIf sender Is rbAnterior Then
                pnlVigentes.Visible = False
                ' Earlier mode stays disabled until a worker with at least one contract is chosen,
                ' since the worker fields are cleared here.
                btnAceptar.Enabled = False
                LimpiaCampos_()
            End If
        End If
    End Sub

    Private Sub Campos_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaFin.TextChanged, dtpFechaIni.TextChanged
        infoLstEmpleados()
    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 of the clicked row and selects that whole row, so a
    ''' click anywhere highlights the full contract.
    ''' </summary>
    Private Sub dgContratos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged
        Dim tmpCel As New DataGridCell
        With tmpCel
            .RowNumber = dgContratos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgContratos.CurrentCell = tmpCel
        dgContratos.Select(tmpCel.RowNumber)
    End Sub
    ''' <summary>
    ''' Keeps start ≤ end by moving the other date. Example: end is the 5th and start is set to the
    ''' 10th, so end becomes the 10th. The re-raised event for end then finds no conflict and stops.
    ''' </summary>
    Private Sub dtps_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaIni.ValueChanged, dtpFechaFin.ValueChanged
        If sender Is dtpFechaIni Then
            If dtpFechaIni.Value > dtpFechaFin.Value Then
                dtpFechaFin.Value = dtpFechaIni.Value
            End If
        Else
            If dtpFechaFin.Value < dtpFechaIni.Value Then
                dtpFechaIni.Value = dtpFechaFin.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads employees with notices for the chosen company, branch and date range. A company or
    ''' branch key may be missing; the list is then emptied and the select-all state resets.
    ''' </summary>
    Function infoLstEmpleados()

        Dim sCia As String
        Dim sSuc As String

        sCia = mPREFILTRO.clbClaves("Compania")

        If sCia <> String.Empty Then
            sSuc = mPREFILTRO.clbClaves("Sucursal")
            If sSuc <> String.Empty Then
                dt = CLS_CATALOGOS.GetCatalogoTrabajadoresConAvisoVencimiento(sCia, sSuc, dtpFechaIni.Value, dtpFechaFin.Value)
                lstEmpleados.DataSource = dt
                lstEmpleados.DisplayMember = "nombre_completo"
                lstEmpleados.ValueMember = "CLAVE_TRABAJADOR"
            Else
                ' Clears whichever table was last assigned to dt and rebinds it, leaving the list
                ' empty.
                dt.Clear()
                lstEmpleados.DataSource = dt
            End If
        Else
            dt.Clear()
            lstEmpleados.DataSource = dt
        End If

        lSeleccionado = False
        btnSeleccionar.Text = "Seleccionar Todos los Empleados"

    End Function

    ''' <summary>
    ''' Opens the F4 help over the active workers, starting from the typed text. When a row is
    ''' chosen, it fills the key and name and returns focus, so the next LostFocus (with lContinua
    ''' back to True) loads that worker's contracts.
    ''' </summary>
    Function Ayuda()
        row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")
        If Not row Is Nothing Then
            txtTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM()
            lblTrabajador.Text = row("nombre_completo").TRIM()
            txtTrabajador.Focus()
        End If
    End Function

    ''' <summary>
    ''' Binds the worker's contracts to the grid and selects the first one. Accept is enabled only
    ''' if there is at least one contract.
    ''' </summary>
    Private Sub GetContratosByTrabajador_(ByVal ClaveTrabajador As String)
        Dim dtCon As DataTable = CLS_CATALOGOS.GetContratosByTrabajador(ClaveTrabajador)
        dtCon.DefaultView.AllowNew = False      'No permite Adicionar nuevos regs.

        dgContratos.DataSource = dtCon
        If dtCon.Rows.Count > 0 Then
            dgContratos.Select(0)

            btnAceptar.Enabled = True
        Else
            btnAceptar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Column mapping names must match the columns returned for contracts. ID keeps width 0 so it
    ''' is hidden but still the first column read by btnAceptar_Click.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try

            With tsContratos
                Dim csID As New DataGridTextBoxColumn
                With csID
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(csID)

                Dim csCLAVE_CONTRATO As New DataGridTextBoxColumn
                With csCLAVE_CONTRATO
                    .MappingName = "CLAVE_CONTRATO"
                    .HeaderText = "Doc."
                    .Alignment = HorizontalAlignment.Left
                    .Width = 40
                    .NullText = ""
                End With
                .GridColumnStyles.Add(csCLAVE_CONTRATO)

                Dim csCONTRATO As New DataGridTextBoxColumn
                With csCONTRATO
                    .MappingName = "desc_contrato"
                    .HeaderText = "Contrato"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 265
                    .NullText = ""
                End With
                .GridColumnStyles.Add(csCONTRATO)

                Dim csF_INICIO As New DataGridTextBoxColumn
                With csF_INICIO
                    .MappingName = "fecha_inicial"
                    .HeaderText = "F. Inicio"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(csF_INICIO)

                Dim csDURACION As New DataGridTextBoxColumn
                With csDURACION
                    .MappingName = "duracion"
                    .HeaderText = "Duración"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 60
                    .NullText = "0"
                End With
                .GridColumnStyles.Add(csDURACION)

                Dim csF_FINAL As New DataGridTextBoxColumn
                With csF_FINAL
                    .MappingName = "fecha_final"
                    .HeaderText = "F. Final"
                    .Format = "dd/MM/yyyy"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    ' A null end date shows as "0" rather than blank.
                    .NullText = "0"
                End With
                .GridColumnStyles.Add(csF_FINAL)

                Dim csDOCUMENTO As New DataGridTextBoxColumn
                With csDOCUMENTO
                    .MappingName = "desc_tipo_doc"
                    .HeaderText = "Documento"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 90
                    .NullText = ""
                End With
                .GridColumnStyles.Add(csDOCUMENTO)

                ' The grid is read-only and unsorted, so rows are shown in the order they are
                ' returned.
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Requires at least one checked employee; focus moves to the select-all button so the user can
    ''' fix it quickly.
    ''' </summary>
    Private Function validaCampos_() As Boolean
        'Validar que haya seleccionado un empleado
        If lstEmpleados.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            MessageBox.Show("Seleccione los Empleados a Consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a report selection clause from the checked items. Each item is made the selected item
    ''' so its bound value (the worker key) can be read. Example: keys 001 and 002 give "field in
    ''' ['001','002'] And ".
    ''' </summary>
    Function armaCadenaSQL(ByVal campo As String, ByVal clb As CheckedListBox) As String

        Dim sCADENA_SQL As String = campo + " in ["
        Dim chkdItmCln As CheckedListBox.CheckedItemCollection = clb.CheckedItems
        Dim scampo_select As String
        Dim icntr As Integer

        For icntr = 0 To chkdItmCln.Count - 1
            clb.SelectedItem = chkdItmCln(icntr)
            scampo_select = clb.SelectedValue.ToString().Trim()
            sCADENA_SQL += "'" & scampo_select & "',"
        Next

        ' Removes the comma after the last quoted key before closing the bracket.
        sCADENA_SQL = Mid(sCADENA_SQL, 1, Len(sCADENA_SQL) - 1)
        sCADENA_SQL += "] And "

        Return (sCADENA_SQL)
    End Function

    ''' <summary>
    ''' Clears the worker key, the name and the contract grid; used on load and when switching to
    ''' earlier mode.
    ''' </summary>
    Private Sub LimpiaCampos_()
        txtTrabajador.Text = ""
        lblTrabajador.Text = ""
        dgContratos.DataSource = Nothing
    End Sub

End Class
