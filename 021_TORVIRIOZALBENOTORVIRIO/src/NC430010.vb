' Windows Forms screen for generating contracts in bulk. It lists contracts expiring within a date
' range for a given duration, lets the user change one row's duration, generates contracts for a
' chosen contract key, undoes generated contracts over the date range and prints a Crystal report
' of pending or historic rows. Catalogs load into form-level DataTables at startup.
' GetCatalogoVencimientos and GetCatalogoHistorico re-query both grids whenever the dates or the
' duration change, or after any write. The flags lCargado, lContinua and lEditar decide when the
' change and focus handlers act.
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Funciones

Public Class NC430010
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////////////
    '////////               NC430010 :   CONTRATOS MASIVOS
    '////////
    '////////                  05/04/2006
    '//////////////////////////////////////////////////////////////////////////////////////////////

#Region " Declaraciones "

    ''' <summary>
    ''' Rows returned by GetVencimientosContratos for the current dates and duration; bound to
    ''' dgContratos while it has at least one row.
    ''' </summary>
    Dim dtVENCIMIENTOS As DataTable
    ''' <summary>
    ''' Rows returned by GetHistoricoVencimientos for the current dates; bound to dgHistoricos while
    ''' it has at least one row.
    ''' </summary>
    Dim dtHISTORICO As DataTable
    Dim dtTRABAJADORES As DataTable
    Dim dtDOCUMENTOS As DataTable
    ''' <summary>
    ''' Contract catalog that txtDocumento is validated against, by CLAVE_CONTRATO, and that the F4
    ''' help lists.
    ''' </summary>
    Dim dtCONTRATOS As DataTable
    ''' <summary>
    ''' ID of the dgContratos row being edited; btnEditar_Click sets it and btnActualizar_Click
    ''' sends it with the new duration.
    ''' </summary>
    Dim nID As Integer
    '
    Dim lEditar As Boolean = False
    ''' <summary>
    ''' Stays False until the load sequence has set defaults and loaded catalogs, so the date and
    ''' duration handlers do not query while controls are being initialised.
    ''' </summary>
    Dim lCargado As Boolean = False
    ''' <summary>
    ''' Cleared while the F4 contract help is open so that the focus loss it causes does not
    ''' validate half-typed text in txtDocumento.
    ''' </summary>
    Dim lContinua As Boolean = True

#End Region

#Region " Controles "

    Private Sub NC430010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These assignments run before lCargado is True, so they change the pickers and the
        ' duration box without firing any queries.
        Me.dtpFechaInicial.Value = System.DateTime.Now
        Me.dtpFechaFinal.Value = System.DateTime.Now
        Me.txtDuracion.Text = "28"

        ' Sets txtEditarDuracion to "1" while lCargado is still False, so its TextChanged handler
        ' does nothing yet.
        Call LimpiaCampos_()

        Me.dgContratos.Height = 232
        Me.pnlCaptura.Visible = False

        Call SetTableStyle_()
        Call SetTableStyleHistorico_()
        Call SetCatalogosGenerales_()

        ' From here on, date and duration changes re-query the grids.
        lCargado = True

        ' Reloads both grids with the dates and duration now in place; SetCatalogosGenerales_ has
        ' already loaded them once.
        Call GetCatalogoVencimientos()
        Call GetCatalogoHistorico()

        '//// defaults
        Me.txtDocumento.Text = "02"
        ' Runs the LostFocus validation directly so the default key "02" is looked up and
        ' lblDocumento gets its description; if the catalog has no such key, the "does not exist"
        ' message appears and the box is cleared.
        Call txtDocumento_LostFocus(sender, e)

    End Sub

    Private Sub NC430010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        '/// imitar tabs con enters
        If e.KeyCode = Keys.Enter Then
            ' Form-level KeyDown turns Enter into Tab, so Enter moves focus to the next control.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both grids; each change of current cell is forced back to column 0 and
    ''' the whole row is selected.
    ''' </summary>
    Private Sub dgs_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged, dgHistoricos.CurrentCellChanged
        If sender Is dgContratos Then

            Call CurrentCellChanged(Me.dgContratos)
        ElseIf sender Is dgHistoricos Then

            Call CurrentCellChanged(Me.dgHistoricos)
        End If
    End Sub

    '//// Catalogo de documento
    Private Sub txtDocumento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDocumento.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Opening the help takes focus from txtDocumento; with lContinua False the resulting
            ' LostFocus skips validation, and the flag is restored once the help closes.
            lContinua = False

            Call ayudaContratos_()

            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Double-click opens the same contract help as F4, with the same guard around it.
    ''' </summary>
    Private Sub txtDocumento_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.DoubleClick
        lContinua = False

        Call ayudaContratos_()

        lContinua = True
    End Sub

    ''' <summary>
    ''' Validates the typed key against dtCONTRATOS when focus leaves the box, unless the help is
    ''' open.
    ''' </summary>
    Private Sub txtDocumento_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.LostFocus
        Try
            If lContinua Then
                sbpMensaje.Text = ""

                If txtDocumento.Text.Trim <> String.Empty Then
                    Dim RFCs() As DataRow
                    ' Single quotes are doubled so the key can sit inside the Select filter's
                    ' quoted literal; a key O'B becomes CLAVE_CONTRATO='O''B'.
                    RFCs = dtCONTRATOS.Select("CLAVE_CONTRATO='" & txtDocumento.Text.Trim.Replace("'", "''") & "'")

                    If RFCs.Length > 0 Then
                        ' Replaces the typed text with the catalog's trimmed key, so later steps
                        ' send exactly the catalog value.
                        txtDocumento.Text = Trim(RFCs(0)("CLAVE_CONTRATO"))
                        lblDocumento.Text = Trim(RFCs(0)("descripcion"))
                    Else
                        MessageBox.Show("Clave de contrato no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' An unknown key is cleared and focus returns to the box; an empty box is
                        ' accepted here and rejected later by ValidaCampos_.
                        txtDocumento.Text = ""
                        txtDocumento.Focus()
                    End If
                Else

                    ' An empty key only clears the description label.
                    lblDocumento.Text = ""
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtDocumento_LostFocus : " & ex.Message)
        End Try
    End Sub

    '//// Si cambian de fechas
    Private Sub dtps_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        ' Ignored until the load sequence finishes.
        If lCargado Then
            If sender Is dtpFechaInicial Then
                ' Keeps start ≤ end. Moving the start past the end drags the end along; that
                ' assignment fires this handler again, which finds the range consistent and
                ' re-queries, so the grids load twice for one such change.
                If Me.dtpFechaInicial.Value > Me.dtpFechaFinal.Value Then
                    Me.dtpFechaFinal.Value = Me.dtpFechaInicial.Value
                End If
            ElseIf sender Is dtpFechaFinal Then
                If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then
                    Me.dtpFechaInicial.Value = Me.dtpFechaFinal.Value
                End If
            End If

            ' Both lists depend on the date range, so both are re-queried.
            Call GetCatalogoVencimientos()
            Call GetCatalogoHistorico()
        End If
    End Sub

    '//// Si cambian duraciones
    Private Sub txts_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDuracion.TextChanged, txtEditarDuracion.TextChanged
        If lCargado Then
            If sender Is txtDuracion Then
                ' An empty duration becomes "1" so the CInt in GetCatalogoVencimientos has a
                ' value. The assignment re-enters this handler, which then re-queries, and
                ' SelectAll lets the next typed digit replace the 1.
                If Me.txtDuracion.Text = String.Empty Then
                    Me.txtDuracion.Text = "1"
                    Me.txtDuracion.SelectAll()
                End If

                Call GetCatalogoVencimientos()
            ElseIf sender Is txtEditarDuracion Then

                ' Acts only while a row is open for editing, so the "1" written by LimpiaCampos_
                ' is not applied to an empty start label.
                If lEditar Then
                    If Me.txtEditarDuracion.Text = String.Empty Then
                        Me.txtEditarDuracion.Text = "1"
                    End If

                    ' The start day counts as the first day: a start on the 1st with duration 28
                    ' ends on the 28th.
                    Me.lblFechaFinal.Text = CDate(Me.lblFechaInicial.Text.Trim).AddDays(CInt(Me.txtEditarDuracion.Text.Trim) - 1)
                End If
            End If
        End If
    End Sub

    '//// Datos numericos
    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDuracion.KeyPress, txtEditarDuracion.KeyPress
        ' The key code goes through NumerosCantidad, and a result of 0 marks the keystroke handled
        ' so it never reaches the box.
        Dim KeyAscci As Short = CShort(Asc(e.KeyChar))
        KeyAscci = NumerosCantidad(KeyAscci, CType(sender, TextBox).Text)
        If KeyAscci = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    '//// Cambio de pestañas
    Private Sub tcMasivos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcMasivos.SelectedIndexChanged
        ' Tab 0 shows the duration panel, because duration is only a filter for the pending list;
        ' tab 1 hides it, because the historic query takes only the dates.
        If Me.tcMasivos.SelectedIndex = 0 Then
            Me.pnlDuracion.Visible = True
        ElseIf Me.tcMasivos.SelectedIndex = 1 Then

            Me.pnlDuracion.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the edit panel for the current dgContratos row and locks the filters until
    ''' LimpiaCampos_ runs.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            ' Locking the filter duration and dates keeps the grid from reloading under an open edit,
            ' which would leave nID and the panel pointing at a row that is no longer current.
            ' LimpiaCampos_ unlocks them again.
            Me.txtDuracion.Enabled = False
            Me.dtpFechaInicial.Enabled = False
            Me.dtpFechaFinal.Enabled = False
            Me.btnSalir.Enabled = False
            lEditar = True

            ' The grid indexer follows the column order built in SetTableStyle_: 0 is the hidden
            ' ID, 5 fecha_inicio, 6 duracion and 7 fecha_final.
            nID = Me.dgContratos(Me.dgContratos.CurrentRowIndex, 0)
            Dim duracion As Integer
            Dim FechaFinal As Date
            Dim FechaInicio As Date = CDate(Me.dgContratos(Me.dgContratos.CurrentRowIndex, 5))
            duracion = CInt(Me.dgContratos(Me.dgContratos.CurrentRowIndex, 6))
            FechaFinal = CDate(Me.dgContratos(Me.dgContratos.CurrentRowIndex, 7))

            Me.pnlCaptura.Visible = True
            Me.pnlCaptura.BringToFront()

            ' The start label must be filled before the next line: setting the duration fires
            ' TextChanged with lEditar True, which parses this label to compute an end date.
            Me.lblFechaInicial.Text = Format(FechaInicio, "dd/MM/yyyy")
            Me.txtEditarDuracion.Text = duracion
            ' Overwrites the end date computed by that TextChanged with the stored one, so the
            ' panel opens showing the saved values.
            Me.lblFechaFinal.Text = Format(FechaFinal, "dd/MM/yyyy")
            Me.txtEditarDuracion.Focus()

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
            ' A failure while opening the panel unlocks the filters and clears edit mode, so the
            ' form is not left half in edit mode.
            Call LimpiaCampos_()
        End Try

    End Sub

    '//// Generar Contratos
    Private Sub btnContratos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContratos.Click
        Try
            ' Generation needs a contract key; the document type comes from lblClaveTipoDoc,
            ' filled from the document-type catalog at load.
            If ValidaCampos_() Then
                If System.Windows.Forms.MessageBox.Show("¿Desea Generar los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    ' The form stays disabled while contracts are generated and the report is
                    ' shown; Finally re-enables it on every path, including an exception.
                    Me.Enabled = False

                    Call CLS_CONTRATOS.InsertContratosMasivos(Me.txtDocumento.Text.Trim, Me.lblClaveTipoDoc.Text.Trim)

                    System.Windows.Forms.MessageBox.Show("Los Contratos se han generado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Dim visor As CR_VISOR
                    Dim reporte As Contratos_Masivos = New Contratos_Masivos
                    visor = New CR_VISOR

                    visor.ReporteLogon(reporte)

                    ' @historico False with the current date range gives the report of pending
                    ' rows; btnReporte_Click passes True for the historic list.
                    CType(reporte, ReportDocument).SetParameterValue("@historico", False)
                    CType(reporte, ReportDocument).SetParameterValue("@fecha_inicial", Me.dtpFechaInicial.Value)
                    CType(reporte, ReportDocument).SetParameterValue("@fecha_final", Me.dtpFechaFinal.Value)

                    visor.crvVisor.ReportSource = reporte

                    ' ShowDialog blocks until the viewer closes; only then are the viewer and the
                    ' report document disposed.
                    visor.ShowDialog()
                    visor.Dispose()
                    reporte.Close()
                    reporte.Dispose()

                    ' Generation changes both the pending and the historic rows, so both grids are
                    ' re-queried.
                    Call GetCatalogoVencimientos()
                    Call GetCatalogoHistorico()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnContratos_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    '//// Actualizar la duracion de cierta fila
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        Try
            ' Reads the duration and the end date that TextChanged derived in the panel.
            Dim duracion As Integer = CInt(Me.txtEditarDuracion.Text.Trim)
            Dim fechaFinal As Date = CDate(Me.lblFechaFinal.Text.Trim)

            ' Saves the change for the row whose ID was captured when editing began.
            Call CLS_CONTRATOS.ActualizaDuracionVencimientos(nID, duracion, fechaFinal)

            ' Updates the two visible cells in place instead of re-querying, so the current row
            ' and its position stay as they were.
            Me.dgContratos(Me.dgContratos.CurrentRowIndex, 6) = duracion
            Me.dgContratos(Me.dgContratos.CurrentRowIndex, 7) = Format(fechaFinal, "dd/MM/yyyy")

            Me.pnlCaptura.SendToBack()
            Me.pnlCaptura.Visible = False
            Me.dgContratos.Focus()

            ' Leaves edit mode and unlocks the duration and date filters.
            Call LimpiaCampos_()
            Me.btnContratos.Focus()
        Catch ex As Exception
            MessageBox.Show("btnActualizar_Click : " & ex.Message)
        End Try
    End Sub

    '//// Cancela 
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Closes the panel without saving anything; the grid keeps its original values.
        Me.pnlCaptura.SendToBack()
        Me.pnlCaptura.Visible = False
        Me.dgContratos.Focus()

        Call LimpiaCampos_()

        Me.btnContratos.Focus()
    End Sub

    '//// Desacumular Contratos
    Private Sub btnDesacumular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click
        Try
            If MessageBox.Show("¿Desea Desacumular los Contratos Masivos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                ' Removal covers the whole selected date range and does not depend on the duration
                ' filter.
                Call CLS_CONTRATOS.DeleteMasivos(Me.dtpFechaInicial.Value, Me.dtpFechaFinal.Value)

                MessageBox.Show("Los Contratos se han desacumulado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Call GetCatalogoVencimientos()
                Call GetCatalogoHistorico()
            End If
        Catch ex As Exception
            MessageBox.Show("btnDesacumular_Click : " & ex.Message)
        End Try
    End Sub

    '//// Reporte de contratos
    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Try
            Me.Enabled = False

            Dim visor As CR_VISOR
            Dim reporte As Contratos_Masivos = New Contratos_Masivos
            visor = New CR_VISOR

            visor.ReporteLogon(reporte)

            CType(reporte, ReportDocument).SetParameterValue("@historico", True)
            CType(reporte, ReportDocument).SetParameterValue("@fecha_inicial", Me.dtpFechaInicial.Value)
            CType(reporte, ReportDocument).SetParameterValue("@fecha_final", Me.dtpFechaFinal.Value)

            visor.crvVisor.ReportSource = reporte

            visor.ShowDialog()
            visor.Dispose()
            reporte.Close()
            reporte.Dispose()

        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    '//// Salida
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

#End Region '//// Controles

#Region " Procedimientos "

    '//// Obtener los catalogos generales
    Private Sub SetCatalogosGenerales_()
        ' Catalogs are read once per form load; contract and document-type lookups use these
        ' tables afterwards.
        dtTRABAJADORES = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresActivos
        dtCONTRATOS = CLS_CONTRATOS.GetCatalogoDeContratos
        dtDOCUMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTipoDocumentos
        ' The document type used in generation comes from the second row (index 1) of the
        ' document-type catalog.
        Me.lblClaveTipoDoc.Text = dtDOCUMENTOS.Rows(1)("CLAVE_TIPO").trim
        Me.lblTipoDoc.Text = dtDOCUMENTOS.Rows(1)("descripcion").trim

        Call GetCatalogoVencimientos()
        Call GetCatalogoHistorico()

    End Sub

    '//// Vencimientos
    Public Sub GetCatalogoVencimientos()
        ' The duration text holds digits only, because of KeyPress filtering and the empty-to-"1"
        ' rule in TextChanged.
        dtVENCIMIENTOS = CLS_CONTRATOS.GetVencimientosContratos(Me.dtpFechaInicial.Value, Me.dtpFechaFinal.Value, CInt(Me.txtDuracion.Text.Trim))

        ' Edit and generate are enabled only while there are rows, so btnEditar_Click always has a
        ' current row to read. With no rows the grid is unbound and both buttons are disabled.
        If dtVENCIMIENTOS.DefaultView.Count > 0 Then
            Me.dgContratos.DataSource = dtVENCIMIENTOS
            Me.btnEditar.Enabled = True
            Me.btnContratos.Enabled = True
            Me.dgContratos.Select(0)
        Else
            Me.btnEditar.Enabled = False
            Me.btnContratos.Enabled = False
            Me.dgContratos.DataSource = Nothing
        End If
    End Sub

    '//// Historicos
    Public Sub GetCatalogoHistorico()
        ' Undo and report buttons follow the historic list in the same way: enabled with rows,
        ' disabled and unbound without.
        dtHISTORICO = CLS_CONTRATOS.GetHistoricoVencimientos(Me.dtpFechaInicial.Value, Me.dtpFechaFinal.Value)

        If dtHISTORICO.DefaultView.Count > 0 Then
            Me.dgHistoricos.DataSource = dtHISTORICO
            Me.btnDesacumular.Enabled = True
            Me.btnReporte.Enabled = True
            Me.dgHistoricos.Select(0)
        Else
            Me.btnDesacumular.Enabled = False
            Me.btnReporte.Enabled = False
            Me.dgHistoricos.DataSource = Nothing
        End If
    End Sub

    '//// Estilo de tabla de contratos
    '//// PRIVATE: SetTableStyle_()
    Private Sub SetTableStyle_()
        ' Column styles for dgContratos, in the same order as the indexes used by btnEditar_Click
        ' and btnActualizar_Click.
        Dim TextCol As DataGridTextBoxColumn
        Dim BoolCol As DataGridBoolColumn

        Try
            With tsContratos
                'CS_ID	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "ID"
                TextCol.HeaderText = "Id"
                TextCol.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID while keeping it at column index 0, where btnEditar_Click
                ' reads it.
                TextCol.Width = 0
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'CLAVE_TRABAJADOR	CS_CLAVE_TRABAJADOR	varchar(8)	9
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CLAVE_TRABAJADOR"
                TextCol.HeaderText = "Clave"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 70
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'nombre_completo	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "nombre_completo"
                TextCol.HeaderText = "Nombre"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 253
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'fecha_alta	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_alta"
                TextCol.HeaderText = "Alta/Reing."
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                'fecha_vencimiento	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_vencimiento"
                TextCol.HeaderText = "Vencimiento"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                'fecha_inicio	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_inicio"
                TextCol.HeaderText = "F. Inicio"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                'duracion	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "duracion"
                TextCol.HeaderText = "Duracion"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'fecha_final	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_final"
                TextCol.HeaderText = "F. Final"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                ' The grid is read-only; durations change only through the edit panel.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    '//// Estilo de tabla de historicos
    '//// PRIVATE: SetTableStyleHistorico_()
    Private Sub SetTableStyleHistorico_()
        ' Same column layout for the historic grid, so both grids show the same fields.
        Dim TextCol As DataGridTextBoxColumn
        Dim BoolCol As DataGridBoolColumn

        Try
            With tsHistorico
                'CS_ID	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "ID"
                TextCol.HeaderText = "Id"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 0
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'CLAVE_TRABAJADOR	CS_CLAVE_TRABAJADOR	varchar(8)	9
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CLAVE_TRABAJADOR"
                TextCol.HeaderText = "Clave"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 70
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'nombre_completo	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "nombre_completo"
                TextCol.HeaderText = "Nombre"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 253
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'fecha_alta	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_alta"
                TextCol.HeaderText = "Alta/Reing."
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                'fecha_vencimiento	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_vencimiento"
                TextCol.HeaderText = "Vencimiento"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                'fecha_inicio	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_inicio"
                TextCol.HeaderText = "F. Inicio"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                'duracion	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "duracion"
                TextCol.HeaderText = "Duracion"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                'fecha_final	
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_final"
                TextCol.HeaderText = "F. Final"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// CurrentCellChanged. 
    '////
    '//// Parámetros		: Datagrid
    '////
    '//// Funcionamiento	: Posiciona el cursor sobre la fila deseada.
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// PRIVATE: CurrentCellChanged()
    Private Sub CurrentCellChanged(ByVal dg As DataGrid)
        ' DataGridCell is a structure, so the With block fills a default value without creating an
        ' object.
        Dim myDataGridCell As DataGridCell

        With myDataGridCell
            .RowNumber = dg.CurrentRowIndex
            .ColumnNumber = 0
        End With
        ' Moving the current cell to column 0 and selecting its row highlights the whole row
        ' instead of a single cell.
        dg.CurrentCell = myDataGridCell
        dg.Select(myDataGridCell.RowNumber)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// ayudaContratos_. 
    '////
    '//// Parámetros		:  Ninguno
    '////
    '//// Funcionamiento	: Activa la ayuda de los contratos disponibles
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// PRIVATE: ayudaContratos_()
    Private Sub ayudaContratos_()
        ' The help searches dtCONTRATOS by description and key, starting from the typed text. When
        ' it returns Nothing, the key and the label keep their current values.
        Dim myRow As DataRow
        myRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtCONTRATOS, txtDocumento.Text.Trim, "Catálogo de Contratos", _
                                   "descripcion", "Descripcion", "CLAVE_CONTRATO", "Clave", "", "", "", "")
        If Not myRow Is Nothing Then
            txtDocumento.Text = Trim(myRow("CLAVE_CONTRATO"))
            lblDocumento.Text = Trim(myRow("Descripcion"))
        End If
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// LimpiaCampos_. 
    '////
    '//// Parámetros		:  Ninguno
    '////
    '//// Funcionamiento	: Vacia los campos de edicion de Movimientos
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// PRIVATE: LimpiaCampos_()
    Private Sub LimpiaCampos_()
        ' lEditar is cleared before the duration box is reset, so the TextChanged fired by the "1"
        ' does not compute an end date from the emptied start label.
        lEditar = False
        Me.lblFechaInicial.Text = ""
        Me.txtEditarDuracion.Text = "1"
        Me.lblFechaFinal.Text = ""
        ' Unlocks the filters that btnEditar_Click disabled.
        Me.txtDuracion.Enabled = True
        Me.dtpFechaInicial.Enabled = True
        Me.dtpFechaFinal.Enabled = True
        Me.btnSalir.Enabled = True
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// NumerosCantidad. 
    '////
    '//// Parámetros		: keyAscii, texto actual de la caja
    '////
    '//// Funcionamiento	: Valida que en el textbox solo se deje capturar Números
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// PUBLIC :  NumerosCantidad()
    Public Function NumerosCantidad(ByVal Keyascii As Short, ByVal texto As String) As Short

        ' Key code 8 is backspace, which is always let through so digits can be erased.
        If Keyascii = 8 Then
            NumerosCantidad = Keyascii
        Else
            ' InStr returns 0 when the character is not a digit. For example 'a' gives 0 and is
            ' rejected, while '5' is found and its code is returned unchanged.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosCantidad = 0
            Else
                NumerosCantidad = Keyascii
            End If
        End If
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// ValidaCampos_
    '////
    '//// Parámetros	:   Ninguno
    '////
    '//// Funcionamiento	:   Validacion de los campos de edicion
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//// PUBLIC : ValidaCampos_()
    Public Function ValidaCampos_() As Boolean
        '//// Validar el documento
        If Me.txtDocumento.Text = String.Empty Then
            ' The sole check before generation is a non-empty contract key; LostFocus has already
            ' verified that a typed key exists in the catalog.
            MessageBox.Show("Debe capturar el Documento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtDocumento.Focus()
            Return False
        End If

        '//// Todo va a estar bien si llegamos a esta linea
        Return True
    End Function

#End Region

End Class
