' Shows a payroll annual-adjustment grid with one row per employee, lets the user switch an
' employee's adjustment flag, and applies the result to payroll. The caller sets the public
' properties before the form loads, because the Load handler passes them to
' CLS_NETOSDAL.AjusteAnual to build dtAJUSTE. CalculaImpuestoAnual then fills each row's computed
' annual tax and its difference from tax already withheld. dtAJUSTE is shared by the grid binding,
' the key filter, the edit panel, the apply step and the Excel export. Applying writes every row's
' difference through ActualizaAjusteImpuestos and then calls AfectaAjusteAnualEnNomina.
Imports GarreVel.DataLayer
Imports GarreVel.BusinessLayer
Imports LORVAVEX.PROCNASA.Funciones

Namespace Forms
Partial Public Class NC620010

#Region "Variables"

    ''' <summary>
    ''' Backing fields for the public properties below; SetAjuste_ reads them directly when the form
    ''' loads, so they must be assigned before the form is shown.
    ''' </summary>
    Private _anio As Integer
    Private _dias_mayor As Integer
    Private _ingreso_mayor As Double
    Private _sp_tiponomina As String
    Private _DevolverISPT As String

    ''' <summary>
    ''' Read through their backing fields in SetAjuste_; CalculaImpuestoAnual also compares
    ''' AplicaCred with "NO", and btnAplicar_Click trims CveEmpresa, so these must not be Nothing
    ''' when those run.
    ''' </summary>
    Public Property AplicaCred As String
    Public Property NominaActual As String
    Public Property Prevision As String
    Public Property CveEmpresa As String

    ''' <summary>
    ''' Devolucion ISPT
    ''' </summary>
    Public Property DevolverISPT As String
        Get
            Return _DevolverISPT
        End Get
        Set(ByVal value As String)
            _DevolverISPT = value
        End Set
    End Property

    ''' <summary>
    ''' Ejercicio a consultar
    ''' </summary>
    Public Property Anio As Integer
        Get
            Return _anio
        End Get
        Set(ByVal value As Integer)
            _anio = value
        End Set
    End Property

    ''' <summary>
    ''' Dias Mayor
    ''' </summary>
    Public Property DiasMayor As Integer
        Get
            Return _dias_mayor
        End Get
        Set(ByVal value As Integer)
            _dias_mayor = value
        End Set
    End Property

    ''' <summary>
    ''' Ingreso Mayor
    ''' </summary>
    Public Property IngresoMayor As Double
        Get
            Return _ingreso_mayor
        End Get
        Set(ByVal value As Double)
            _ingreso_mayor = value
        End Set
    End Property

    ''' <summary>
    ''' Tipo de nomina enviada
    ''' </summary>
    Public Property SP_TipoNomina_CALCULO As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal value As String)
            _sp_tiponomina = value
        End Set
    End Property

    Private Calculo As New CLS_CalculoBAL
    ''' <summary>
    ''' Data-access object created in the Load handler; btnEditar_Click sets its IDTrabajador, and
    ''' every load, status update and apply call goes through it.
    ''' </summary>
    Private mAJUSTE As CLS_NETOSDAL
    ''' <summary>
    ''' Table behind dgDatos; it is replaced on every reload, so the row filter and the grid binding
    ''' are rebuilt from the new instance each time.
    ''' </summary>
    Private dtAJUSTE As DataTable
    Private dtNOMINA As DataTable
    Private dtAUSENTISMOS As DataTable
    Private lContinua As Boolean = True

    'datos de pantalla
    Private nID As Int32
    ''' <summary>
    ''' Together with nID, these hold the row captured by btnEditar_Click; btnActualizar_Click uses
    ''' nID later, so it must come from a prior Editar click.
    ''' </summary>
    Private clave As String
    Private nombre As String
    Private ajuste As String
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Form Events "

    ''' <summary>
    ''' Builds the column style before loading data so the grid binds with the 44 mapped columns,
    ''' and starts with the edit panel hidden.
    ''' </summary>
    Private Sub NC620010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '--------- version del programa -------------
        Dim leyenda_version As String
        leyenda_version = My.Application.Info.Copyright.ToString.Trim

        leyenda_version = "21.1.8.1244"
        sbpMensaje.Text = leyenda_version.Trim
        '------------ version del programa --------------

        mAJUSTE = New CLS_NETOSDAL()
        ' 398 is the full grid height when the edit panel is hidden; btnEditar_Click shrinks it to
        ' 352 and LimpiaCampos restores it.
        dgDatos.Height = 398
        pnlCaptura.Visible = False
        SetTableStyle_()
        ' Loads and calculates the adjustment data right away, using the properties set by the
        ' caller before the form was shown.
        SetAjuste_()
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub

    ''' <summary>
    ''' F4 and double-click both open the same employee lookup; the chosen key is written into
    ''' txtClave, which starts TextChanged and filters the grid.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim filtro As String
        If txtClave.Text.Trim = "" Then
            filtro = ""
        Else
            ' Builds a prefix match on the DataView: typing 12 gives CLAVE_TRABAJADOR LIKE '12*',
            ' and a typed apostrophe is doubled so the filter expression still parses.
            filtro = "CLAVE_TRABAJADOR LIKE '" & txtClave.Text.Replace("'", "''") & "*'"
        End If

        ' Only the view is filtered; dtAJUSTE.Rows still holds every row, so apply and export
        ' still cover all employees.
        dtAJUSTE.DefaultView.RowFilter = filtro
        ' Selects the first row of the filtered view so the visible match is the one highlighted.
        dgDatos.Select(0)
    End Sub

    ''' <summary>
    ''' Asks for confirmation and then disables the whole form during the write; Finally turns it
    ''' back on whether the steps succeed, fail or are declined.
    ''' </summary>
    Private Sub btnAplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click
        Try
            If MessageBox.Show("Desea Aplicar el Ajuste Anual en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Enabled = False

                ' Runs before AfectaAjusteAnualEnNomina so the per-employee differences stored are
                ' the ones shown in this grid. This method shows its own error and rethrows it, so
                ' a failure stops before the next step.
                ActualizaAjusteImpuestos()

                'Actualizamos el proceso en la nomina de Nómina
                mAJUSTE.AfectaAjusteAnualEnNomina(_CveEmpresa.Trim, _sp_tiponomina.Trim)


                ' Reached only if both steps finish without an exception; any exception jumps to
                ' the Catch message instead.
                MessageBox.Show("Ajuste Anual aplicado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens the edit panel for the current row by shrinking the grid and bringing the panel
    ''' forward, then copies the row's values into the fields and labels.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        dgDatos.Height = 352
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()

        'Datos del renglon seleccionado
        nID = dgDatos(dgDatos.CurrentRowIndex, 0)
        ' Grid cells are read by column position in the style built by SetTableStyle_: 0 is ID, 1
        ' the key, 2 the name and 41 the ajuste flag; adding or reordering columns there shifts
        ' these indexes.
        clave = dgDatos(dgDatos.CurrentRowIndex, 1)
        nombre = dgDatos(dgDatos.CurrentRowIndex, 2)
        ajuste = dgDatos(dgDatos.CurrentRowIndex, 41).ToString

        ' Keeps the data-access object pointed at the employee being edited.
        mAJUSTE.IDTrabajador = nID

        lblClave.Text = clave
        lblNombre.Text = nombre
        ' The combo's first item stands for "SI"; any other flag value, including an empty one,
        ' selects the second item.
        cmbAjuste.SelectedIndex = IIf(ajuste = "SI", 0, 1)
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Exports the grid through the late-bound Excel routine below.
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        ' Saves the chosen flag for the employee captured by the last Editar click, then reloads
        ' the table so the new flag goes through CalculaImpuestoAnual again.
        mAJUSTE.UpdateTrabajadorAjusteEstatus_(nID, cmbAjuste.Text.Trim)

        GetAjusteAnual_()

        ' Hides the edit panel only after the reload, returning the grid to full height.
        LimpiaCampos()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        LimpiaCampos()
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Target As New DataGridCell
        Target.RowNumber = dgDatos.CurrentRowIndex
        Target.ColumnNumber = 0
        ' Moves focus to column 0 of the current row and selects the whole row, so the grid works
        ' as row selection and never keeps a single cell active.
        dgDatos.CurrentCell = Target
        dgDatos.Select(Target.RowNumber)
    End Sub

#End Region


#Region " Private Functions "

    ''' <summary>
    ''' Defines the grid's columns on tsAjuste: each MappingName must match a column name in the
    ''' table from CLS_NETOSDAL, and the order fixes the positions read in btnEditar_Click and
    ''' written by the export.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim tbc As New DataGridTextBoxColumn()
        Try
            With tsAjuste
                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "ID"
                tbc.HeaderText = "ID"
                tbc.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID from view but keeps it at position 0, where btnEditar_Click
                ' reads it, and in the Excel export.
                tbc.Width = 0
                tbc.NullText = ""
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "CLAVE_TRABAJADOR"
                tbc.HeaderText = "Clave"
                tbc.Alignment = HorizontalAlignment.Left
                tbc.NullText = ""
                tbc.Width = 57
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "nombre_completo"
                tbc.HeaderText = "Nombre"
                tbc.Alignment = HorizontalAlignment.Left
                tbc.NullText = ""
                tbc.Width = 250
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "fecha_alta_reingreso"
                tbc.HeaderText = "Alta/Reing."
                tbc.Alignment = HorizontalAlignment.Center
                tbc.NullText = ""
                tbc.Width = 90
                tbc.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "CLAVE_FACTOR"
                tbc.HeaderText = "Factor"
                tbc.Alignment = HorizontalAlignment.Center
                tbc.NullText = ""
                tbc.Width = 50
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "sueldo_diario"
                tbc.HeaderText = "S.Diario"
                tbc.Alignment = HorizontalAlignment.Right
                ' Numeric columns show "0" for null cells and use a thousands-separated
                ' two-decimal format, so 1234.5 appears as 1,234.50.
                tbc.NullText = "0"
                tbc.Width = 70
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "zona"
                tbc.HeaderText = "Zona"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 70
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "dias_anual"
                tbc.HeaderText = "Dias Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "psgr_anual"
                tbc.HeaderText = "PS Grav. Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "ingreso_anual"
                tbc.HeaderText = "Ingreso Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "exento_anual"
                tbc.HeaderText = "Exento anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "gravado_anual"
                tbc.HeaderText = "Gravado Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "nogr_anual"
                tbc.HeaderText = "NO Gravado Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "impuesto_anual"
                tbc.HeaderText = "Impuesto Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "subsidio_anual"
                tbc.HeaderText = "Subsidio Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "prevision_anual"
                tbc.HeaderText = "Prevision Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "cred_anual"
                tbc.HeaderText = "CRED Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "isr_ajuste_anual"
                tbc.HeaderText = "ISR Ajuste Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "REINTEGRO_ISR_ANUAL"
                tbc.HeaderText = "Reintegro ISR Anual"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "dias_periodo"
                tbc.HeaderText = "Dias Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "psgr_periodo"
                tbc.HeaderText = "PS Grav. Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "ingreso_periodo"
                tbc.HeaderText = "Ingreso Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "exento_periodo"
                tbc.HeaderText = "Exento Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "gravado_periodo"
                tbc.HeaderText = "Gravado Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "nogr_periodo"
                tbc.HeaderText = "NO Gravado Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "impuesto_periodo"
                tbc.HeaderText = "Impuesto Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "subsidio_periodo"
                tbc.HeaderText = "Subsidio Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "prevision_periodo"
                tbc.HeaderText = "Prevision Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "cred_periodo"
                tbc.HeaderText = "CRED Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "isr_ajuste_periodo"
                tbc.HeaderText = "ISR Ajuste Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "REINTEGRO_ISR_PERIODO"
                tbc.HeaderText = "Reintegro ISR Periodo"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)


                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "dias_total"
                tbc.HeaderText = "Dias Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "ingreso_total"
                tbc.HeaderText = "Ingreso Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "exento_total"
                tbc.HeaderText = "Exento Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "gravado_total"
                tbc.HeaderText = "Gravado Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "impuesto_total"
                tbc.HeaderText = "Impuesto Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "subsidio_total"
                tbc.HeaderText = "Subsidio Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "prevision_total"
                tbc.HeaderText = "Prevision Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "cred_total"
                tbc.HeaderText = "CRED Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "isr_ajuste_total"
                tbc.HeaderText = "ISR Ajuste Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                tbc.MappingName = "REINTEGRO_ISR_TOTAL"
                tbc.HeaderText = "Reintegro ISR Total"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                ' The ajuste column holds the text flag ("SI" or other) that CalculaImpuestoAnual
                ' checks and btnEditar_Click reads at position 41, so it has no number format.
                tbc.MappingName = "ajuste"
                tbc.HeaderText = "Ajuste"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 70
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                ' Filled by CalculaImpuestoAnual with the tax computed from the annual taxable
                ' total, not by the data source.
                tbc.MappingName = "tabla_anual_ispt"
                tbc.HeaderText = "Tabla Anual ISPT"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                tbc = New DataGridTextBoxColumn
                ' The value written per employee by ActualizaAjusteImpuestos; CalculaImpuestoAnual
                ' sets it only for rows it adjusts.
                tbc.MappingName = "diferencia"
                tbc.HeaderText = "Diferencia"
                tbc.Alignment = HorizontalAlignment.Right
                tbc.NullText = "0"
                tbc.Width = 120
                tbc.Format = "##,##0.00"
                .GridColumnStyles.Add(tbc)

                ' The grid is display-only; changes go through the edit panel and
                ' btnActualizar_Click.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadores_()
        ' Opens the lookup over dtAJUSTE by name and key; a Nothing result means the user chose
        ' nothing, so txtClave is left unchanged.
        Dim renglon As DataRow = ayudaF4x_(dtAJUSTE, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", _
         "clave_trabajador", "Clave", "", "", "", "")
        If Not renglon Is Nothing Then
            ' Setting the text raises txtClave_TextChanged, which filters the grid to the chosen
            ' key.
            txtClave.Text = Trim(renglon("CLAVE_TRABAJADOR"))
        End If
    End Sub

    Private Sub SetAjuste_()
        Try
            ' Builds the adjustment table from the caller-supplied year, day and income limits,
            ' payroll type, company key and the Prevision, NominaActual and AplicaCred flags.
            dtAJUSTE = mAJUSTE.AjusteAnual(_anio,
            _dias_mayor,
            _ingreso_mayor,
            _sp_tiponomina,
            _CveEmpresa,
            _Prevision,
            _NominaActual,
            _AplicaCred
            )

            ' Computes tabla_anual_ispt and diferencia in place before binding, so the first
            ' display already holds them.
            CalculaImpuestoAnual(dtAJUSTE)
            ' Stops the bound grid from offering a blank new row, so export and apply see only
            ' real employees.
            dtAJUSTE.DefaultView.AllowNew = False
            ' With no rows the grid is not bound and this code does not enable Editar; an
            ' exception leaves dtAJUSTE as it was and only shows the message.
            If dtAJUSTE.Rows.Count > 0 Then
                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("SetAjuste_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetAjusteAnual_()
        Try
            ' Reloads with no arguments after a status change and then follows the same
            ' calculate-and-bind steps as SetAjuste_.
            dtAJUSTE = mAJUSTE.GetAjusteAnual()

            CalculaImpuestoAnual(dtAJUSTE)
            dtAJUSTE.DefaultView.AllowNew = False
            If dtAJUSTE.Rows.Count > 0 Then
                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("GetAjusteAnual_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the edit panel and restores the grid height set in the Load handler; the combo keeps
    ''' its last value until the next Editar click sets it.
    ''' </summary>
    Private Sub LimpiaCampos()
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 398
        dgDatos.Focus()
        lblClave.Text = ""
        lblNombre.Text = ""
    End Sub

    'Calculamos los ISPT ANUAL
    Private Sub CalculaImpuestoAnual(ByVal dt As DataTable)
        ' For each row, computes the annual tax from the taxable total through CLS_ImpuestosBAL,
        ' stores it, and for rows flagged "SI" stores the difference from tax already withheld; an
        ' exception shows a message and leaves the remaining rows uncalculated.
        Try
            Dim impuestos As New CLS_ImpuestosBAL()
            For Each dr As DataRow In dt.Rows

                Dim ingreso_gravado As Double
                ' DBNull in a source column is read as 0, so an employee with no taxable total
                ' goes into the calculation with 0.
                ingreso_gravado = IIf(IsDBNull(dr("gravado_total")) = False, dr("gravado_total"), 0)
                Dim cred_total As Double
                cred_total = IIf(IsDBNull(dr("cred_total")) = False, dr("cred_total"), 0)
                Dim impuesto_total As Double
                impuesto_total = IIf(IsDBNull(dr("impuesto_total")) = False, dr("impuesto_total"), 0)
                Dim subsidio_total As Double
                subsidio_total = IIf(IsDBNull(dr("subsidio_anual")) = False, dr("subsidio_anual"), 0)

                ' One CLS_ImpuestosBAL instance is reused for all rows: this call loads the row's
                ' taxable income and CRED values, and ISPT() just below reads the result, so the
                ' two calls must stay in this order for each row.
                impuestos.CalculoReglamento141AplicaCRED(
                ingreso_gravado,
                _AplicaCred,
                cred_total)

                'Calculo del impuesto anual por funcion.
                Dim impuesto_anual As Double
                impuesto_anual = impuestos.ISPT()

                ' The computed tax is stored for every row, even when it is zero or negative.
                dr("tabla_anual_ispt") = impuesto_anual
                ' When the computed tax is not above zero, diferencia and ajuste keep whatever the
                ' data source gave them.
                If impuesto_anual > 0 Then
                    Dim diferencia_anual As Double = 0
                    ' A positive difference means more tax is still owed: computed 12,000 with
                    ' 11,200 withheld gives 800. Computed 12,000 with 12,500 withheld gives -500,
                    ' a refund.
                    diferencia_anual = impuesto_anual - impuesto_total

                    If dr("ajuste").ToString.Trim() = "SI" Then
                        'Verificar si esta desactivada la devolucion del ISPT negativo en el ajuste
                        If diferencia_anual < 0 AndAlso DevolverISPT.Trim() = "NO" Then
                            ' A refund is cleared to 0 when DevolverISPT is "NO"; with AplicaCred
                            ' also "NO" the row is switched to "NO", so the adjustment skips it.
                            ' DevolverISPT is only trimmed when the difference is negative,
                            ' because AndAlso short-circuits.
                            diferencia_anual = 0

                            'Si esta desactivada la devolucion, revisamos si tiene aplicado el CRED
                            'Si no tiene aplicado el CRED y no genera impuesto, se deja sin ajuste la fila
                            If AplicaCred.Trim() = "NO" Then
                                'No continuamos con este renglon para no afectarlo
                                dr("ajuste") = "NO"
                            End If
                        End If

                        ' Written only for rows still in the adjustment path; a -500 refund is
                        ' kept as -500 when DevolverISPT is not "NO".
                        dr("diferencia") = diferencia_anual
                    End If

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoAnual : " & ex.Message)
        End Try
    End Sub


    'Actualizacion de impuestos a nivel renglon de las
    'diferencias del ajuste anual
    Private Sub ActualizaAjusteImpuestos()
        ' Sends each row's difference to the data layer keyed by CLAVE_TRABAJADOR, looping over
        ' dtAJUSTE.Rows so rows hidden by the key filter are also written.
        Try
            Dim id_trabajador As String
            Dim diferencia As Double

            If Not dtAJUSTE Is Nothing Then
                For Each dr As DataRow In dtAJUSTE.Rows
                    id_trabajador = dr("CLAVE_TRABAJADOR")
                    ' A DBNull diferencia cannot convert to Double, so it raises at that row, the
                    ' rows already written stay written, and the rethrow stops btnAplicar_Click
                    ' before AfectaAjusteAnualEnNomina.
                    diferencia = dr("diferencia")

                    mAJUSTE.UpdateTrabajadorAjuste(id_trabajador, diferencia)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("ActualizaAjusteImpuestos : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies the grid's header texts and cell values into a new Excel workbook through late-bound
    ''' COM automation, one cell at a time, then leaves Excel open and visible for the user.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim hoja_de_trabajo As Object = Nothing
        Try
            ' An unbound grid (no rows were loaded) has nothing to export, so it returns before
            ' Excel is started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim nColumnaExcel As Integer : nColumnaExcel = 1
            Dim nFilaDataGrid As Integer : nFilaDataGrid = 0
            Dim nColumnaDataGrid As Integer : nColumnaDataGrid = 0
            ' Each array holds 100 entries (indexes 0 to 99), so the style can have at most 100
            ' columns; the current style has 44.
            Dim Columnas(99), nombres_de_columnas(99) As String

            ' Header texts and mapping names come from the first table style, so the export
            ' follows the grid's column order, including the hidden ID column.
            If Not Datos.TableStyles(0) Is Nothing Then
                With Datos.TableStyles(0)
                    For Each col As DataGridColumnStyle In .GridColumnStyles
                        Columnas(nColumnaDataGrid) = col.HeaderText
                        nombres_de_columnas(nColumnaDataGrid) = col.MappingName
                        nColumnaDataGrid = nColumnaDataGrid + 1
                    Next
                End With
            End If

            ' CreateObject starts Excel through COM at run time and needs Excel installed; if it
            ' fails, the Catch shows the message and no workbook is created.
            hoja_de_trabajo = CreateObject("Excel.Application")
            With hoja_de_trabajo
                ' Asks for one sheet in the new workbook, so Worksheets(1) is the only target.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' nColumnaExcel is used as the Excel row number: row 1 gets the headers, and
                ' nFilaDataGrid runs over the columns, putting style column 0 into Excel column 1.
                For nFilaDataGrid = 0 To nColumnaDataGrid - 1
                    .Cells(nColumnaExcel, nFilaDataGrid + 1).Value = Columnas(nFilaDataGrid)
                Next

                ' Data starts on Excel row 2, under the headers.
                nColumnaExcel = nColumnaExcel + 1

                ' Reads the DataTable rows and not the filtered view, so every employee is
                ' exported whatever key filter is typed.
                For Each row As DataRow In CType(Datos.DataSource, DataTable).Rows
                    nFilaDataGrid = 1
                    For nFilaDataGrid = 0 To nColumnaDataGrid - 1
                        .Cells(nColumnaExcel, nFilaDataGrid + 1).Value = row(nombres_de_columnas(nFilaDataGrid))
                    Next
                    nColumnaExcel = nColumnaExcel + 1
                Next

                ' Excel is shown only after every cell is written, so a failure partway through
                ' leaves it hidden.
                hoja_de_trabajo.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If Not hoja_de_trabajo Is Nothing Then
                ' Drops this code's COM reference to Excel; it does not quit Excel, so the visible
                ' workbook stays open for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(hoja_de_trabajo)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
