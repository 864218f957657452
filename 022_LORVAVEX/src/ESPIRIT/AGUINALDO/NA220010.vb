' Windows Forms screen for the annual tax adjustment ("Ajuste Anual") of workers. The caller sets
' the public properties before showing the form. On load they are copied into a CLS_AGUINALDO
' instance, which returns one row per worker; CalculaImpuestoAnual then fills the computed ISR
' columns of each row in place, and the result is bound to dgDatos. The user can filter by worker
' key, switch a worker's "ajuste" flag through the capture panel (which reloads and recalculates
' the data), see a worker's absence detail, export the grid, or apply the adjustment. Applying
' first stores every row's "diferencia" and then asks CLS_AGUINALDO to post the adjustment to
' payroll.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.AGUINALDO

Public Class NA220010

    ''' <summary>
    ''' Created in Load and shared by every handler. It keeps the query parameters from SetAjuste_,
    ''' the IDTrabajador chosen in btnEditar and the Ajuste value written by btnActualizar.
    ''' </summary>
    Dim mAJUSTE As CLS_AGUINALDO
    ''' <summary>
    ''' dtAJUSTE is the grid's source. SetAjuste_ and GetAjusteAnual_ replace it,
    ''' CalculaImpuestoAnual changes its rows in place, and ActualizaAjusteImpuestos reads the
    ''' "diferencia" column from it. dtAUSENTISMOS holds the absence detail handed to the detail
    ''' dialog.
    ''' </summary>
    Dim dtAJUSTE, dtNOMINA, dtAUSENTISMOS As DataTable
    ''' <summary>
    ''' Set to False only while the F4 worker lookup is open, then back to True.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Values from the current grid row, captured by btnEditar (all four) and btnDetalle (clave and
    ''' nombre).
    ''' </summary>
    Dim nID As Integer
    Dim clave, nombre, ajuste As String

#Region "**************************************************** PROPIEDADES"

    ''' <summary>
    ''' Copied into mAJUSTE by SetAjuste_ only at load, so later changes do not reach the query.
    ''' btnDetalle reads _anio directly, so for the absence detail it always uses the current value.
    ''' </summary>
    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property
    Private _anio As Integer

    Public Property FechaIngresoMayor() As Date
        Get
            Return _fecha_ingreso_mayor
        End Get
        Set(ByVal Value As Date)
            _fecha_ingreso_mayor = Value
        End Set
    End Property
    Private _fecha_ingreso_mayor As Date

    Public Property DiasMayor() As Integer
        Get
            Return _dias_mayor
        End Get
        Set(ByVal Value As Integer)
            _dias_mayor = Value
        End Set
    End Property
    Private _dias_mayor As Integer

    Public Property IngresoMayor() As Double
        Get
            Return _ingreso_mayor
        End Get
        Set(ByVal Value As Double)
            _ingreso_mayor = Value
        End Set
    End Property
    Private _ingreso_mayor As Double

    Public Property PrevicionSocial() As Boolean
        Get
            Return _previcion_social
        End Get
        Set(ByVal Value As Boolean)
            _previcion_social = Value
        End Set
    End Property
    Private _previcion_social As Boolean

    ''' <summary>
    ''' SetAjuste_ copies this into mAJUSTE. When it is above zero, CalculaImpuestoAnual recomputes
    ''' proyeccion_isr for each row from the daily salary instead of keeping the stored value.
    ''' </summary>
    Public Property ProyeccionDias() As Integer
        Get
            Return _proyeccion_dias
        End Get
        Set(ByVal Value As Integer)
            _proyeccion_dias = Value
        End Set
    End Property
    Private _proyeccion_dias As Integer

    ''' <summary>
    ''' Passed unchanged to AfectaAjusteAnualEnNomina when the adjustment is applied.
    ''' </summary>
    Public Property Aguinaldo() As Boolean
        Get
            Return _aguinaldo
        End Get
        Set(ByVal Value As Boolean)
            _aguinaldo = Value
        End Set
    End Property
    Private _aguinaldo As Boolean

    Public Property SP_Ausentismos() As String
        Get
            Return _sp_ausentismos
        End Get
        Set(ByVal Value As String)
            _sp_ausentismos = Value
        End Set
    End Property
    Private _sp_ausentismos As String

    Public Property SP_RamasIMSS() As String
        Get
            Return _sp_ramasimss
        End Get
        Set(ByVal Value As String)
            _sp_ramasimss = Value
        End Set
    End Property
    Private _sp_ramasimss As String

    Public Property SP_TipoNomina_aguinaldo() As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal Value As String)
            _sp_tiponomina = Value
        End Set
    End Property
    Private _sp_tiponomina As String

    Public Property SP_Sucursales_aguinaldo() As String
        Get
            Return _sp_sucursales
        End Get
        Set(ByVal Value As String)
            _sp_sucursales = Value
        End Set
    End Property
    Private _sp_sucursales As String

    ''' <summary>
    ''' Read by CalculaImpuestoAnual. A value of "NO" (after Trim) turns every negative difference
    ''' into zero, and any other value keeps negatives. Trim is called on it for each row that ends
    ''' with a negative difference, so it must not be Nothing.
    ''' </summary>
    Public Property DevolverISPT() As String
        Get
            Return _DevolverISPT
        End Get
        Set(ByVal Value As String)
            _DevolverISPT = Value
        End Set
    End Property
    Private _DevolverISPT As String

    ''' <summary>
    ''' Trimmed in SetAjuste_ and passed to CalculoReglamento141AplicaCRED for every row. If it is
    ''' Nothing, SetAjuste_ fails before any data is loaded.
    ''' </summary>
    Public Property AplicaCred() As String
        Get
            Return _AplicaCred
        End Get
        Set(ByVal Value As String)
            _AplicaCred = Value
        End Set
    End Property
    Private _AplicaCred As String

    ''' <summary>
    ''' Trimmed both in SetAjuste_ and when applying, so it must be set before the form loads.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Private _CveEmpresa As String

#End Region

#Region "HANDLES"

    ''' <summary>
    ''' SetTableStyle_ runs before SetAjuste_ so the column styles already exist when the grid is
    ''' bound. The grid starts at full height (398) because the capture panel is hidden.
    ''' </summary>
    Private Sub NA220010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim copyright, version_sistema As String

        copyright = My.Application.Info.Copyright.ToString.Trim()
        version_sistema = "19.12.17.1012"

        sbpMensaje.Text = version_sistema.Trim()

        mAJUSTE = New CLS_AGUINALDO

        dgDatos.Height = 398
        pnlCaptura.Visible = False

        Call SetTableStyle_()
        Call SetAjuste_()


    End Sub

#Region "*********************************** CAPTURA"

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub

    ''' <summary>
    ''' F4 opens the worker lookup. The lookup writes into txtClave, which fires TextChanged and
    ''' filters the grid.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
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
    ''' Builds a DataView RowFilter that matches worker keys by prefix. An empty box clears the
    ''' filter and shows every row.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged

        Dim sFiltro, sBusqueda As String

        If txtClave.Text.Trim() = "" Then
            sBusqueda = ""
        Else
            ' Single quotes are doubled and the characters [, * and % are wrapped in brackets so
            ' they match literally inside LIKE. For example, typing 12* gives CLAVE_TRABAJADOR
            ' LIKE '12[*]*', and only the trailing * acts as a wildcard.
            Dim sClave As String = txtClave.Text.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
            sBusqueda = "CLAVE_TRABAJADOR LIKE '" + sClave + "*'"
        End If

        sFiltro = sBusqueda

        dtAJUSTE.DefaultView.RowFilter = sFiltro
        ' Highlights the first row left after filtering.
        dgDatos.Select(0)

    End Sub

#End Region

    ''' <summary>
    ''' The form is disabled for the whole operation, and Finally re-enables it whether the user
    ''' confirms, declines or an error occurs.
    ''' </summary>
    Private Sub btnAplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click


        Try

            If MessageBox.Show("Desea Aplicar el Ajuste Anual en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Me.Enabled = False

                ' Order matters here. Every worker's "diferencia" is stored before the payroll
                ' step runs. ActualizaAjusteImpuestos shows its own errors and does not rethrow
                ' them, so the payroll step still runs after a failed row update.
                ActualizaAjusteImpuestos()

                mAJUSTE.AfectaAjusteAnualEnNomina(_aguinaldo, _CveEmpresa.Trim())

                MessageBox.Show("Ajuste Anual aplicado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If


        Catch ex As Exception

            MessageBox.Show("btnAfectar_Click : " + ex.Message)

        Finally

            Me.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' The grid shrinks from 398 to 352 so the capture panel fits below it.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click

        dgDatos.Height = 352
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()

        ' Cells are read by position, and the positions follow the order of styles added in
        ' SetTableStyle_: 0 is ID, 1 CLAVE_TRABAJADOR, 2 nombre_completo and 28 ajuste. Adding or
        ' reordering styles changes these indexes.
        nID = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 0), Integer)
        clave = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 1), String)
        nombre = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 2), String)
        ajuste = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 28), String)

        ' btnActualizar later updates this worker, so a row must be chosen here first.
        mAJUSTE.IDTrabajador = nID

        lblClave.Text = clave
        lblNombre.Text = nombre
        ' Index 0 is shown for "SI" and index 1 for anything else. For example, "NO" selects index
        ' 1.
        cmbAjuste.SelectedIndex = IIf(ajuste = "SI", 0, 1)

    End Sub

    Private Sub btnExportar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Fetches the current worker's absences for _anio and shows them in a modal NA210010 dialog.
    ''' </summary>
    Private Sub btnDetalle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDetalle.Click

        Dim nAjuste As NA210010
        Dim fecha_alta As Date


        Try

            Me.Enabled = False

            clave = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 1), String)
            nombre = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 2), String)
            ' Column 4 is fecha_alta_reingreso in the style order.
            fecha_alta = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 4), Date)

            dtAUSENTISMOS = mAJUSTE.GetDetalleAusentismosAjuste(clave, fecha_alta, _anio)

            nAjuste = New NA210010

            nAjuste.TablaAusentismos = dtAUSENTISMOS
            nAjuste.SP_ClaveTrabajador = clave
            nAjuste.NombreTrabajador = nombre
            nAjuste.SP_FechaAltaReingreso = fecha_alta

            nAjuste.ShowDialog()

        Catch ex As Exception

            MessageBox.Show("btnDetalle_Click : " + ex.Message)

        Finally

            Me.Enabled = True
            ' nAjuste is still Nothing if the lookup failed before the dialog was created, which
            ' is why this check is needed.
            If Not nAjuste Is Nothing Then nAjuste.Dispose()

        End Try


    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Saves the combo text as the flag for the IDTrabajador set in btnEditar. It then reloads
    ''' through GetAjusteAnual_, which reuses the parameters already in mAJUSTE and recalculates the
    ''' taxes. The new table's view carries no key filter.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click

        With mAJUSTE
            .Ajuste = cmbAjuste.Text.Trim()
            .UpdateTrabajadorAjusteEstatus_()
        End With
        GetAjusteAnual_()
        LimpiaCampos()

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        LimpiaCampos()
    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 and selects the whole row, so clicking any cell
    ''' highlights its row. btnEditar and btnDetalle rely on CurrentRowIndex from this.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Selected As DataGridCell
        Selected.RowNumber = dgDatos.CurrentRowIndex
        Selected.ColumnNumber = 0
        dgDatos.CurrentCell = Selected
        dgDatos.Select(Selected.RowNumber)
    End Sub


#Region "*********************************** METODOS"

    ''' <summary>
    ''' Defines the columns of tsAjuste. Each MappingName must match a column name in dtAJUSTE, and
    ''' the order of the Add calls fixes the cell indexes that btnEditar and btnDetalle read.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim mTextCol As New DataGridTextBoxColumn

        Try
            With tsAjuste

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "ID"
                mTextCol.HeaderText = "ID"
                mTextCol.Alignment = HorizontalAlignment.Left
                ' A width of 0 hides ID while keeping it at index 0, where btnEditar reads it.
                mTextCol.Width = 0
                mTextCol.NullText = ""
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "CLAVE_TRABAJADOR"
                mTextCol.HeaderText = "Clave"
                mTextCol.Alignment = HorizontalAlignment.Left
                mTextCol.NullText = ""
                mTextCol.Width = 57
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "nombre_completo"
                mTextCol.HeaderText = "Nombre"
                mTextCol.Alignment = HorizontalAlignment.Left
                mTextCol.NullText = ""
                mTextCol.Width = 250
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "sucursal"
                mTextCol.HeaderText = "Sucursal"
                mTextCol.Alignment = HorizontalAlignment.Left
                mTextCol.NullText = ""
                mTextCol.Width = 90
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "fecha_alta_reingreso"
                mTextCol.HeaderText = "Alta/Reing."
                mTextCol.Alignment = HorizontalAlignment.Center
                mTextCol.NullText = ""
                mTextCol.Width = 90
                mTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "CLAVE_FACTOR"
                mTextCol.HeaderText = "Factor"
                mTextCol.Alignment = HorizontalAlignment.Center
                mTextCol.NullText = ""
                mTextCol.Width = 50
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "dias_transcurridos"
                mTextCol.HeaderText = "D.Tran."
                mTextCol.Alignment = HorizontalAlignment.Right
                ' Numeric columns show "0" when the value is null.
                mTextCol.NullText = "0"
                mTextCol.Width = 50
                mTextCol.Format = "#0"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "ausentismos"
                mTextCol.HeaderText = "D.Aus."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 50
                mTextCol.Format = "#0"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "dias_trabajados"
                mTextCol.HeaderText = "D.Vig."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 50
                mTextCol.Format = "#0"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "sueldo_diario"
                mTextCol.HeaderText = "S.Diario"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 70
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "devengado_manifestado"
                mTextCol.HeaderText = "Devengado"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "ingreso_anual"
                mTextCol.HeaderText = "Ingreso A."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "exento_anual"
                mTextCol.HeaderText = "Exento A."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "aguinaldo"
                mTextCol.HeaderText = "Aguinaldo"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "exento_aguinaldo"
                mTextCol.HeaderText = "Exen. Agui."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "total_exento"
                mTextCol.HeaderText = "Total Exen."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "proyeccion_dias"
                mTextCol.HeaderText = "Proy. Dias"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "proyeccion_isr"
                mTextCol.HeaderText = "Proy. ISR"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "gravado_anual"
                mTextCol.HeaderText = "Gravado"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "fondo_ahorro"
                mTextCol.HeaderText = "F. Ahorro"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "vales_despensa"
                mTextCol.HeaderText = "Vales D."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "prima_gastos_medicos"
                mTextCol.HeaderText = "Gastos Med."
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "viaticos"
                mTextCol.HeaderText = "Viaticos"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "total"
                mTextCol.HeaderText = "Tot. Anual"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "isr_retenido"
                mTextCol.HeaderText = "ISR Retenido"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "isr_141"
                mTextCol.HeaderText = "ISR 141"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "cred_anual"
                mTextCol.HeaderText = "CRED Anual"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "diferencia"
                mTextCol.HeaderText = "Diferencia"
                mTextCol.Alignment = HorizontalAlignment.Right
                mTextCol.NullText = "0"
                mTextCol.Width = 120
                mTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                mTextCol.MappingName = "ajuste"
                mTextCol.HeaderText = "Ajus."
                mTextCol.Alignment = HorizontalAlignment.Center
                ' A null flag shows as "NO". This agrees with btnEditar, which treats anything
                ' other than "SI" as the second combo item.
                mTextCol.NullText = "NO"
                mTextCol.Width = 40
                .GridColumnStyles.Add(mTextCol)

                ' The grid is read-only. The flag changes only through the capture panel.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception

            MessageBox.Show("SetTableStyle_ : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Opens the F4 help over dtAJUSTE, listing name and key. Putting the chosen key into txtClave
    ''' filters the grid through TextChanged. If nothing is chosen, the box stays as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()

        Dim fila As DataRow
        fila = Funciones.ayudaF4x_(dtAJUSTE, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")

        If Not fila Is Nothing Then
            txtClave.Text = Trim(fila("CLAVE_TRABAJADOR"))
        End If

    End Sub

    ''' <summary>
    ''' Copies every parameter into mAJUSTE, asks it for the adjustment table and fills the computed
    ''' columns. Because mAJUSTE keeps these values, GetAjusteAnual_ can reload later without
    ''' setting them again.
    ''' </summary>
    Private Sub SetAjuste_()

        Try

            With mAJUSTE
                .Anio = _anio
                .FechaIngresoMayor = _fecha_ingreso_mayor
                .DiasMayor = _dias_mayor
                .IngresoMayor = _ingreso_mayor
                .PrevicionSocial = _previcion_social
                .ProyeccionDias = _proyeccion_dias
                .Aguinaldo = _aguinaldo
                .SP_Ausentismos = _sp_ausentismos
                .SP_RamasIMSS = _sp_ramasimss
                .SP_TipoNomina_aguinaldo = _sp_tiponomina
                .SP_Sucursales_aguinaldo = _sp_sucursales
                .CveEmpresa = _CveEmpresa.Trim()
                .AplicaCred = _AplicaCred.Trim()

                dtAJUSTE = .AjusteAnual()
            End With

            CalculaImpuestoAnual(dtAJUSTE)

            ' Stops the grid from offering a blank new row that the calculation and update loops
            ' would otherwise visit.
            dtAJUSTE.DefaultView.AllowNew = False

            ' The grid is bound and Editar/Detalle are enabled only when rows exist. These two
            ' methods are the only code in the class that enables those buttons.
            If dtAJUSTE.Rows.Count > 0 Then

                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = True
                btnDetalle.Enabled = True
            End If

        Catch ex As Exception

            MessageBox.Show("SetAjuste_ : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as SetAjuste_, but it calls GetAjusteAnual on the already configured mAJUSTE and
    ''' does not set the parameters again.
    ''' </summary>
    Private Sub GetAjusteAnual_()

        Try

            dtAJUSTE = mAJUSTE.GetAjusteAnual()
            CalculaImpuestoAnual(dtAJUSTE)

            dtAJUSTE.DefaultView.AllowNew = False

            If dtAJUSTE.Rows.Count > 0 Then

                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = True
                btnDetalle.Enabled = True
            End If

        Catch ex As Exception

            MessageBox.Show("GetAjusteAnual_ : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Undoes btnEditar's layout: hides the panel, restores the grid height and clears the labels.
    ''' </summary>
    Private Sub LimpiaCampos()
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 398
        dgDatos.Focus()
        lblClave.Text = ""
        lblNombre.Text = ""
    End Sub


#End Region

#End Region

#Region "*********************************** CAMBIOS DE MODALIDAD 21/11/2014 "

    ''' <summary>
    ''' For each row, recalculates isr_141, optionally proyeccion_isr, and then "diferencia", which
    ''' ActualizaAjusteImpuestos later stores. Null inputs count as 0. An error on any row stops the
    ''' loop, so rows already processed keep their new values.
    ''' </summary>
    Private Sub CalculaImpuestoAnual(ByVal dt As DataTable)

        Dim fila As DataRow
        Dim dGravadoAnualCalculado, dSueldoDiario, dISRAjuste, dISRProyeccion, dISRProyeccionDiferencia, dISRRetenido As Double
        Dim dProyeccionDias, dCredito, dISRSub As Double
        Dim clsImpuestos As CLS_IMPUESTOS

        Try

            ' System parameters are reloaded before CLS_IMPUESTOS is used on any row.
            gPARAMS02.LoadParametrosSistema()

            clsImpuestos = New CLS_IMPUESTOS

            For Each fila In dt.Rows

                dSueldoDiario = IIf(Not IsDBNull(fila("sueldo_diario")), fila("sueldo_diario"), 0)
                dGravadoAnualCalculado = IIf(Not IsDBNull(fila("gravado_anual")), fila("gravado_anual"), 0)
                dProyeccionDias = IIf(Not IsDBNull(fila("proyeccion_dias")), fila("proyeccion_dias"), 0)
                dISRProyeccion = IIf(Not IsDBNull(fila("proyeccion_isr")), fila("proyeccion_isr"), 0)
                dISRSub = IIf(Not IsDBNull(fila("subs")), fila("subs"), 0)
                dCredito = IIf(Not IsDBNull(fila("cred_anual")), fila("cred_anual"), 0)

                clsImpuestos.CalculoReglamento141AplicaCRED(dGravadoAnualCalculado, AplicaCred, dCredito)
                ' The annual tax becomes ISPT when it is positive and ImpuestoFavor otherwise.
                fila("isr_141") = IIf(clsImpuestos.ISPT > 0, clsImpuestos.ISPT, clsImpuestos.ImpuestoFavor)

                ' The monthly base is the daily salary times 30.4166, and its monthly ISR is
                ' spread per day and multiplied by the projected days. For example, salary 500
                ' gives a base of 15208.30. If ISPT is 1500 and the days are 15, the result is
                ' 1500 / 30.4166 × 15 ≈ 739.73.
                If mAJUSTE.ProyeccionDias > 0 Then
                    dProyeccionDias = dSueldoDiario * 30.4166
                    clsImpuestos.CalculoReglamento113_(dProyeccionDias)
                    fila("proyeccion_isr") = (clsImpuestos.ISPT / 30.4166) * mAJUSTE.ProyeccionDias
                    ' Writes 0 back in place of a null value, so the stored column is filled as
                    ' well as the local value read below.
                    fila("isr_retenido") = IIf(Not IsDBNull(fila("isr_retenido")), fila("isr_retenido"), 0)
                End If

                ' Read again after the projection step, so a recomputed value is the one that gets
                ' subtracted.
                dISRProyeccion = IIf(Not IsDBNull(fila("proyeccion_isr")), fila("proyeccion_isr"), 0)

                dISRAjuste = fila("isr_141")
                ' The adjustment equals the annual tax less the projected ISR.
                dISRAjuste = dISRAjuste - dISRProyeccion

                dISRRetenido = IIf(Not IsDBNull(fila("isr_retenido")), fila("isr_retenido"), 0)
                dISRProyeccionDiferencia = 0.0
                '********************************************************************
                If dISRRetenido < 0 And dISRAjuste > 0 Then '1
                    If dISRRetenido * -1 > dISRAjuste Then
                        dISRProyeccionDiferencia = 0.0
                    ElseIf dISRRetenido * -1 < dISRAjuste Then
                        dISRProyeccionDiferencia = (dISRAjuste - (dISRRetenido * -1))
                    End If

                ElseIf dISRRetenido > 0 And dISRAjuste > 0 Then '2
                    ' This is the only branch that can produce a negative value. For example,
                    ' retained 800 and adjustment 500 give -300.
                    dISRProyeccionDiferencia = dISRAjuste - dISRRetenido
                ElseIf dISRRetenido > 0 And dISRAjuste < 0 Then '3
                    ' Any combination not covered by the three branches, such as zero retained,
                    ' keeps the 0 set above.
                    dISRProyeccionDiferencia = 0
                End If

                ' A negative difference is kept only when DevolverISPT is not "NO".
                If dISRProyeccionDiferencia < 0 Then
                    If DevolverISPT.Trim() = "NO" Then
                        dISRProyeccionDiferencia = 0
                    End If
                End If

                fila("diferencia") = dISRProyeccionDiferencia
                ' Rewrites a padded "SI" without spaces so later comparisons with "SI" succeed.
                ' Other values are left unchanged.
                If fila("ajuste").ToString.Trim() = "SI" Then
                    fila("ajuste") = "SI"
                End If


            Next

        Catch ex As Exception

            MessageBox.Show("CalculaImpuestoAnual : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Sends every row of dtAJUSTE to UpdateTrabajadorAjuste, including rows hidden by the key
    ''' filter and regardless of their "ajuste" flag. The first failure stops the loop and is shown,
    ''' not rethrown.
    ''' </summary>
    Private Sub ActualizaAjusteImpuestos()

        Dim fila As DataRow
        Dim sClaveTrabajador As String
        Dim dISRaAjustar As Double

        Try

            If Not dtAJUSTE Is Nothing Then

                For Each fila In dtAJUSTE.Rows()

                    sClaveTrabajador = fila("CLAVE_TRABAJADOR")
                    ' This value was filled by CalculaImpuestoAnual for every row it reached
                    ' before any error.
                    dISRaAjustar = fila("diferencia")

                    CLS_AGUINALDO.UpdateTrabajadorAjuste(sClaveTrabajador, dISRaAjustar)

                Next

            End If


        Catch ex As Exception

            MessageBox.Show("ActualizaAjusteImpuestos : " + ex.Message)

        End Try
    End Sub

#End Region

End Class
End Namespace
