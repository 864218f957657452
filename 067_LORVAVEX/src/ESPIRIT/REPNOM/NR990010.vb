' Lets the user choose a company, payroll type, fiscal year, closed period, branches and filters,
' then build a list of workers to process and open the NR99A011 dialog for them. On load,
' SetCatalogosGenerales_ fills the fixed catalogs, and FiltraPorEmpresa then loads everything that
' depends on the company, in this order: years, branches, payroll types, periods, the calculation
' check and the workers. FiltraTrabajadores queries the workers and splits them into two grids, an
' empty "available" grid (dtgTrab1) and a full "selected" grid (dtgTrab2). The move buttons shift
' rows between them, and ValidaBotones keeps the buttons and the counter in step. The change
' handlers run only once lContinua has been set, so the cascade does not fire while the form is
' still being filled.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPNOM
Public Class NR990010

    Dim da As DataHelper
    Dim row As DataRow
    ''' <summary>
    ''' Records whether the last F4 worker help was closed without picking a row.
    ''' </summary>
    Dim lCancelar As Boolean = False
    Dim dt As DataTable
    ''' <summary>
    ''' Closed, stamped periods for the current company, payroll type and year. It is rebuilt by
    ''' FiltraPeriodos each time one of those changes.
    ''' </summary>
    Dim dtPERIODOS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTRABAJADORES As DataTable
    Dim dtEJERCICIOS As DataTable
    Dim dtREGIMENCONTRATA As DataTable
    Dim CadenaFiltroOriginal As String
    Dim CadenaFiltro As String
    Dim CadenaFiltro2 As String
    Dim NominaCan As String
    Dim _tipreporte As String
    ''' <summary>
    ''' Key of the company selected in cmbEmpresa. Every catalog and query below is scoped by it, so
    ''' it must be set before FiltraPeriodos, ValidaCalculo or FiltraTrabajadores runs.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Gate for the change handlers. It becomes True only after a non-empty company list has been
    ''' bound and the first full load is done. It stays False if the user has no companies, which
    ''' leaves all cascading reloads inert.
    ''' </summary>
    Dim lContinua As Boolean = False
    Public cmbOpcionSeleccionada As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub NR990010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Sets the default control state, styles both grids and binds the contract-regime catalog. It
    ''' then binds the companies the logged-in user may see. With at least one company, the controls
    ''' are enabled, the dependent data is loaded and lContinua is opened. With none, the controls
    ''' are disabled and lContinua stays False.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        Try
            cmbRecibos.SelectedIndex = 0
            cmbVersion.SelectedIndex = 1
            dtpFechaIni.Value = Now.Date
            dtpFechaFin.Value = Now.Date
            cmbSegmento.SelectedIndex = 0
            ' The move and accept buttons start disabled. ValidaBotones enables them later, once
            ' worker tables exist.
            btnCargaTodos.Enabled = False
            btnCargaUno.Enabled = False
            btnQuitaTodos.Enabled = False
            btnQuitaUno.Enabled = False
            btnAceptar.Enabled = False
            chkValNeg.Checked = True
            SetTableStyle1_()
            SetTableStyle2_()

            dtREGIMENCONTRATA = CLS_CATALOGOS.GetCatalogoRegimenContratacionAF()
            cmbRegContrata.DataSource = dtREGIMENCONTRATA
            cmbRegContrata.DisplayMember = "DESCRIPCION"
            cmbRegContrata.ValueMember = "CLAVE"
            cmbRegContrata.SelectedIndex = 0

            dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS2
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                FiltraPorEmpresa()
                lContinua = True
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_  : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the selected company. The order matters: periods need the
    ''' year and payroll type bound first, and ValidaCalculo needs a period. FiltraTrabajadores
    ''' needs the branches already checked, otherwise its filter would select no branch.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        Try
            FiltroEmpresa = cmbEmpresa.SelectedValue

            Dim ASM As String
            ASM = CLS_CATALOGOS.GetAplicaSegmentoByEmpresa(FiltroEmpresa.Trim)
            ' The segment selector is enabled only when the company's segment flag is exactly "SI"
            ' after trimming. Any other value, including empty, disables it.
            Label8.Enabled = IIf(ASM.Trim = "SI", True, False)
            cmbSegmento.Enabled = IIf(ASM.Trim = "SI", True, False)

            ' The financial-state selector is reset to its first entry and locked for every
            ' company.
            cmbEstadoFin.SelectedIndex = 0
            cmbEstadoFin.Enabled = False

            dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
            cmbEjercicio.DataSource = dtEJERCICIOS
            cmbEjercicio.DisplayMember = "ejercicio"
            cmbEjercicio.ValueMember = "ejercicio"

            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
            infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

            cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0

            ' All branches start checked, so the first worker query covers every branch the user
            ' may see.
            CheckListItems_(chkSucursales)
            FiltraPeriodos()
            ValidaCalculo()
            FiltraTrabajadores()

        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa  : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Clears the period list before querying, so a failed or empty query never leaves periods from
    ''' the previous payroll type or year on screen. The combo stays disabled and unbound when no
    ''' closed period exists.
    ''' </summary>
    Private Sub FiltraPeriodos()
        Try
            dtPERIODOS = Nothing
            cmbPeriodos.DataSource = Nothing
            dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbradoByEjercicio(FiltroEmpresa.Trim, cmbNomina.SelectedValue, cmbEjercicio.SelectedValue)

            cmbPeriodos.Enabled = IIf(Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)

            If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
                cmbPeriodos.DataSource = dtPERIODOS
                cmbPeriodos.DisplayMember = "PERIODO"
                cmbPeriodos.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraPeriodos  : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only for the first receipt type (index 0). It asks whether the current company, payroll
    ''' type and period still have uncalculated items. If they do, accept is disabled and the user
    ''' is told to run a calculation first. Other receipt types leave btnAceptar unchanged here.
    ''' </summary>
    Private Sub ValidaCalculo()
        Try
            If cmbRecibos.SelectedIndex = 0 Then
                Dim EsPosibleGeneraRecibosFiscales As Boolean
                EsPosibleGeneraRecibosFiscales = CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)
                If Not EsPosibleGeneraRecibosFiscales Then
                    btnAceptar.Enabled = False
                    MessageBox.Show("En este periodo existen conceptos sin calcular" & vbNewLine & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAceptar.Enabled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaCalculo  : " & ex.Message)
        End Try
    End Sub

    Private Sub NR990010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like Tab and moves focus to the next control.
        If e.KeyCode = Windows.Forms.Keys.Enter Then ProcessTabKey(True)
    End Sub


    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        GeneraDetallesA()
    End Sub

    ''' <summary>
    ''' Same sequence as GeneraDetallesA, but it opens NR990011 without the segment, negative-value,
    ''' absent-employee and contract-regime parameters.
    ''' </summary>
    Private Sub GeneraDetalles()
        Try
            Dim RowTrab As DataRow, CveTrab As String

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            'inserto en tabla de trabajadores
            CLS_CATALOGOS.CreaTrabajadoresRecibosFiscales(FiltroEmpresa.Trim, "C", gUSUARIO.Login.Trim, "")
            For Each RowTrab In CType(dtgTrab2.DataSource, DataTable).Rows
                CveTrab = RowTrab("CLAVE_TRABAJADOR")
                CLS_CATALOGOS.CreaTrabajadoresRecibosFiscales(FiltroEmpresa.Trim, "I", gUSUARIO.Login.Trim, CveTrab.Trim)
            Next

            Dim F As NR990011
            F = New NR990011
            F.cveemp = FiltroEmpresa.Trim
            F.TipoNomina = cmbNomina.SelectedValue
            F.Periodo = cmbPeriodos.Text.Trim
            F.EstadoFIn = cmbEstadoFin.SelectedIndex
            F.TipoRecibo = cmbRecibos.SelectedIndex
            F.fechaIni = dtpFechaIni.Value
            F.fechaFin = dtpFechaFin.Value
            F.Version = cmbVersion.SelectedIndex
            F.ShowDialog()
            F.Dispose()
        Catch ex As Exception
            MessageBox.Show("GeneraDetalles  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs the accept action. It first makes one "C" call with an empty worker key, then one "I"
    ''' call for each row in the selected grid, all for the same company and login. After that it
    ''' opens NR99A011 modally with the current filter values. The Finally block restores the cursor
    ''' and both buttons even if a call or the dialog throws.
    ''' </summary>
    Private Sub GeneraDetallesA()
        Try
            Dim RowTrab As DataRow, CveTrab As String

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            'inserto en tabla de trabajadores
            CLS_CATALOGOS.CreaTrabajadoresRecibosFiscales(FiltroEmpresa.Trim, "C", gUSUARIO.Login.Trim, "")
            ' Only rows still in dtgTrab2 are sent. Workers moved back to the available grid are
            ' excluded.
            For Each RowTrab In CType(dtgTrab2.DataSource, DataTable).Rows
                CveTrab = RowTrab("CLAVE_TRABAJADOR")
                CLS_CATALOGOS.CreaTrabajadoresRecibosFiscales(FiltroEmpresa.Trim, "I", gUSUARIO.Login.Trim, CveTrab.Trim)
            Next

            Dim F As NR99A011
            F = New NR99A011
            F.cveemp = FiltroEmpresa.Trim
            F.TipoNomina = cmbNomina.SelectedValue
            F.Periodo = cmbPeriodos.Text.Trim
            F.EstadoFIn = cmbEstadoFin.SelectedIndex
            F.TipoRecibo = cmbRecibos.SelectedIndex
            F.fechaIni = dtpFechaIni.Value
            F.fechaFin = dtpFechaFin.Value
            F.Version = cmbVersion.SelectedIndex
            F.Segmento = cmbSegmento.SelectedIndex
            ' The two checkboxes are passed as the strings "SI" or "NO", not as Booleans.
            F.ValNeg = IIf(chkValNeg.Checked, "SI", "NO")
            F.EmpAus = IIf(chkEmpAus.Checked, "SI", "NO")
            F.RegCont = CInt(cmbRegContrata.SelectedValue)
            F.ShowDialog()
            F.Dispose()
        Catch ex As Exception
            MessageBox.Show("GeneraDetallesA  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Binds a checked list to a table with the given display and value columns. The return value
    ''' is always Nothing.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        Return Nothing
    End Function

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' Toggles all branch checks through selecdeselec, then reloads the workers so the grids match
    ''' the new branch set.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is btnSeleccion2 Then selecdeselec(chkSucursales, btnSeleccion2, 1)
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Decides the toggle direction from the first character of the button text. If that character
    ''' is "S", or nothing is checked, every item is checked and each "S" in the text becomes "Des".
    ''' Otherwise every item is unchecked and "Des" becomes "S". For example, a caption starting
    ''' with "S" flips to one starting with "Des", and flips back on the next click.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim Cadena As String
        Cadena = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or Cadena = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Checks every item; an empty list is left unchanged. UnCheckListItems_ below does the
    ''' reverse.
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
    ''' Adds a single read-only column bound to CLAVE_TRABAJADOR, 92 pixels wide, to the grid's
    ''' first table style. This needs the designer to have created TableStyles(0); otherwise the
    ''' error is only shown in a message. SetTableStyle2_ does the same for the selected grid.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            With dtgTrab1.TableStyles(0)
                Dim NombreColumnaTrab1 As New DataGridTextBoxColumn
                With NombreColumnaTrab1
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Trabajador"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 92
                    .NullText = ""
                End With
                .GridColumnStyles.Add(NombreColumnaTrab1)
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle2_()
        Try
            With dtgTrab2.TableStyles(0)
                Dim NombreColumnaTrab2 As New DataGridTextBoxColumn
                With NombreColumnaTrab2
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Trabajador"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 92
                    .NullText = ""
                End With
                .GridColumnStyles.Add(NombreColumnaTrab2)
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an IN filter on T.cve111 from the checked branches and queries the workers that match
    ''' all current criteria. For branches 01 and 02 the filter is "(T.cve111 in ('01','02'))", with
    ''' any single quote in a key doubled. With nothing checked it is "(T.cve111 in (''))", so the
    ''' query still gets a well-formed list.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Try
            Dim dtTRAB As DataTable, dtORIG As DataTable
            Dim campo As String = "T.cve111"
            Dim SucursalSeleccionada As String
            Dim i1 As Integer
            Dim Filtro As String
            With chkSucursales.CheckedItems
                If .Count > 0 Then
                    Filtro = "(" & campo & " in ("
                    For i1 = 0 To .Count - 1
                        ' The value of a checked item is read by making it the selected item, so
                        ' this loop moves the list's selection to the last checked branch.
                        chkSucursales.SelectedItem = .Item(i1)
                        SucursalSeleccionada = chkSucursales.SelectedValue.ToString.Trim
                        Filtro = Filtro & "'" & SucursalSeleccionada.Replace("'", "''") & "'"
                        If i1 < .Count - 1 Then Filtro = Filtro & ","
                    Next
                    Filtro = Filtro & "))"
                Else
                    Filtro = "(" & campo & " in (''))"
                End If
            End With

            dtORIG = CLS_CATALOGOS.GetTrabajadoresRecibosFiscales(FiltroEmpresa.Trim, cmbRecibos.SelectedIndex, cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, cmbEstadoFin.SelectedIndex, dtpFechaIni.Value, dtpFechaFin.Value, Filtro.Trim, cmbRegContrata.SelectedValue.ToString)
            dtORIG.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtORIG.DefaultView.AllowNew = False

            dtgTrab1.DataSource = Nothing
            dtgTrab2.DataSource = Nothing

            ' Both grids were just cleared, so the available-side buttons are disabled here, while
            ' the selected-side state follows the new result.
            ValidaBotones(dtgTrab1.DataSource, dtORIG)

            If Not dtORIG Is Nothing AndAlso dtORIG.Rows.Count > 0 Then
                ' Clone copies only the schema. The available grid therefore starts empty and
                ' every returned worker starts in the selected grid.
                dtTRAB = dtORIG.Clone
                dtTRAB.DefaultView.Sort = "CLAVE_TRABAJADOR"
                dtTRAB.DefaultView.AllowNew = False

                dtgTrab1.DataSource = dtTRAB
                dtgTrab2.DataSource = dtORIG
                Label11.Text = "Empleados: " & dtORIG.Rows.Count

                btnAceptar.Enabled = True
                ' A non-empty result enables accept, but ValidaCalculo can disable it again when
                ' the period still has uncalculated items.
                ValidaCalculo()
            Else
                btnAceptar.Enabled = False
                dtgTrab1.DataSource = Nothing
                dtgTrab2.DataSource = Nothing
                Label11.Text = "Empleados: 0"

            End If

        Catch ex As Exception
            MessageBox.Show("FiltraTrabajadores : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Also bound to chkSucursales.LostFocus, so leaving the branch list reloads the workers.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged, chkSucursales.LostFocus
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Moves every available worker to the selected grid, one row per pass, always taking the
    ''' grid's current row. The For bound is evaluated once, so it runs the original row count even
    ''' as rows are removed. Removing the current row moves the position on to a remaining one. The
    ''' row filter is cleared each pass, so rows hidden by a txtClave filter are moved too.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim dtTRAB As DataTable, dtTRAB2 As DataTable
        Dim bmTRAB As BindingManagerBase, drTRAB As DataRow

        Try
            dtTRAB = dtgTrab1.DataSource
            dtTRAB2 = dtgTrab2.DataSource
            Dim I1 As Integer
            For I1 = 1 To dtTRAB.Rows.Count
                If Not dtTRAB Is Nothing AndAlso dtTRAB.Rows.Count > 0 Then
                    bmTRAB = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    drTRAB = CType(bmTRAB.Current, DataRowView).Row
                    dtTRAB2.ImportRow(drTRAB)
                    dtTRAB.Rows.Remove(drTRAB)
                    dtTRAB.DefaultView.RowFilter = ""
                End If
            Next
            ValidaBotones(dtTRAB, dtTRAB2)
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves only the current row of the available grid into the selected grid. It then clears the
    ''' txtClave filter so the remaining rows show again.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim dtTRAB As DataTable, dtTRAB2 As DataTable
        Dim bmTRAB As BindingManagerBase, drTRAB As DataRow

        Try
            dtTRAB = dtgTrab1.DataSource
            dtTRAB2 = dtgTrab2.DataSource
            If Not dtTRAB Is Nothing AndAlso dtTRAB.Rows.Count > 0 Then
                bmTRAB = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                drTRAB = CType(bmTRAB.Current, DataRowView).Row
                dtTRAB2.ImportRow(drTRAB)
                dtTRAB.Rows.Remove(drTRAB)
                dtTRAB.DefaultView.RowFilter = ""
            End If
            ValidaBotones(dtTRAB, dtTRAB2)
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of the selected grid back to the available grid. ImportRow copies the
    ''' row before it is removed from the source table.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try
            Dim dtTRAB As DataTable, dtTRAB2 As DataTable
            Dim bmTRAB As BindingManagerBase, drTRAB As DataRow

            dtTRAB = dtgTrab1.DataSource
            dtTRAB2 = dtgTrab2.DataSource
            If Not dtTRAB2 Is Nothing AndAlso dtTRAB2.Rows.Count > 0 Then
                bmTRAB = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                drTRAB = CType(bmTRAB.Current, DataRowView).Row
                dtTRAB.ImportRow(drTRAB)
                dtTRAB2.Rows.Remove(drTRAB)
            End If
            ValidaBotones(dtTRAB, dtTRAB2)
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every selected worker back to the available grid, using the same fixed-count loop on
    ''' the current row as btnCargaTodos.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim dtTRAB As DataTable, dtTRAB2 As DataTable
            Dim bmTRAB As BindingManagerBase, drTRAB As DataRow

            dtTRAB = dtgTrab1.DataSource
            dtTRAB2 = dtgTrab2.DataSource
            Dim I1 As Integer
            For I1 = 1 To dtTRAB2.Rows.Count
                If Not dtTRAB2 Is Nothing AndAlso dtTRAB2.Rows.Count > 0 Then
                    bmTRAB = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    drTRAB = CType(bmTRAB.Current, DataRowView).Row
                    dtTRAB.ImportRow(drTRAB)
                    dtTRAB2.Rows.Remove(drTRAB)
                End If
            Next
            ValidaBotones(dtTRAB, dtTRAB2)
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' F4 opens the worker help only when the available grid has rows. lContinua is held False
    ''' while the help runs, which suspends the gated handlers. Errors inside the help are caught
    ''' there, so the flag is always restored.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        Dim dtTRAB As DataTable
        dtTRAB = dtgTrab1.DataSource
        If Not dtTRAB Is Nothing AndAlso dtTRAB.Rows.Count > 0 Then
            If e.KeyCode = Windows.Forms.Keys.F4 Then
                lContinua = False
                If dtTRAB.Rows.Count > 0 Then ayudaTrabajadoresByNombre_()
                lContinua = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offers the available-grid rows in a lookup by name and key. A chosen row writes its trimmed
    ''' key into txtClave, which triggers txtClave_TextChanged and filters the grid to that key.
    ''' Closing the lookup without a choice only sets lCancelar.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Dim da As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand, row As DataRow
        Try
            dtTRABAJADORES = dtgTrab1.DataSource
            row = Funciones.ayudaF4x_(dtTRABAJADORES, "", _
                "Catálogo de Trabajadores", _
                "NOMBRE_TRABAJADOR", "Nombre", _
                "CLAVE_TRABAJADOR", "Clave", _
                "", _
                "", _
                "", _
                "")
            If Not row Is Nothing Then
                lCancelar = False
                txtClave.Text = Trim(row.Item("CLAVE_TRABAJADOR"))
            Else
                lCancelar = True
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadoresByNombre_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Buscar Trabajadores"
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        sbpMensaje.Text = ""
    End Sub

    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged

        Try
            Dim dtTRAB As DataTable, iRows As Integer
            dtTRAB = dtgTrab1.DataSource

            ' Prefix match on the worker key, with quotes doubled. For example, typing 12 gives
            ' "CLAVE_TRABAJADOR like '12%'". The first match is highlighted when any row remains.
            dtTRAB.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            iRows = dtTRAB.DefaultView.Count
            If iRows > 0 Then
                dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    Private Sub dtpFechaIni_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaIni.ValueChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    Private Sub dtpFechaFin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaFin.ValueChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Changing the company reloads the whole dependent chain through FiltraPorEmpresa.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Enables or disables the main selection controls and action buttons together. It is called
    ''' with False when the user has no companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor

        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        txtClave.Enabled = Valor
        btnSeleccion2.Enabled = Valor

        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor

    End Sub

    ''' <summary>
    ''' Receipt type 0 hides the settlement panel and shows the absent-employee checkbox. Any other
    ''' type shows the panel in front and hides the checkbox. In every case the checkbox is left
    ''' unchecked, and then the workers are reloaded.
    ''' </summary>
    Private Sub cmbRecibos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRecibos.SelectedIndexChanged

        pnlFiniquitos.Visible = IIf(cmbRecibos.SelectedIndex = 0, False, True)

        chkEmpAus.Visible = IIf(cmbRecibos.SelectedIndex = 0, True, False)
        chkEmpAus.Checked = IIf(cmbRecibos.SelectedIndex = 0, False, False)

        If pnlFiniquitos.Visible Then pnlFiniquitos.BringToFront()
        If lContinua Then FiltraTrabajadores()
    End Sub

    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Changing the year reloads the periods.
    ''' </summary>
    Private Sub cmbEjercicio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua Then FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' The available table (dt1) controls the key search and the load buttons. The selected table
    ''' (dt2) controls the remove buttons, accept and the counter. For example, with 0 available and
    ''' 5 selected, only the remove buttons and accept are enabled and the label shows "Empleados:
    ''' 5".
    ''' </summary>
    Private Sub ValidaBotones(ByVal dt1 As DataTable, ByVal dt2 As DataTable)
        txtClave.Enabled = IIf(Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0, True, False)
        btnCargaTodos.Enabled = IIf(Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0, True, False)
        btnCargaUno.Enabled = IIf(Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0, True, False)
        btnQuitaTodos.Enabled = IIf(Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0, True, False)
        btnQuitaUno.Enabled = IIf(Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0, True, False)
        btnAceptar.Enabled = IIf(Not dt2 Is Nothing AndAlso dt2.Rows.Count > 0, True, False)
        Label11.Text = "Empleados: " & dt2.Rows.Count
    End Sub

    ''' <summary>
    ''' Changing the contract regime reloads the workers, because its value is passed to the worker
    ''' query.
    ''' </summary>
    Private Sub cmbRegContrata_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRegContrata.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub
End Class
End Namespace
