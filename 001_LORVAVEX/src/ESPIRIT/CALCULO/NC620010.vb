' Shows each worker's annual tax adjustment in a grid, recalculates the annual table tax and the
' difference against tax already withheld, and lets the user mark workers in or out of the
' adjustment, apply it to the payroll, or export the grid to Excel. The caller sets the public
' properties first. Load then builds the column styles and SetAjuste_ copies those values into one
' shared CLS_NETOS instance, fetches the data into dtAJUSTE, runs CalculaImpuestoAnual over it and
' binds it. Editing a worker saves its flag and reloads through GetAjusteAnual_, which reruns the
' same calculation. Applying first writes every row's diferencia through ActualizaAjusteImpuestos
' and only then calls AfectaAjusteAnualEnNomina.
Namespace ESPIRIT.CALCULO
Public Class NC620010
    Inherits System.Windows.Forms.Form
    Private _anio As Integer
    Private _dias_mayor As Integer
    Private _ingreso_mayor As Double
    Private _sp_tiponomina As String
    Private _DevolverISPT As String
    ''' <summary>
    ''' Passed to the tax calculation for each row. When it is "NO" and a negative difference is
    ''' zeroed, the row's ajuste flag is also switched to "NO".
    ''' </summary>
    Private _AplicaCred As String
    Private _CveEmpresa As String
    Private _Prevision As String
    Private _NominaActual As String

    ''' <summary>
    ''' Shared calculation object. SetAjuste_ loads its parameters once, and later calls
    ''' (GetAjusteAnual, UpdateTrabajadorAjusteEstatus_, AfectaAjusteAnualEnNomina) reuse that
    ''' state.
    ''' </summary>
    Private mAJUSTE As CLS_NETOS
    ''' <summary>
    ''' Rows currently bound to the grid. It is replaced on each reload and also feeds the worker
    ''' help lookup, the key filter and the apply step.
    ''' </summary>
    Private dtAJUSTE As DataTable
    Private dtNOMINA As DataTable
    Private dtAUSENTISMOS As DataTable
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Worker id, key, name and ajuste flag, copied from the selected grid row when the capture
    ''' panel opens.
    ''' </summary>
    Private nID As Integer
    Private clave As String
    Private nombre As String
    Private ajuste As String

    ''' <summary>
    ''' These properties are only read in Load (through SetAjuste_) and in CalculaImpuestoAnual, so
    ''' they must be set before the form is shown. The string ones are trimmed there, so one left as
    ''' Nothing makes SetAjuste_ fail and report its error instead of loading data.
    ''' </summary>
    Public Property AplicaCred() As String
        Get
            Return _AplicaCred
        End Get
        Set(ByVal value As String)
            _AplicaCred = value
        End Set
    End Property
    Public Property NominaActual() As String
        Get
            Return _NominaActual
        End Get
        Set(ByVal value As String)
            _NominaActual = value
        End Set
    End Property
    Public Property Prevision() As String
        Get
            Return _Prevision
        End Get
        Set(ByVal value As String)
            _Prevision = value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal value As String)
            _CveEmpresa = value
        End Set
    End Property
    Public Property DevolverISPT() As String
        Get
            Return _DevolverISPT
        End Get
        Set(ByVal value As String)
            _DevolverISPT = value
        End Set
    End Property
    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property
    Public Property DiasMayor() As Integer
        Get
            Return _dias_mayor
        End Get
        Set(ByVal Value As Integer)
            _dias_mayor = Value
        End Set
    End Property
    Public Property IngresoMayor() As Double
        Get
            Return _ingreso_mayor
        End Get
        Set(ByVal Value As Double)
            _ingreso_mayor = Value
        End Set
    End Property
    Public Property SP_TipoNomina_CALCULO() As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal Value As String)
            _sp_tiponomina = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Column styles have to exist before data is bound, so SetTableStyle_ runs before SetAjuste_.
    ''' The grid starts at its full height of 398 with the capture panel hidden.
    ''' </summary>
    Private Sub NC620010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim _Version As String = My.Application.Info.Copyright.ToString.Trim
        Dim VersionDll As String = "21.1.8.1244"
        'Give user runtime info
        Me.sbpMensaje.Text = VersionDll.Trim

        mAJUSTE = New CLS_NETOS
        dgDatos.Height = 398
        pnlCaptura.Visible = False
        SetTableStyle_()
        SetAjuste_()
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        ' F4 and a double click both open the same worker help. lContinua is cleared for the
        ' duration of that lookup and restored afterwards.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Filters the bound rows by key prefix. For input 12 the filter becomes CLAVE_TRABAJADOR LIKE
    ''' '12*'. Single quotes are doubled so a key containing one does not break the filter
    ''' expression. Blank input clears the filter.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim lFiltro As String
        If txtClave.Text.Trim = "" Then
            lFiltro = ""
        Else
            lFiltro = "CLAVE_TRABAJADOR LIKE '" + txtClave.Text.Replace("'", "''") + "*'"
        End If
        dtAJUSTE.DefaultView.RowFilter = lFiltro
        ' Moves the highlight back to the first visible row after the filter has changed the row
        ' set.
        dgDatos.Select(0)
    End Sub

    Private Sub btnAplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click
        Try
            ' The form is disabled while the database writes run, and Finally re-enables it on
            ' success, on failure and when the user answers No.
            If MessageBox.Show("Desea Aplicar el Ajuste Anual en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.Enabled = False
                ' Each worker's diferencia is saved before the payroll is affected. If the save
                ' throws, its rethrow lands in the Catch below, so AfectaAjusteAnualEnNomina is
                ' skipped.
                ActualizaAjusteImpuestos()
                mAJUSTE.AfectaAjusteAnualEnNomina(_CveEmpresa.Trim)
                MessageBox.Show("Ajuste Anual aplicado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The grid shrinks to 352 so the capture panel fits below it. The values are read from the
    ''' current row by column style index: 0 is ID, 1 is the key, 2 is the name. Inserting or
    ''' reordering styles in SetTableStyle_ shifts these indexes.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        dgDatos.Height = 352
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()

        nID = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        clave = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
        nombre = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
        ' "ajuste" is column style 41 (28 is cred_periodo).
        ajuste = dgDatos.Item(dgDatos.CurrentRowIndex, 41)

        ' The worker id is set on the shared object here, so btnActualizar updates whichever
        ' worker was last opened for editing.
        mAJUSTE.IDTrabajador = nID
        lblClave.Text = clave
        lblNombre.Text = nombre

        ' Relies on the combo listing SI first and NO second. Any value other than "SI" selects
        ' the second item.
        cmbAjuste.SelectedIndex = IIf(ajuste = "SI", 0, 1)

    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it. No save or apply happens here.
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Saves the chosen flag for the worker whose id btnEditar put on mAJUSTE. It then reloads and
    ''' recalculates the whole table so the grid and the diferencia values reflect the change. The
    ''' new table's view carries no key filter.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click

        With mAJUSTE
            .Ajuste = cmbAjuste.Text.Trim
            .UpdateTrabajadorAjusteEstatus_()
        End With
        GetAjusteAnual_()
        LimpiaCampos()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        LimpiaCampos()
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 of that row and the whole
    ''' row is selected. The grid therefore acts as a row picker rather than a cell editor.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Tabla As DataGridCell
        Tabla.RowNumber = dgDatos.CurrentRowIndex
        Tabla.ColumnNumber = 0
        dgDatos.CurrentCell = Tabla
        dgDatos.Select(Tabla.RowNumber)
    End Sub

    ''' <summary>
    ''' The order in which styles are added sets the column indexes used by btnEditar (0, 1, 2 and
    ''' 41) and the column order of the Excel export. Each style maps to a DataTable column through
    ''' MappingName.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim cs As New DataGridTextBoxColumn
        Try
            With tsAjuste

                cs = New DataGridTextBoxColumn
                cs.MappingName = "ID"
                cs.HeaderText = "ID"
                cs.Alignment = HorizontalAlignment.Left
                ' A width of 0 hides ID on screen, but it still takes index 0 and is still
                ' exported.
                cs.Width = 0
                cs.NullText = ""
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "CLAVE_TRABAJADOR"
                cs.HeaderText = "Clave"
                cs.Alignment = HorizontalAlignment.Left
                cs.NullText = ""
                cs.Width = 57
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "nombre_completo"
                cs.HeaderText = "Nombre"
                cs.Alignment = HorizontalAlignment.Left
                cs.NullText = ""
                cs.Width = 250
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "fecha_alta_reingreso"
                cs.HeaderText = "Alta/Reing."
                cs.Alignment = HorizontalAlignment.Center
                cs.NullText = ""
                cs.Width = 90
                cs.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "CLAVE_FACTOR"
                cs.HeaderText = "Factor"
                cs.Alignment = HorizontalAlignment.Center
                cs.NullText = ""
                cs.Width = 50
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "sueldo_diario"
                cs.HeaderText = "S.Diario"
                cs.Alignment = HorizontalAlignment.Right
                ' Numeric columns show 0 for nulls and use the ##,##0.00 format, so 12345.6 is
                ' displayed as 12,345.60.
                cs.NullText = "0"
                cs.Width = 70
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "zona"
                cs.HeaderText = "Zona"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 70
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "dias_anual"
                cs.HeaderText = "Dias Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "psgr_anual"
                cs.HeaderText = "PS Grav. Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "ingreso_anual"
                cs.HeaderText = "Ingreso Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "exento_anual"
                cs.HeaderText = "Exento anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "gravado_anual"
                cs.HeaderText = "Gravado Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "nogr_anual"
                cs.HeaderText = "NO Gravado Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "impuesto_anual"
                cs.HeaderText = "Impuesto Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "subsidio_anual"
                cs.HeaderText = "Subsidio Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "prevision_anual"
                cs.HeaderText = "Prevision Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "cred_anual"
                cs.HeaderText = "CRED Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "isr_ajuste_anual"
                cs.HeaderText = "ISR Ajuste Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "REINTEGRO_ISR_ANUAL"
                cs.HeaderText = "Reintegro ISR Anual"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "dias_periodo"
                cs.HeaderText = "Dias Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "psgr_periodo"
                cs.HeaderText = "PS Grav. Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "ingreso_periodo"
                cs.HeaderText = "Ingreso Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "exento_periodo"
                cs.HeaderText = "Exento Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "gravado_periodo"
                cs.HeaderText = "Gravado Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "nogr_periodo"
                cs.HeaderText = "NO Gravado Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "impuesto_periodo"
                cs.HeaderText = "Impuesto Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "subsidio_periodo"
                cs.HeaderText = "Subsidio Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "prevision_periodo"
                cs.HeaderText = "Prevision Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "cred_periodo"
                cs.HeaderText = "CRED Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "isr_ajuste_periodo"
                cs.HeaderText = "ISR Ajuste Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "REINTEGRO_ISR_PERIODO"
                cs.HeaderText = "Reintegro ISR Periodo"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)


                cs = New DataGridTextBoxColumn
                cs.MappingName = "dias_total"
                cs.HeaderText = "Dias Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "ingreso_total"
                cs.HeaderText = "Ingreso Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "exento_total"
                cs.HeaderText = "Exento Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "gravado_total"
                cs.HeaderText = "Gravado Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "impuesto_total"
                cs.HeaderText = "Impuesto Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "subsidio_total"
                cs.HeaderText = "Subsidio Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "prevision_total"
                cs.HeaderText = "Prevision Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "cred_total"
                cs.HeaderText = "CRED Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "isr_ajuste_total"
                cs.HeaderText = "ISR Ajuste Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "REINTEGRO_ISR_TOTAL"
                cs.HeaderText = "Reintegro ISR Total"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                ' Holds SI or NO and has no number format. CalculaImpuestoAnual compares it with
                ' "SI" and may rewrite it to "NO".
                cs.MappingName = "ajuste"
                cs.HeaderText = "Ajuste"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 70
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                ' This and diferencia are filled in by CalculaImpuestoAnual after loading, not
                ' taken straight from the fetch.
                cs.MappingName = "tabla_anual_ispt"
                cs.HeaderText = "Tabla Anual ISPT"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                cs.MappingName = "diferencia"
                cs.HeaderText = "Diferencia"
                cs.Alignment = HorizontalAlignment.Right
                cs.NullText = "0"
                cs.Width = 120
                cs.Format = "##,##0.00"
                .GridColumnStyles.Add(cs)

                ' The table style is read-only, so changes happen only through the capture panel
                ' and database calls.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks workers up in the rows already loaded. Putting the chosen key into txtClave raises
    ''' TextChanged, which filters the grid down to that key. Cancelling the help returns Nothing
    ''' and leaves the text as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim row As DataRow
        row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtAJUSTE, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If Not row Is Nothing Then
            txtClave.Text = Trim(row("CLAVE_TRABAJADOR"))
        End If
    End Sub

    ''' <summary>
    ''' Copies every parameter property into the shared object before AjusteAnual is called, because
    ''' that call and later reloads read them from there.
    ''' </summary>
    Private Sub SetAjuste_()
        Try
            With mAJUSTE
                .Anio = _anio
                .DiasMayor = _dias_mayor
                .IngresoMayor = _ingreso_mayor
                .sp_tiponomina = _sp_tiponomina
                .CveEmpresa = _CveEmpresa.Trim
                .Prevision = _Prevision.Trim
                .NominaActual = _NominaActual.Trim
                .AplicaCred = _AplicaCred.Trim
                dtAJUSTE = .AjusteAnual()
            End With

            ' The tax columns are computed before binding, so the grid never shows the rows
            ' without them.
            CalculaImpuestoAnual(dtAJUSTE)

            ' Prevents the bound view from offering a blank new row. With no rows the grid is not
            ' bound and Editar is not enabled here.
            dtAJUSTE.DefaultView.AllowNew = False
            If dtAJUSTE.Rows.Count > 0 Then
                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("SetAjuste_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads with the parameters SetAjuste_ already placed on mAJUSTE, then repeats the same
    ''' calculation and binding steps.
    ''' </summary>
    Private Sub GetAjusteAnual_()
        Try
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
    ''' Hides the capture panel and restores the grid height used at load. The cached row values are
    ''' not cleared; the next edit overwrites them.
    ''' </summary>
    Private Sub LimpiaCampos()
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 398
        dgDatos.Focus()
        lblClave.Text = ""
        lblNombre.Text = ""
    End Sub

    ''' <summary>
    ''' For each row, the annual table tax is computed from gravado_total and cred_total and stored
    ''' in tabla_anual_ispt. When that tax is positive and the row's ajuste is SI, diferencia is set
    ''' to table tax minus impuesto_total. Example: a table tax of 15,000.00 against 13,500.00
    ''' withheld gives 1,500.00. Rows whose table tax is zero or less, or whose ajuste is not SI,
    ''' keep the diferencia they were loaded with.
    ''' </summary>
    Private Sub CalculaImpuestoAnual(ByVal dt As DataTable)
        Try
            Dim dr As DataRow
            Dim Ingreso As Double
            Dim Credito As Double
            Dim Impuesto As Double
            Dim Subsidio As Double
            Dim ISPT As Double
            Dim Tabla As Double

            '/********************************************/
            'Cargar Parametros de Compensacion Terminada.
            gPARAMS02.LoadParametrosSistema()
            ' A single calculator serves every row, and its ISPT result is read right after each
            ' call, before the next row overwrites it.
            Dim clImpuestos As New CLS_IMPUESTOS
            For Each dr In dt.Rows
                ' Null amounts count as 0, so a row with no gravado_total is calculated on an
                ' income of 0.
                Ingreso = IIf(Not IsDBNull(dr("gravado_total")), dr("gravado_total"), 0)
                Credito = IIf(Not IsDBNull(dr("cred_total")), dr("cred_total"), 0)
                Impuesto = IIf(Not IsDBNull(dr("impuesto_total")), dr("impuesto_total"), 0)
                Subsidio = IIf(Not IsDBNull(dr("subsidio_anual")), dr("subsidio_anual"), 0)
                clImpuestos.CalculoReglamento141AplicaCRED(Ingreso, _AplicaCred, Credito)
                ISPT = clImpuestos.ISPT
                dr("tabla_anual_ispt") = ISPT
                If ISPT > 0 Then
                    Tabla = 0
                    Tabla = ISPT - Impuesto
                    ' A negative difference means more was withheld than the table tax. Example:
                    ' table tax 12,000.00 against 13,500.00 withheld gives -1,500.00. With
                    ' DevolverISPT set to NO it becomes 0; otherwise -1,500.00 is stored. If
                    ' AplicaCred is also NO, the row is switched out of the adjustment.
                    If dr("ajuste").ToString.Trim = "SI" Then
                        If Tabla < 0 Then
                            If DevolverISPT.Trim = "NO" Then
                                Tabla = 0
                                If AplicaCred.Trim = "NO" Then
                                    dr("ajuste") = "NO"
                                End If
                            End If
                        End If
                        dr("diferencia") = Tabla
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoAnual : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each row's key and diferencia through the shared CLS_NETOS.UpdateTrabajadorAjuste,
    ''' for every row in the table regardless of the key filter. A null diferencia cannot be
    ''' converted to Double, which stops the loop with the earlier rows already written. The
    ''' exception is shown and then rethrown so btnAplicar_Click halts.
    ''' </summary>
    Private Sub ActualizaAjusteImpuestos()
        Try
            If Not dtAJUSTE Is Nothing Then
                Dim dr As DataRow
                Dim lClave As String
                Dim lISPT As Double
                For Each dr In dtAJUSTE.Rows
                    lClave = dr("CLAVE_TRABAJADOR")
                    lISPT = dr("diferencia")
                    CLS_NETOS.UpdateTrabajadorAjuste(lClave, lISPT)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("ActualizaAjusteImpuestos : " & ex.Message)
            Throw
        End Try
    End Sub

    'Rutina a llamar para importar informacion a Excel.
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        '********************** VARIABLES *****************************
        'Definicion de Objetos.
        Dim Excel As Object
        Dim dr As DataRow
        Dim Col As DataColumn

        Dim i As Integer
        Dim K As Integer
        Dim CellLength As Integer
        Dim Fila As Integer
        Dim Tabla As System.Windows.Forms.DataGridTableStyle
        Dim Columna As System.Windows.Forms.DataGridColumnStyle

        Dim Encabezado(99) As String
        Dim Campos(99) As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Fila = 1
            i = 0
            '******* ENCABEZADO DE LAS COLUMNAS **********************
            K = 0
            ' Headers and mapping names are collected from the column styles in grid order. Each
            ' row is then read by MappingName, which must match a column of the DataTable.
            If Not Datos.TableStyles(0) Is Nothing Then
                Tabla = Datos.TableStyles(0)
                For Each Columna In Tabla.GridColumnStyles
                    Encabezado(K) = Columna.HeaderText
                    Campos(K) = Columna.MappingName
                    K = K + 1
                Next
            End If

            ' Excel is driven by late binding through COM. Row 1 holds the headers and data starts
            ' on row 2, with each value written one cell at a time.
            Excel = CreateObject("Excel.Application")
            With Excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                'Cabecera de la importacion
                For i = 0 To K - 1
                    .Cells(Fila, i + 1).Value = Encabezado(i)
                Next
                'Si se desean imprimir las cabeceras de columnas
                Fila = Fila + 1

                ' The grid's DataSource must be a DataTable for this cast to work. Rows are
                ' written in table order, not in the grid's sort order.
                For Each dr In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    CellLength = 0
                    For i = 0 To K - 1
                        .Cells(Fila, i + 1).Value = dr(Campos(i))
                    Next
                    Fila = Fila + 1
                Next
                'Presentar informacion
                Excel.Visible = True

            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Only this reference to the COM object is released. Excel is left running and visible
            ' for the user.
            If Excel IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            End If
        End Try
    End Sub

End Class
End Namespace
