' Shows a per-worker aguinaldo calculation in a read-only grid and lets the user filter it, look
' at a worker's absences, export it, open adjustments and apply it to payroll. The caller sets the
' string properties (the SP_ settings, company, fiscal year and cutoff flag) before the form
' loads. Load creates the CLS_AGUINALDO object, builds the grid column styles, copies those
' settings into the object and calls CalculoDeAguinaldo to fill dtAGUINALDO. That table is the
' grid's source, the target of the txtClave prefix filter and the list for the F4 lookup. The
' detail and adjustment buttons open modal forms, and this form stays disabled until they close.
Imports CLS_AGUINALDO.CLS_NA200010
Imports LORVAVEX.ESPIRIT.COMPONENTES.CLSTABLAS
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.AGUINALDO
Partial Public Class NA200010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These SP_ settings are stored only to be passed on unchanged: all six go to CLS_AGUINALDO in
    ''' SetAguinaldo_, and four of them go to NA110010 in btnAjuste_Click.
    ''' </summary>
    Private _sp_ausentismos As String
    Private _sp_ramasimss As String
    Private _sp_tipotrabajador_kardex As String
    Private _sp_tipotrabajador_aguinaldo As String
    Private _sp_tiponomina As String
    Private _sp_sucursales As String

    ''' <summary>
    ''' These must be non-null before Load, because SetAguinaldo_ calls Trim on each; a null raises
    ''' an exception that is caught and only shown as a message, and the grid stays unbound.
    ''' </summary>
    Private _CveEmpresa As String
    Private _Ejercicio As String
    Private _AplicaCorte As String

    Property AplicaCorte() As String
        Get
            Return _AplicaCorte
        End Get
        Set(ByVal Value As String)
            _AplicaCorte = Value
        End Set
    End Property

    Property Ejercicio() As String
        Get
            Return _Ejercicio
        End Get
        Set(ByVal Value As String)
            _Ejercicio = Value
        End Set
    End Property

    Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Property SP_Ausentismos() As String
        Get
            Return _sp_ausentismos
        End Get
        Set(ByVal Value As String)
            _sp_ausentismos = Value
        End Set
    End Property

    Property SP_RamasIMSS() As String
        Get
            Return _sp_ramasimss
        End Get
        Set(ByVal Value As String)
            _sp_ramasimss = Value
        End Set
    End Property

    Property SP_TipoTrabajador_kardex() As String
        Get
            Return _sp_tipotrabajador_kardex
        End Get
        Set(ByVal Value As String)
            _sp_tipotrabajador_kardex = Value
        End Set
    End Property

    Property SP_TipoTrabajador_aguinaldo() As String
        Get
            Return _sp_tipotrabajador_aguinaldo
        End Get
        Set(ByVal Value As String)
            _sp_tipotrabajador_aguinaldo = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name differs from its field _sp_tiponomina; the value reaches both
    ''' CLS_AGUINALDO and NA110010 under this same property name.
    ''' </summary>
    Property SP_TipoNomina_aguinaldo() As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal Value As String)
            _sp_tiponomina = Value
        End Set
    End Property

    Property SP_Sucursales_aguinaldo() As String
        Get
            Return _sp_sucursales
        End Get
        Set(ByVal Value As String)
            _sp_sucursales = Value
        End Set
    End Property

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Created in the Load handler; btnAfectar_Click and btnDetalle_Click use it, so they depend on
    ''' Load having run first.
    ''' </summary>
    Private mAGUINALDO As CLS_AGUINALDO

    ''' <summary>
    ''' dtAGUINALDO holds the result of CalculoDeAguinaldo; dtAUSENTISMOS holds only the most recent
    ''' absence detail fetched for one worker.
    ''' </summary>
    Private dtAGUINALDO As DataTable
    Private dtAUSENTISMOS As DataTable

    ''' <summary>
    ''' The column styles are built in tsAguinaldo before SetAguinaldo_ assigns the grid's
    ''' DataSource.
    ''' </summary>
    Private Sub NA200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mAGUINALDO = New CLS_AGUINALDO()
        Call SetTableStyle_()
        Call SetAguinaldo_()
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' lContinua stays False only while the lookup is open and is set back to True
            ' afterwards.
            lContinua = False
            Call ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        Call ayudaTrabajadores_()
        lContinua = True
    End Sub

    Private lContinua As Boolean = True

    ''' <summary>
    ''' Filters the bound view by key prefix. For example, typing 12 gives CLAVE_TRABAJADOR LIKE
    ''' '12*', which keeps keys that start with 12. A quote is doubled, so O'R becomes 'O''R*'. Trim
    ''' is used only for the empty test, so blank or whitespace-only text clears the filter, while a
    ''' leading space in real text stays part of the prefix.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim sExpr As String

        If txtClave.Text.Trim = "" Then
            sExpr = ""
        Else
            sExpr = "CLAVE_TRABAJADOR LIKE '" & txtClave.Text.Replace("'", "''") & "*'"
        End If

        ' The table is Nothing until the calculation succeeds, so any text change before that is
        ' ignored.
        If dtAGUINALDO Is Nothing Then Exit Sub
        dtAGUINALDO.DefaultView.RowFilter = sExpr
        ' Selects the first visible row so that the Detail button acts on a match.
        If dtAGUINALDO.DefaultView.Count > 0 Then dgDatos.Select(0)
    End Sub

    ''' <summary>
    ''' This applies the calculation to payroll only after a Yes answer. The Finally block
    ''' re-enables the form after No, success or an error. The grid is not recalculated afterwards.
    ''' </summary>
    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Try
            If MessageBox.Show("Desea realizar la afectación del Aguinaldo en la Nómina?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Me.Enabled = False

                mAGUINALDO.AfectaAguinaldoEnNomina(Me._CveEmpresa.Trim)

                MessageBox.Show("Aguinaldo afectado con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message())
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Call MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub btnDetalle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle.Click
        ' Detalle is declared outside the Try so that Finally can dispose it; it is still Nothing
        ' if a failure happens before the form is created.
        Dim Detalle As NA210010
        Try
            Me.Enabled = False

            ' Columns 1, 2 and 4 are the key, the name and the hire/rehire date, following the
            ' order of the column styles added in SetTableStyle_ (the hidden ID column is 0).
            ' Reordering those styles would break these reads. The cell values are converted
            ' implicitly, so an empty or non-date cell throws, and the catch shows it as a
            ' message.
            Dim strClaveTrabajador As String = dgDatos(dgDatos.CurrentRowIndex, 1)
            Dim strNombreCompleto As String = dgDatos(dgDatos.CurrentRowIndex, 2)
            Dim dtFechaAltaReingreso As Date = dgDatos(dgDatos.CurrentRowIndex, 4)
            Me.dtAUSENTISMOS = mAGUINALDO.GetDetalleAusentismosAguinaldo(strClaveTrabajador, dtFechaAltaReingreso)

            Detalle = New NA210010
            Detalle.TablaAusentismos = dtAUSENTISMOS
            Detalle.SP_ClaveTrabajador = strClaveTrabajador
            Detalle.NombreTrabajador = strNombreCompleto
            Detalle.SP_FechaAltaReingreso = dtFechaAltaReingreso
            Detalle.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnDetalle_Click : " & ex.Message())
        Finally
            Me.Enabled = True
            If Not Detalle Is Nothing Then
                Detalle.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it, with no confirmation.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Moves the current cell back to column 0 and highlights the whole row, so the grid acts as a
    ''' row picker, not as a cell editor.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim MyCell As New DataGridCell
        MyCell.RowNumber = dgDatos.CurrentRowIndex
        MyCell.ColumnNumber = 0
        dgDatos.CurrentCell = MyCell
        dgDatos.Select(MyCell.RowNumber)
    End Sub

    ''' <summary>
    ''' The order in which columns are added sets the indexes that btnDetalle_Click reads. Width 0
    ''' hides the ID column. Text columns show an empty string for null and numeric columns show 0,
    ''' except antiguedad, which keeps the default NullText.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim dgcId As New DataGridTextBoxColumn
        Try
            With tsAguinaldo
                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "ID"
                dgcId.HeaderText = "ID"
                dgcId.Alignment = HorizontalAlignment.Left
                dgcId.Width = 0
                dgcId.NullText = ""
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "CLAVE_TRABAJADOR"
                dgcId.HeaderText = "Clave"
                dgcId.Alignment = HorizontalAlignment.Left
                dgcId.NullText = ""
                dgcId.Width = 57
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "nombre_completo"
                dgcId.HeaderText = "Nombre"
                dgcId.Alignment = HorizontalAlignment.Left
                dgcId.NullText = ""
                dgcId.Width = 250
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "sucursal"
                dgcId.HeaderText = "Sucursal"
                dgcId.Alignment = HorizontalAlignment.Left
                dgcId.NullText = ""
                dgcId.Width = 90
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "fecha_alta_reingreso"
                dgcId.HeaderText = "Alta/Reing."
                dgcId.Alignment = HorizontalAlignment.Left
                dgcId.NullText = ""
                dgcId.Width = 70
                dgcId.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "CLAVE_FACTOR"
                dgcId.HeaderText = "Factor"
                dgcId.Alignment = HorizontalAlignment.Left
                dgcId.NullText = ""
                dgcId.Width = 45
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "antiguedad"
                dgcId.HeaderText = "Ant."
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.Width = 40
                dgcId.Format = "#0.00"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "dias_aguinaldo"
                dgcId.HeaderText = "D.Agui."
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 45
                dgcId.Format = "#0"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "dias_transcurridos"
                dgcId.HeaderText = "D.Tran."
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 45
                dgcId.Format = "#0"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "ausentismos"
                dgcId.HeaderText = "D.Aus."
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 45
                dgcId.Format = "#0"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "dias_trabajados"
                dgcId.HeaderText = "D.Vig."
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 40
                dgcId.Format = "#0"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "dias_aguinaldo_real"
                dgcId.HeaderText = "D.Calc."
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 65
                ' This format shows two to six decimals, for example 15 as 15.00 and 15.1234567 as
                ' 15.123457.
                dgcId.Format = "##0.00####"
                .GridColumnStyles.Add(dgcId)


                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "sueldo_diario"
                dgcId.HeaderText = "S.Diario"
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 50
                ' This format shows the value with thousands separators and two decimals, for
                ' example 1234.5 as 1,234.50.
                dgcId.Format = "##,##0.00"
                .GridColumnStyles.Add(dgcId)

                dgcId = New DataGridTextBoxColumn
                dgcId.MappingName = "aguinaldo"
                dgcId.HeaderText = "Aguinaldo"
                dgcId.Alignment = HorizontalAlignment.Right
                dgcId.NullText = "0"
                dgcId.Width = 65
                dgcId.Format = "##,##0.00"
                .GridColumnStyles.Add(dgcId)

                ' The style is read-only with no row headers, so the user can browse the rows but
                ' cannot edit them.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' The lookup lists dtAGUINALDO by name and key. A chosen row writes its trimmed key into
    ''' txtClave, and that raises TextChanged, so the grid filters to that key prefix. A cancelled
    ''' lookup returns Nothing and leaves the text as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim myRow As DataRow
        myRow = Funciones.ayudaF4x_(dtAGUINALDO, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If Not myRow Is Nothing Then
            txtClave.Text = Trim(CStr(myRow.Item("CLAVE_TRABAJADOR")))
        End If
    End Sub

    Private Sub SetAguinaldo_()
        Try
            ' Every setting is copied into the calculation object before CalculoDeAguinaldo runs,
            ' because that call reads them from the object and not from this form.
            With Me.mAGUINALDO
                .SP_Ausentismos = Me._sp_ausentismos
                .SP_RamasIMSS = Me._sp_ramasimss
                .SP_TipoTrabajador_kardex = Me._sp_tipotrabajador_kardex
                .SP_TipoTrabajador_aguinaldo = Me._sp_tipotrabajador_aguinaldo
                .SP_TipoNomina_aguinaldo = Me._sp_tiponomina
                .SP_Sucursales_aguinaldo = Me._sp_sucursales
                .CveEmpresa = Me._CveEmpresa.Trim
                .Ejercicio = Me._Ejercicio.Trim
                .AplicaCorte = Me._AplicaCorte.Trim

                Me.dtAGUINALDO = .CalculoDeAguinaldo()

            End With

            ' AllowNew is turned off so that the bound grid shows no blank row for adding records.
            ' If the calculation returned Nothing, this line throws, and the catch reports it.
            Me.dtAGUINALDO.DefaultView.AllowNew = False

            ' Binding and enabling Detail happen only when rows exist; with zero rows the grid
            ' stays unbound, and the filter, lookup and detail then have no data to work on.
            If Me.dtAGUINALDO.Rows.Count > 0 Then
                dgDatos.DataSource = Me.dtAGUINALDO
                Me.btnDetalle.Enabled = True
            End If

        Catch ex As Exception
            MessageBox.Show("SetAguinaldo_ : " & ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' The adjustment form gets only tipo de nómina, sucursales, ausentismos, ramas IMSS and the
    ''' company key, not the fiscal year, cutoff flag or worker-type settings. This grid is not
    ''' recalculated after it closes.
    ''' </summary>
    Private Sub btnAjuste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAjuste.Click
        Dim Frm As NA110010
        Try
            Me.Enabled = False

            Frm = New NA110010
            Frm.SP_TipoNomina_aguinaldo = Me._sp_tiponomina
            Frm.SP_Sucursales_aguinaldo = Me._sp_sucursales
            Frm.SP_Ausentismos = Me._sp_ausentismos
            Frm.SP_RamasIMSS = Me._sp_ramasimss
            Frm.CveEmpresa = Me._CveEmpresa.Trim
            Frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAjuste_Click : " & ex.Message())
        Finally
            Me.Enabled = True
            If Not Frm Is Nothing Then
                Frm.Dispose()
            End If
        End Try
    End Sub
End Class
End Namespace
