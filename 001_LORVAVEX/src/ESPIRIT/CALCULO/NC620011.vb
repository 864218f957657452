' Shows annual tax adjustment figures for one company in a grid. It computes the annual tax and
' the difference against tax already withheld for each row, and lets the user mark workers for
' adjustment, push the differences to payroll, or export the grid to Excel. The caller sets the
' public properties first. Load then picks one of two column layouts from Agrupar ("NO" is one row
' per worker; otherwise rows are grouped by RFC), copies the settings into the shared CLS_NETOS
' object and fetches the data. CalculaImpuestoAnual rewrites computed columns of each fetched
' table before it is bound to dgDatos. Editing goes through btnEditar, then btnActualizar, which
' saves the status and refetches; btnAplicar writes each row's difference and then applies the
' adjustment for the company.
Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.CALCULO
Public Class NC620011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed unchanged to CLS_NETOS as OperaNorberia by SetAjuste_.
    ''' </summary>
    Private _Operacion As Integer
    ''' <summary>
    ''' Compared with "SI" and "NO": "NO" selects the per-worker layout and enables editing and
    ''' applying. Every check except the filter in txtClave_TextChanged trims it first.
    ''' </summary>
    Private _Agrupar As String
    Private _DiasProyecta As Integer
    Private _AplicaCred As String
    Private _NominaActual As String
    Private _Prevision As String
    Private _CveEmpresa As String
    ''' <summary>
    ''' When this is "NO", CalculaImpuestoAnual turns negative differences into zero; any other
    ''' value keeps them negative.
    ''' </summary>
    Private _DevolverISPT As String
    Private _anio As Integer
    ''' <summary>
    ''' DiasMayor and IngresoMayor reach CLS_NETOS unchanged through SetAjuste_; this form does no
    ''' arithmetic with them.
    ''' </summary>
    Private _dias_mayor As Integer
    Private _ingreso_mayor As Double
    Private _sp_tiponomina As String

    ''' <summary>
    ''' Single CLS_NETOS instance created on Load. It keeps the query settings copied in SetAjuste_
    ''' and the worker or RFC chosen in btnEditar, and both GetAjusteAnual_ and btnActualizar rely
    ''' on that stored state.
    ''' </summary>
    Private mAJUSTE As CLS_NETOS
    ''' <summary>
    ''' Table bound to dgDatos. It is replaced with a new table on every reload, so a row filter
    ''' typed into txtClave does not survive a reload.
    ''' </summary>
    Private dtAJUSTE As DataTable
    Private dtNOMINA As DataTable
    Private dtAUSENTISMOS As DataTable
    Private lContinua As Boolean = True
    ''' <summary>
    ''' nID, clave, nombre and ajuste hold the grid row picked in btnEditar; ajuste is the row's
    ''' SI/NO flag as text.
    ''' </summary>
    Private nID As Integer
    Private clave As String
    Private nombre As String
    Private ajuste As String

    ''' <summary>
    ''' Set all these properties before the form is shown. Load and SetAjuste_ call Trim on the
    ''' string ones, which throws on Nothing, and pass every value to CLS_NETOS.
    ''' </summary>
    Public Property Operacion() As Integer
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As Integer)
            _Operacion = Value
        End Set
    End Property
    Public Property Agrupar() As String
        Get
            Return _Agrupar
        End Get
        Set(ByVal Value As String)
            _Agrupar = Value
        End Set
    End Property
    Public Property DiasProyecta() As Integer
        Get
            Return _DiasProyecta
        End Get
        Set(ByVal Value As Integer)
            _DiasProyecta = Value
        End Set
    End Property
    Public Property AplicaCred() As String
        Get
            Return _AplicaCred
        End Get
        Set(ByVal Value As String)
            _AplicaCred = Value
        End Set
    End Property
    Public Property NominaActual() As String
        Get
            Return _NominaActual
        End Get
        Set(ByVal Value As String)
            _NominaActual = Value
        End Set
    End Property
    Public Property Prevision() As String
        Get
            Return _Prevision
        End Get
        Set(ByVal Value As String)
            _Prevision = Value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property DevolverISPT() As String
        Get
            Return _DevolverISPT
        End Get
        Set(ByVal Value As String)
            _DevolverISPT = Value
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

    ''' <summary>
    ''' Order matters: the column layout is built before SetAjuste_ binds data, so the grid uses the
    ''' chosen layout. mAJUSTE must also exist before SetAjuste_ fills it.
    ''' </summary>
    Private Sub NC620011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ls_copy_right As String = My.Application.Info.Copyright.ToString.Trim
        Dim ls_version As String = "19.12.03.1115"

        sbpMensaje.Text = ls_version.Trim

        mAJUSTE = New CLS_NETOS
        ' 398 is the grid height with the capture panel hidden; btnEditar shrinks it to 352 to
        ' make room for the panel, and LimpiaCampos restores it.
        dgDatos.Height = 398
        pnlCaptura.Visible = False
        If _Agrupar.Trim = "NO" Then
            SetTableStyleNO_()
        Else
            SetTableStyleSI_()
        End If
        ' SetAjuste_ fetches, calculates and binds. A failure there is only shown as a message, so
        ' the form still opens, with an unbound grid.
        SetAjuste_()
    End Sub
    Private Sub txtClave_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub
    ''' <summary>
    ''' F4 and double-click both open the same worker lookup; lContinua is cleared only while the
    ''' lookup is open.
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
    ''' Filters the bound rows as the user types. Single quotes are doubled so the text stays a
    ''' valid RowFilter literal (O'B becomes O''B). The trailing * makes each LIKE a prefix match,
    ''' so GA matches GARCIA. An empty box sets an empty filter, which shows every row again.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim filterExpression As String
        Dim texto As String = txtClave.Text.Replace("'", "''")

        If txtClave.Text.Trim = "" Then
            filterExpression = ""
        Else
            If _Agrupar = "NO" Then
                filterExpression = "(CLAVE_TRABAJADOR LIKE '" & texto & "*') or (rfc LIKE '" & texto & "*') or (nombre_completo LIKE '" & texto & "*')"
            Else
                ' The grouped layout has no worker-key column, so only RFC and name are searched.
                filterExpression = "(rfc LIKE '" & texto & "*') or (nombre_completo LIKE '" & texto & "*')"
            End If
        End If
        dtAJUSTE.DefaultView.RowFilter = filterExpression
        ' Highlights the first visible row after each filter change.
        dgDatos.Select(0)
    End Sub
    ''' <summary>
    ''' Writes each row's diferencia to its worker, then applies the annual adjustment for the
    ''' company in payroll. ActualizaAjusteImpuestos rethrows on failure, so the payroll step is
    ''' skipped if any row fails. Finally re-enables the form in both cases.
    ''' </summary>
    Private Sub btnAplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click
        Try
            If MessageBox.Show("Desea Aplicar el Ajuste Anual en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.Enabled = False
                ActualizaAjusteImpuestos()
                ' Runs only after every row's difference was written; CveEmpresa must already be
                ' set.
                mAJUSTE.AfectaAjusteAnualGeneralEnNomina(_CveEmpresa.Trim)
                MessageBox.Show("Ajuste Anual aplicado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' If ActualizaAjusteImpuestos failed, its own message box appears before this one.
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Opens the capture panel for the current grid row and primes mAJUSTE with the key that
    ''' btnActualizar will update. Per-worker mode uses the worker ID with an empty RFC; grouped
    ''' mode uses the RFC with ID 0.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        dgDatos.Height = 352
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()

        txtClave.Focus()

        If _Agrupar.Trim = "NO" Then
            Label4.Text = "Clave:"
            ' Indexes follow the order in which SetTableStyleNO_ adds column styles: 0 ID, 3
            ' worker key, 4 name, 29 ajuste. Adding or moving a column there shifts these.
            nID = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
            clave = dgDatos.Item(dgDatos.CurrentRowIndex, 3)
            nombre = dgDatos.Item(dgDatos.CurrentRowIndex, 4)
            ajuste = dgDatos.Item(dgDatos.CurrentRowIndex, 29)
            mAJUSTE.IDTrabajador = nID
            mAJUSTE.Rfc = ""
        Else
            Label4.Text = "RFC:"
            nID = 0
            ' Indexes follow SetTableStyleSI_ order: 1 RFC, 2 name, 24 ajuste.
            clave = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
            nombre = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
            ajuste = dgDatos.Item(dgDatos.CurrentRowIndex, 24)
            mAJUSTE.IDTrabajador = 0
            mAJUSTE.Rfc = clave.Trim
        End If

        lblClave.Text = clave
        lblNombre.Text = nombre
        ' Assumes the combo lists SI first: "SI" selects index 0, and any other value selects
        ' index 1.
        cmbAjuste.SelectedIndex = IIf(ajuste = "SI", 0, 1)
    End Sub
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Dispose(True) closes the form and frees it and its controls.
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Depends on btnEditar having set IDTrabajador or Rfc on mAJUSTE. Saves the combo's SI/NO text
    ''' as the adjustment status, refetches and recomputes the whole table, then closes the panel.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        With mAJUSTE
            .Ajuste = cmbAjuste.Text.Trim
            .UpdateTrabajadorAjusteEstatusGeneral_()
        End With
        GetAjusteAnual_()
        LimpiaCampos()
    End Sub
    ''' <summary>
    ''' Discards the edit: the panel closes and nothing is sent to mAJUSTE.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        LimpiaCampos()
    End Sub
    ''' <summary>
    ''' Keeping the cell on the hidden ID column and selecting the row makes the grid behave as
    ''' whole-row selection. CurrentRowIndex, which btnEditar reads, then always names the
    ''' highlighted row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim ubicacion As DataGridCell
        'se queda de alguna forma en la misma columna de la tabla, en este caso 0 porque 
        'en mi grilla la primer columna es invisible y solo devuelve el codigo de un campo 
        'que se carga de la consulta
        ubicacion.RowNumber = dgDatos.CurrentRowIndex
        ubicacion.ColumnNumber = 0
        dgDatos.CurrentCell = ubicacion
        dgDatos.Select(ubicacion.RowNumber)
    End Sub

#Region "Datagrid"

    ''' <summary>
    ''' Builds the per-worker layout on tsAjuste. The order of the Add calls fixes the column
    ''' indexes btnEditar reads and the column order of the Excel export. ID has width 0, so it is
    ''' present but hidden. Text columns show blank for nulls and numeric columns show 0;
    ''' "##,##0.00" renders 1234.5 as 1,234.50.
    ''' </summary>
    Private Sub SetTableStyleNO_()
        Dim TextBoxColumn As New DataGridTextBoxColumn
        Try
            With tsAjuste
                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ID"
                    .HeaderText = "ID"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "CLAVE_EMPRESA"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 57
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "NOMBRE_EMPRESA"
                    .HeaderText = "Descripcion"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 120
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 57
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 250
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "RFC"
                    .HeaderText = "RFC"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 110
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "fecha_alta_reingreso"
                    .HeaderText = "Alta/Reing."
                    .Alignment = HorizontalAlignment.Center
                    .NullText = ""
                    .Width = 90
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "CLAVE_FACTOR"
                    .HeaderText = "Factor"
                    .Alignment = HorizontalAlignment.Center
                    .NullText = ""
                    .Width = 50
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "sueldo_diario"
                    .HeaderText = "S.Diario"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 70
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "zona"
                    .HeaderText = "Zona"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 70
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "dias_anual"
                    .HeaderText = "Dias Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 70
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ingreso_anual"
                    .HeaderText = "Ingreso Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "exento_anual"
                    .HeaderText = "Exento anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "gravado_anual"
                    .HeaderText = "Gravado Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "impuesto_anual"
                    .HeaderText = "Impuesto Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "subsidio_anual"
                    .HeaderText = "Subsidio Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "prevision_anual"
                    .HeaderText = "Prevision Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "cred_anual"
                    .HeaderText = "CRED Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "dias_periodo"
                    .HeaderText = "Dias Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "gravado_periodo"
                    .HeaderText = "Gravado Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "impuesto_periodo"
                    .HeaderText = "Impuesto Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "dias_total"
                    .HeaderText = "Dias Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ingreso_total"
                    .HeaderText = "Ingreso Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "exento_total"
                    .HeaderText = "Exento Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "gravado_total"
                    .HeaderText = "Gravado Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "impuesto_total"
                    .HeaderText = "Impuesto Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "subsidio_total"
                    .HeaderText = "Subsidio Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "prevision_total"
                    .HeaderText = "Prevision Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "cred_total"
                    .HeaderText = "CRED Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ajuste"
                    .HeaderText = "Ajuste"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 70
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "tabla_anual_ispt"
                    .HeaderText = "Tabla Anual ISPT"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "diferencia"
                    .HeaderText = "Diferencia"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                ' The grid is read-only; the only change path is the capture panel and
                ' btnActualizar.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleNO_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Grouped-by-RFC layout. It drops the company, worker key, hire date, factor, wage and zone
    ''' columns and adds ingreso_periodo. It also places tabla_anual_ispt before ajuste, so ajuste
    ''' sits at index 24 rather than 29.
    ''' </summary>
    Private Sub SetTableStyleSI_()
        Dim TextBoxColumn As New DataGridTextBoxColumn

        Try
            With tsAjuste
                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ID"
                    .HeaderText = "ID"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "RFC"
                    .HeaderText = "RFC"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 110
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    .Width = 250
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "dias_anual"
                    .HeaderText = "Dias Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 70
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ingreso_anual"
                    .HeaderText = "Ingreso Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "exento_anual"
                    .HeaderText = "Exento anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "gravado_anual"
                    .HeaderText = "Gravado Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "impuesto_anual"
                    .HeaderText = "Impuesto Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "subsidio_anual"
                    .HeaderText = "Subsidio Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "prevision_anual"
                    .HeaderText = "Prevision Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "cred_anual"
                    .HeaderText = "CRED Anual"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "dias_periodo"
                    .HeaderText = "Dias Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ingreso_periodo"
                    .HeaderText = "Ingreso Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "gravado_periodo"
                    .HeaderText = "Gravado Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "impuesto_periodo"
                    .HeaderText = "Impuesto Proyectado"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "dias_total"
                    .HeaderText = "Dias Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ingreso_total"
                    .HeaderText = "Ingreso Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "exento_total"
                    .HeaderText = "Exento Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "gravado_total"
                    .HeaderText = "Gravado Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "impuesto_total"
                    .HeaderText = "Impuesto Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "subsidio_total"
                    .HeaderText = "Subsidio Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "prevision_total"
                    .HeaderText = "Prevision Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "cred_total"
                    .HeaderText = "CRED Total"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "tabla_anual_ispt"
                    .HeaderText = "Tabla Anual ISPT"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "ajuste"
                    .HeaderText = "Ajuste"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 60
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                TextBoxColumn = New DataGridTextBoxColumn
                With TextBoxColumn
                    .MappingName = "diferencia"
                    .HeaderText = "Diferencia"
                    .Alignment = HorizontalAlignment.Right
                    .NullText = "0"
                    .Width = 120
                    .Format = "##,##0.00"
                End With
                .GridColumnStyles.Add(TextBoxColumn)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleSI_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Procedimientos y Funciones"

    ''' <summary>
    ''' Opens the shared F4 lookup over dtAJUSTE, listing name and worker key. A chosen row copies
    ''' its worker key into txtClave, which fires TextChanged and filters the grid to that worker.
    ''' When the lookup returns Nothing, the box is left as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim dw As DataRow
        dw = ayudaF4x_(dtAJUSTE, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If Not dw Is Nothing Then
            txtClave.Text = Trim(dw("CLAVE_TRABAJADOR"))
        End If
    End Sub
    ''' <summary>
    ''' First load: copies every form property into mAJUSTE, fetches the table, fills the computed
    ''' columns and binds. Later reloads go through GetAjusteAnual_, which reuses the settings
    ''' stored here.
    ''' </summary>
    Private Sub SetAjuste_()
        Try
            With mAJUSTE
                .CveEmpresa = _CveEmpresa.Trim
                .Anio = _anio
                .DiasMayor = _dias_mayor
                .Prevision = _Prevision.Trim
                .IngresoMayor = _ingreso_mayor
                .Devolver = _DevolverISPT.Trim
                .AplicaCred = _AplicaCred.Trim
                .DiasProyecta = _DiasProyecta
                .Agrupar = _Agrupar.Trim
                .OperaNorberia = _Operacion
                dtAJUSTE = .AjusteAnualGeneral()
            End With
            CalculaImpuestoAnual(dtAJUSTE)

            ' Stops the grid from offering a blank new row.
            dtAJUSTE.DefaultView.AllowNew = False
            ' With no rows, the grid is not bound and the label and buttons keep their earlier
            ' state. Edit and apply are enabled only in per-worker mode.
            If dtAJUSTE.Rows.Count > 0 Then
                ' "#,#00" pads to two digits and groups thousands: 5 shows as 05, 1234 as 1,234.
                lblRegistros.Text = "Registros: " & Format(dtAJUSTE.Rows.Count, "#,#00")
                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = IIf(_Agrupar.Trim = "NO", True, False)
                btnAplicar.Enabled = IIf(_Agrupar.Trim = "NO", True, False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetAjuste_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refetches through the settings stored on mAJUSTE, passing only the grouping flag, then
    ''' recomputes and rebinds the same way SetAjuste_ does.
    ''' </summary>
    Private Sub GetAjusteAnual_()
        Try
            dtAJUSTE = mAJUSTE.GetAjusteAnualGeneral(_Agrupar.Trim)
            CalculaImpuestoAnual(dtAJUSTE)
            dtAJUSTE.DefaultView.AllowNew = False
            If dtAJUSTE.Rows.Count > 0 Then
                lblRegistros.Text = "Registros: " & Format(dtAJUSTE.Rows.Count, "#,#00")
                dgDatos.DataSource = dtAJUSTE
                btnEditar.Enabled = IIf(_Agrupar.Trim = "NO", True, False)
                btnAplicar.Enabled = IIf(_Agrupar.Trim = "NO", True, False)
            End If
        Catch ex As Exception
            MessageBox.Show("GetAjusteAnual_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Closes the capture panel and restores the full grid height; the combo and the keys on
    ''' mAJUSTE are left as they are.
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
    ''' Fills impuesto_periodo, tabla_anual_ispt and, where applicable, diferencia on every row in
    ''' place. Two CLS_IMPUESTOS calculators are reused across rows. One computes the annual tax on
    ''' the accumulated taxable amount with the CRED setting; the other works on accumulated plus
    ''' projected. System parameters are reloaded before any row is calculated. An exception stops
    ''' the loop and leaves later rows as fetched.
    ''' </summary>
    Private Sub CalculaImpuestoAnual(ByVal dt As DataTable)
        Dim row As DataRow
        Dim gravado_anual As Double
        Dim gravado_periodo As Double
        Dim gravado_total As Double
        Dim cred_total As Double
        Dim impuesto_total As Double
        Dim impuesto_anual_ispt As Double
        Dim impuesto As CLS_IMPUESTOS
        Dim impuesto_periodo As CLS_IMPUESTOS
        Dim diferencia As Double
        Try
            gPARAMS02.LoadParametrosSistema()
            impuesto = New CLS_IMPUESTOS
            impuesto_periodo = New CLS_IMPUESTOS
            For Each row In dt.Rows
                ' IIf evaluates both branches, which is harmless here because reading a DBNull
                ' field does not throw; nulls become 0. The local named gravado_anual takes the
                ' row's gravado_total column.
                gravado_anual = IIf(Not IsDBNull(row("gravado_total")), row("gravado_total"), 0)
                gravado_periodo = IIf(Not IsDBNull(row("gravado_periodo")), row("gravado_periodo"), 0)
                ' Example: gravado_total 100,000 and gravado_periodo 20,000 give 120,000, the
                ' amount the projected-tax calculator receives.
                gravado_total = gravado_anual + gravado_periodo
                cred_total = IIf(Not IsDBNull(row("cred_total")), row("cred_total"), 0)
                impuesto_total = IIf(Not IsDBNull(row("impuesto_total")), row("impuesto_total"), 0)

                impuesto.CalculoReglamento141AplicaCRED(gravado_anual, _AplicaCred, cred_total)

                impuesto_periodo.CalculoReglamento141(gravado_total)

                ' A positive ISPT is taken as the annual tax; otherwise ImpuestoFavor is used.
                ' Only a positive result goes on to produce a difference, so rows at zero or below
                ' keep whatever diferencia the fetch returned.
                impuesto_anual_ispt = IIf(impuesto.ISPT > 0, impuesto.ISPT, impuesto.ImpuestoFavor)
                row("impuesto_periodo") = impuesto_periodo.ISPT
                row("tabla_anual_ispt") = impuesto_anual_ispt
                If impuesto_anual_ispt > 0 Then
                    diferencia = 0.0
                    ' Annual tax minus tax already withheld. For example, 15,000 against 16,000
                    ' withheld gives -1,000, which becomes 0 when DevolverISPT is "NO".
                    diferencia = impuesto_anual_ispt - impuesto_total
                    ' In per-worker mode, only rows flagged ajuste = "SI" get a difference
                    ' written; in grouped mode, every row with a positive annual tax does.
                    If _Agrupar.Trim = "NO" Then
                        If row("ajuste").ToString.Trim = "SI" Then
                            If diferencia < 0 Then
                                If DevolverISPT.Trim = "NO" Then
                                    diferencia = 0.0
                                End If
                            End If
                            row("diferencia") = diferencia
                        End If
                    End If
                    If _Agrupar.Trim = "SI" Then
                        If diferencia < 0 Then
                            If DevolverISPT.Trim = "NO" Then
                                diferencia = 0.0
                            End If
                        End If
                        row("diferencia") = diferencia
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CalculaImpuestoAnual : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends each row's worker key and diferencia to CLS_NETOS, covering all rows of dtAJUSTE
    ''' rather than only the filtered view. A failure shows a message and is rethrown so btnAplicar
    ''' stops before the payroll step. A DBNull diferencia cannot convert to Double and raises such
    ''' a failure.
    ''' </summary>
    Private Sub ActualizaAjusteImpuestos()
        Dim dw As DataRow
        Dim rfc As String
        ' This local hides the form field of the same name, so the field keeps the SI/NO text from
        ' btnEditar.
        Dim ajuste As Double
        Try
            If Not dtAJUSTE Is Nothing Then
                For Each dw In dtAJUSTE.Rows
                    ' The worker-key column is what goes out as the first argument, held in the
                    ' local named rfc.
                    rfc = dw("CLAVE_TRABAJADOR")
                    ajuste = dw("diferencia")
                    CLS_NETOS.UpdateTrabajadorAjusteGeneral(rfc, ajuste)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("ActualizaAjusteImpuestos : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "Excel Utils"

    ''' <summary>
    ''' Copies the bound table into a new Excel workbook through late-bound COM. Headers and column
    ''' order come from the grid's first table style, and values are read by MappingName from every
    ''' row of the DataTable. As a result, hidden columns such as ID are included, the RowFilter is
    ''' ignored, and the grid's display formats are not applied. Cells are written one at a time,
    ''' hence the message asking the user to wait.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim row As DataRow
        Dim col As DataColumn

        Dim oExcel As Object
        Dim r As Integer = 1, c As Integer = 0

        ' Parmetros : Tu Grilla 
        ' ejemplo [ExportaDataGridToExcel miDataGrid]
        Dim columnas(99) As String 'Almacena el HeaderText de las Columnas
        Dim dgColumnas(99) As String 'Almacena el MappingName de las Columnas
        ' Counts the styles copied into columnas and dgColumnas, which take indexes 0 to 99. With
        ' no first table style it stays 0, and only an empty sheet is produced.
        Dim cantCol As Integer
        Dim dgCol As DataGridColumnStyle

        Try

            ' An unbound grid exits here; Finally still runs, with oExcel still Nothing.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else

                r = 1
                c = 0
                cantCol = 0

                'Capturamos el Style con el cual vamos a trabajar
                If Not (Datos.TableStyles(0) Is Nothing) Then
                    Dim dgStyle As DataGridTableStyle
                    dgStyle = Datos.TableStyles(0)


                    'Recorremos las columnas y laas mostramos, ubicando en el Array los HeaderText
                    'y MappingName
                    For Each dgCol In dgStyle.GridColumnStyles
                        columnas(cantCol) = dgCol.HeaderText
                        dgColumnas(cantCol) = dgCol.MappingName
                        cantCol += 1
                    Next
                End If

                'Creamos una hoja de Excel si estar visible
                oExcel = CreateObject("Excel.Application")
                ' SheetsInNewWorkbook is set before Workbooks.Add, so the new workbook starts with
                ' a single sheet.
                With oExcel
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    'Cargamos los encabezados de las columnas
                    For c = 0 To cantCol - 1
                        ' Row 1 holds the headers; Excel cells are 1-based, hence c + 1.
                        .Cells(r, c + 1).Value = columnas(c)
                    Next


                    r = (r + 1)
                    'Cargamos los Datos en la Grilla
                    For Each row In CType(Datos.DataSource, DataTable).Rows
                        c = 1
                        Dim i As Integer = 0

                        For c = 0 To cantCol - 1
                            ' Values are copied raw by column name. A MappingName missing from the
                            ' table raises an exception that the Catch reports, leaving Excel
                            ' hidden.
                            .Cells(r, c + 1).Value = row(dgColumnas(c))
                        Next
                        r = (r + 1)
                    Next

                    ' Excel is shown only after every row is written.
                    oExcel.Visible = True
                End With

            End If
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            'se libera la memoria almacenada por la instancia de la aplicación de Excel
            If Not oExcel Is Nothing Then
                ' Releases this process's COM reference; the visible Excel instance stays open for
                ' the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject((oExcel))
            End If
        End Try

    End Sub

#End Region

End Class
End Namespace
