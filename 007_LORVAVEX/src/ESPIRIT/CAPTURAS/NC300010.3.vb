' Shows, for one worker, the yearly, two-month and monthly accumulated amounts for the year typed
' in txtAnio, in three read-only grids, plus the worker's company, branch, department and position
' with their catalog names. Load builds the grid column styles, the catalogs, the worker object
' and the input events, and puts focus on the key box. Leaving the key box starts the main chain:
' the key is checked in dtTRABAJADORES, mTRABAJADOR loads the basic record, the labels and photo
' are filled, and ConsultaAcumulados runs the three queries, fills the catalog names and enables
' printing, exporting and the permission-based panels. The lContinua flag is shared between the
' lookup handlers and LostFocus, so a lookup call does not trigger a load partway through.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order matters here: the column styles are added before any grid gets data, and the catalogs
    ''' and filters are set before a key can be typed. mTRABAJADOR is created before focus reaches
    ''' the key box, because LostFocus uses it. Print and export stay disabled, and Label38 stays
    ''' hidden, until ConsultaAcumulados and the monthly query change them.
    ''' </summary>
    Private Sub NC300010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lsFecha As String = My.Application.Info.Copyright.ToString.Trim
        ' The version shown in the status bar is fixed in code, so it does not follow the
        ' assembly's own version information.
        Dim lsProductVersion As String = "20.1.9.1232"

        sbpMensaje.Text = lsProductVersion.Trim

        Call ValidaEsNorberia()
        Call SetTableStyleAnual_()
        Call SetTableStyleBimestral_()
        Call SetTableStyleMensual_()
        Label38.Visible = False
        btnImprimir.Enabled = False
        btnExportar.Enabled = False

        Call SetCatalogosGenerales()
        Call GetCatalogoConceptos_()

        mTRABAJADOR = New CLS_TRABAJADOR
        mGENERAL = New CLS_GENERAL
        ' The year defaults to the current year. The queries read it through Val, so text such as
        ' "2024x" gives 2024 and text with no digits gives 0.
        txtAnio.Text = Date.Now.Year.ToString
        picEstatusInactivo.Visible = False

        Call SetValidDataEntryEvents()

        lContinua2 = True

        txtClave.Focus()

    End Sub

    ''' <summary>
    ''' Enter moves focus forward as Tab does. When focus leaves txtClave, its LostFocus handler
    ''' runs and loads the worker, so Enter after typing a key is enough to show the data.
    ''' </summary>
    Private Sub NC300010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it and releases its controls.
        Dispose(True)
    End Sub


#Region "Controles"

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus

    End Sub

    ''' <summary>
    ''' While lContinua is False, the LostFocus handler does nothing, so a LostFocus raised during
    ''' the lookup call does not load a half-chosen key. The load happens later, when focus actually
    ''' leaves the box with the picked key.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Call ayudaTrabajadoresByNombre_()

            lContinua = True

        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        Call ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Runs only while lContinua is True. An empty key returns at once and leaves the labels and
    ''' grids showing the previous worker.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            Dim lsCadenaConexion As String
            Dim loRow As DataRow
            Dim arrRows() As DataRow

            Dim lsNombre As String
            Dim lsPaterno As String
            Dim lsMaterno As String

            If lContinua Then
                staBar.Panels(1).Text = ""

                If txtClave.Text.Trim <> String.Empty Then
                    ' The key must match a row in dtTRABAJADORES exactly after trimming. Only then
                    ' is the basic record loaded through mTRABAJADOR, so an unknown key never
                    ' reaches the accumulated-amount queries.
                    arrRows = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'")
                    If arrRows.Length > 0 Then
                        With mTRABAJADOR
                            ' Clave must be set before LoadKardexBasico and before
                            ' ConsultaAcumulados, because all the later reads take the worker from
                            ' this object.
                            .Clave = txtClave.Text.Trim
                            .LoadKardexBasico()
                            lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                            lblClaveCompania.Text = .ClaveCompania.Trim
                            lblClaveSucursal.Text = .ClaveSucursal.Trim
                            lblClaveDepto.Text = .ClaveDepartamento.Trim
                            lblClavePuesto.Text = .ClavePuesto.Trim

                            ' A FechaAlta equal to Date.MinValue means no hire date was recorded.
                            ' In that case the hire label shows the entry date and the entry label
                            ' is blank. Otherwise the hire label shows FechaAlta and the entry
                            ' label shows the entry date. IIf evaluates both branches before it
                            ' chooses one.
                            lblFechaAlta.Text = IIf(.FechaAlta = Date.MinValue, .FechaIngreso.ToShortDateString, .FechaAlta)
                            lblFechaIngreso.Text = IIf(.FechaAlta = Date.MinValue, "", .FechaIngreso.ToShortDateString)
                            ' The inactive picture is shown only for a worker whose Activo is
                            ' False, and it is hidden again when an active worker is loaded.
                            picEstatusInactivo.Visible = Not .Activo

                            picFoto.Image = .GetFotografia()
                            Call ConsultaAcumulados()
                        End With
                    Else
                        ' When the key does not exist, the warning is shown and focus goes back to
                        ' the key box, so the user stays there until a valid key is entered.
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClave.Enabled = True
                        txtClave.Focus()
                    End If


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The three queries take the worker from mTRABAJADOR, not from the ClaveTrabajador argument,
    ''' so this must run after the LostFocus handler has set Clave. cmbOperacion's index is passed
    ''' on as the operation, so the grids depend on that combo as well as on the year and
    ''' FiltroEmpresa.
    ''' </summary>
    Private Sub ConsultaAcumulados()
        If txtClave.Text.Trim <> String.Empty Then
            Call GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)
            Call GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)
            Call GetAcumuladosMensual_(txtClave.Text, cmbOperacion.SelectedIndex)
            ' The catalog names are looked up from the code labels that the LostFocus handler has
            ' just filled.
            Call SetDescripcionesFromCatalgoos()

            ' The buttons are enabled even if a query failed, because each query catches and shows
            ' its own error and does not stop this sequence.
            btnImprimir.Enabled = True
            btnExportar.Enabled = True
            Call SetPermisivos()
        End If
    End Sub

#End Region


#Region "Grid Anual "
    ''' <summary>
    ''' All three grids share this handler. Whenever the current cell changes, it is moved back to
    ''' column 0 of the same row, so selection works by row. For example, clicking row 3, column 5
    ''' leaves the current cell at row 3, column 0.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgAnual.CurrentCellChanged, dgBimestral.CurrentCellChanged, dgMensual.CurrentCellChanged
        Dim dg As DataGrid = CType(sender, DataGrid)
        Dim newCell As New DataGridCell
        newCell = New DataGridCell
        newCell.RowNumber = dg.CurrentRowIndex
        newCell.ColumnNumber = 0
        dg.CurrentCell = newCell
    End Sub

#End Region


    ''' <summary>
    ''' Only the companies returned for the logged-in user's login are offered, and the first one is
    ''' selected. When the catalog comes back as Nothing or empty, HabilitaDesa(False) is called
    ''' instead and FiltroPorEmpresa is not applied.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)

        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            Call HabilitaDesa(True)
            Call FiltroPorEmpresa()

        Else
            Call HabilitaDesa(False)
        End If

    End Sub

#Region "Acumulados"

    Private Sub GetAcumuladosAnuales_(ByVal ClaveTrabajador As String, ByVal Operacion As Integer)
        Try
            ' dtANUAL must already hold a table here, because Clear is called on it before the
            ' variable is replaced with the table returned for the year, FiltroEmpresa and
            ' operation.
            dtANUAL.Clear()

            ' Val returns a Double, which is converted back to text for Integer.Parse. A year
            ' typed as "20.5" becomes "20.5", which Integer.Parse rejects, so the Catch shows the
            ' error and the grid keeps its previous binding.
            dtANUAL = mTRABAJADOR.GetAcumuladosAnualesPorEmpresa(Integer.Parse(Val(txtAnio.Text)), FiltroEmpresa.Trim, Operacion)

            ' Turning off AllowNew keeps the grid from showing an empty new-row line at the
            ' bottom.
            dtANUAL.DefaultView.AllowNew = False

            dgAnual.DataSource = dtANUAL

        Catch ex As Exception
            MessageBox.Show("GetAcumuladosAnuales_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetAcumuladosBimestrales_(ByVal ClaveTrabajador As String, ByVal Operacion As Integer)
        Try

            dtBIMESTRAL.Clear()

            ' Uses the same year parsing as the yearly query, so a bad year fails all three
            ' queries the same way.
            dtBIMESTRAL = mTRABAJADOR.GetAcumuladosBimestralesPorEmpresa(Integer.Parse(Val(txtAnio.Text)), FiltroEmpresa.Trim, Operacion)
            dtBIMESTRAL.DefaultView.AllowNew = False

            dgBimestral.DataSource = dtBIMESTRAL


        Catch ex As Exception
            MessageBox.Show("GetAcumuladosBimestrales_ : " & ex.Message)
        End Try

    End Sub

    Private Sub GetAcumuladosMensual_(ByVal ClaveTrabajador As String, ByVal Operacion As Integer)
        Try
            Dim TieneDiferencia As String

            dtMENSUAL.Clear()

            ' Uses the same year, company filter and operation as the other two grids, so the
            ' three views always describe the same selection.
            dtMENSUAL = mTRABAJADOR.GetAcumuladosMensualesPorEmpresa(Integer.Parse(Val(txtAnio.Text)), FiltroEmpresa.Trim, Operacion)

            dtMENSUAL.DefaultView.AllowNew = False
            dgMensual.DataSource = dtMENSUAL

            ' Only the first row's existe_dif is read. "SI" shows Label38, and any other value
            ' hides it. No rows, or a table of Nothing, is treated as "NO".
            If dtMENSUAL IsNot Nothing AndAlso dtMENSUAL.Rows.Count > 0 Then
                TieneDiferencia = dtMENSUAL.Rows(0)("existe_dif")
            Else
                TieneDiferencia = "NO"
            End If
            Label38.Visible = IIf(TieneDiferencia = "SI", True, False)

        Catch ex As Exception
            MessageBox.Show("GetAcumuladosMensual_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Ayudas"

    ''' <summary>
    ''' Opens the lookup already filtered by the text in the key box. When a row is picked, it fills
    ''' the key and writes the name first-name first, whereas the LostFocus handler writes it
    ''' surname first.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim lsCadenaConexion As String
        Dim loDatos As DataTable
        Try
            Dim Row As DataRow
            Dim lsNombre As String
            Dim lsPaterno As String
            Dim lsMaterno As String

            Row = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Ayuda de trabajadores", "CLAVE_TRABAJADOR", "Clave", "NOMBRE", "Nombre", "PATERNO", "Apellido", "", "")
            If Row IsNot Nothing Then

                txtClave.Text = Row.Item("CLAVE_TRABAJADOR")
                lsNombre = IIf(Not IsDBNull(Row("nombre")), Trim(Row("nombre")), "")
                lsPaterno = IIf(Not IsDBNull(Row("paterno")), Trim(Row("paterno")), "")
                lsMaterno = IIf(Not IsDBNull(Row("materno")), Trim(Row("materno")), "")

                lblNombre.Text = lsNombre & " " & lsPaterno & " " & lsMaterno

            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The columns are appended to the grid's first existing TableStyle, so the grid must already
    ''' have one, and this must run only once, as Load does. The widths add up to 875: 80 + 345 + 5
    ''' × 90.
    ''' </summary>
    Private Sub SetTableStyleAnual_()

        Dim ltcColumna As New DataGridTextBoxColumn

        Try

            Dim ltsGrid As DataGridTableStyle = dgAnual.TableStyles(0)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "CLAVE_CONCEPTO"
            ltcColumna.HeaderText = "Clave"
            ltcColumna.Alignment = HorizontalAlignment.Left
            ltcColumna.Width = 80
            ltcColumna.NullText = ""
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "descripcion"
            ltcColumna.HeaderText = "Concepto"
            ltcColumna.Alignment = HorizontalAlignment.Left
            ltcColumna.Width = 345
            ltcColumna.NullText = ""
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "anual"
            ltcColumna.HeaderText = "Anual"
            ' With the "##,##0.00" format, 1234.5 is shown as "1,234.50". A null amount is shown
            ' as "0" through NullText.
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 90
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "aguinaldo"
            ltcColumna.HeaderText = "Aguinaldo"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 90
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "ptu"
            ltcColumna.HeaderText = "PTU"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 90
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "finiquito"
            ltcColumna.HeaderText = "Finiquito"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 90
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "fondoahorro"
            ltcColumna.HeaderText = "Fondo Ahorro"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 90
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ' The style is read-only and has no row headers, which matches the row-wise selection
            ' forced in the CurrentCellChanged handler.
            ltsGrid.ReadOnly = True
            ltsGrid.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Has the same structure as the yearly style: two text columns, then six two-month amount
    ''' columns of width 80. The total width is 80 + 315 + 6 × 80 = 875, the same as the yearly
    ''' grid.
    ''' </summary>
    Private Sub SetTableStyleBimestral_()

        Dim ltcColumna As New DataGridTextBoxColumn

        Try

            Dim ltsGrid As DataGridTableStyle = dgBimestral.TableStyles(0)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "CLAVE_CONCEPTO"
            ltcColumna.HeaderText = "Clave"
            ltcColumna.Alignment = HorizontalAlignment.Left
            ltcColumna.Width = 80
            ltcColumna.NullText = ""
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "descripcion"
            ltcColumna.HeaderText = "Concepto"
            ltcColumna.Alignment = HorizontalAlignment.Left
            ltcColumna.Width = 315
            ltcColumna.NullText = ""
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "bimestre_1"
            ltcColumna.HeaderText = "Bimestre 1"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "bimestre_2"
            ltcColumna.HeaderText = "Bimestre 2"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "bimestre_3"
            ltcColumna.HeaderText = "Bimestre 3"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "bimestre_4"
            ltcColumna.HeaderText = "Bimestre 4"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "bimestre_5"
            ltcColumna.HeaderText = "Bimestre 5"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "bimestre_6"
            ltcColumna.HeaderText = "Bimestre 6"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltsGrid.ReadOnly = True
            ltsGrid.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Has two text columns, then twelve monthly amount columns of width 80, for a total width of
    ''' 80 + 300 + 12 × 80 = 1340. Each MappingName must match a column name in the table returned
    ''' by the monthly query.
    ''' </summary>
    Private Sub SetTableStyleMensual_()

        Dim ltcColumna As New DataGridTextBoxColumn

        Try

            Dim ltsGrid As DataGridTableStyle = dgMensual.TableStyles(0)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "CLAVE_CONCEPTO"
            ltcColumna.HeaderText = "Clave"
            ltcColumna.Alignment = HorizontalAlignment.Left
            ltcColumna.Width = 80
            ltcColumna.NullText = ""
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "descripcion"
            ltcColumna.HeaderText = "Concepto"
            ltcColumna.Alignment = HorizontalAlignment.Left
            ltcColumna.Width = 300
            ltcColumna.NullText = ""
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "enero"
            ltcColumna.HeaderText = "Enero"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "Febrero"
            ltcColumna.HeaderText = "Febrero"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "marzo"
            ltcColumna.HeaderText = "Marzo"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "abril"
            ltcColumna.HeaderText = "Abril"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "mayo"
            ltcColumna.HeaderText = "Mayo"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "junio"
            ltcColumna.HeaderText = "Junio"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)


            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "julio"
            ltcColumna.HeaderText = "Julio"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "agosto"
            ltcColumna.HeaderText = "Agosto"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "septiembre"
            ltcColumna.HeaderText = "Septiembre"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "octubre"
            ltcColumna.HeaderText = "Octubre"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "noviembre"
            ltcColumna.HeaderText = "Noviembre"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltcColumna = New DataGridTextBoxColumn
            ltcColumna.MappingName = "diciembre"
            ltcColumna.HeaderText = "Diciembre"
            ltcColumna.Format = "##,##0.00"
            ltcColumna.Alignment = HorizontalAlignment.Right
            ltcColumna.Width = 80
            ltcColumna.NullText = "0"
            ltsGrid.GridColumnStyles.Add(ltcColumna)

            ltsGrid.ReadOnly = True
            ltsGrid.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Turns the four codes in the labels into names using the catalog tables. A code with no match
    ''' leaves its name label empty, and every name label is rewritten each time, so names from the
    ''' previous worker never remain.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim loDatos As DataTable
        Dim Row() As DataRow

        Dim lsDescCia As String
        Dim lsDescSucursal As String = ""
        Dim lsDescDepto As String = ""
        Dim lsDescPuesto As String = ""

        Try

            Row = dtCOMPANIAS.Select("CLAVE_COMPANIA='" & lblClaveCompania.Text.Trim & "'")
            If Row.Length > 0 Then lsDescCia = Row(0).Item("nombre_compania")

            Row = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lblClaveSucursal.Text.Trim & "'")
            If Row.Length > 0 Then lsDescSucursal = Row(0).Item("nombre_sucursal")

            Row = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
            If Row.Length > 0 Then lsDescDepto = Row(0).Item("nombre_depto")

            ' The position lookup matches both the position code and the department code, because
            ' a position is found within its department.
            Row = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "' and clave_depto = '" & lblClaveDepto.Text.Trim & "'")
            If Row.Length > 0 Then lsDescPuesto = Row(0).Item("nombre_puesto")

            lblDescCompania.Text = lsDescCia
            lblDescSucursal.Text = lsDescSucursal
            lblDescDepto.Text = lsDescDepto
            lblDescPuesto.Text = lsDescPuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the worker catalog with no starting filter, showing given name, father's surname and
    ''' mother's surname. When a row is picked, it fills the key and the full name.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre2_()
        Try
            Dim Row As DataRow
            Row = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")
            If Row IsNot Nothing Then
                txtClave.Text = Trim(Row.Item("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(Row.Item("nombre_completo"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Shows the full name and key, and fills only the key box. The worker's data loads later, when
    ''' the key box loses focus while lContinua is True again.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim Row As DataRow
            Row = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Row IsNot Nothing Then
                txtClave.Text = Trim(Row.Item("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try

    End Sub
#End Region

#Region " Permisivos "
    ''' <summary>
    ''' The six button panels are enabled only for a user with the COLABORADORES_EVALUACIONES
    ''' permission. Nothing here disables them, so once enabled they stay enabled for later workers
    ''' looked up in the same form.
    ''' </summary>
    Private Sub SetPermisivos()
        Try

            With gUSUARIO
                If .Permiso(PERMISOS.COLABORADORES_EVALUACIONES) Then
                    pnlBotones1.Enabled = True
                    pnlBotones2.Enabled = True
                    pnlbotonesB1.Enabled = True
                    pnlbotonesB2.Enabled = True
                    pnlbotonesM1.Enabled = True
                    pnlbotonesM2.Enabled = True
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("SetPermisivos : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
