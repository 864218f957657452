' Loads a spreadsheet of amounts per worker and concept, checks each row against the worker and
' concept catalogs for the company and payroll type chosen in the combos, and passes the accepted
' rows to Form22. The load handler fills two tables kept on the form: dt holds the accepted rows
' and dtE holds one row per error, and Form3 shows dtE when it has rows. Export groups dt by
' concept into totals before opening Form22, then resets the form, so a new file must be loaded
' before the next export. The Load handler must run first, because it builds the columns of both
' tables, the grid style and the company, payroll and period selections that the other handlers
' read. The lcontinua flag keeps the combo change handlers idle until that setup finishes.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class frmPrincipal11

    ''' <summary>
    ''' Accepted rows; the columns are added in the Load handler, and the name "Resultado" is what
    ''' TableStyle1 maps to, so the grid style only applies while this table is bound.
    ''' </summary>
    Private dt As New DataTable("Resultado")
    ''' <summary>
    ''' Error log of the last load, with one row per problem, so a single spreadsheet row can add
    ''' several (for example one per exceeded cap); any rows here make export ask for confirmation.
    ''' </summary>
    Private dtE As New DataTable("ResultadoE")

    Private TableStyle1 As New DataGridTableStyle
    ''' <summary>
    ''' Counts rows for workers flagged "NO" in cve343 during a regular "Nomina" process. It is
    ''' reset at the start of each load, so it only counts rows of the file last opened.
    ''' </summary>
    Private inactivos As Integer = 0

    ''' <summary>
    ''' Companies the logged-in user's profile may see; bound to cmbEmpresa.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Key of the selected company, set by FiltraporEmpresa and passed to every catalog, period and
    ''' lock query.
    ''' </summary>
    Private FiltroEmpresa As String
    Private dtTIPOSNOMINA As DataTable
    ''' <summary>
    ''' Payroll type key from cmbNomina, set by FiltraPeriodo2 and used to filter the worker
    ''' catalog.
    ''' </summary>
    Private _tiponomina As String
    ''' <summary>
    ''' Stays False until the Load handler has bound the combos, so the SelectedIndexChanged
    ''' handlers ignore the events raised while binding.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Target table name chosen through cmbCargar and passed to Form22.
    ''' </summary>
    Private _TablaDestino As String
    Private mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
    ''' <summary>
    ''' Per-concept caps for Cap1 to Cap3 of the row being checked; zero means no cap, and they are
    ''' reset for every spreadsheet row.
    ''' </summary>
    Private _TopeCap1 As Double
    Private _TopeCap2 As Double
    Private _TopeCap3 As Double
    ''' <summary>
    ''' Profile of the logged-in user; profile "999" turns all caps to zero, so that user's rows are
    ''' never checked against caps.
    ''' </summary>
    Private _CvePerfil As String

    ''' <summary>
    ''' Filter text reused for the worker and concept lookups of each row.
    ''' </summary>
    Private _sql As String
    ''' <summary>
    ''' First sheet of the chosen workbook: column 0 is the worker key, column 1 the concept key,
    ''' columns 2 to 4 are Cap1 to Cap3 and column 5 is the total.
    ''' </summary>
    Private dtExcel As DataTable
    Private dtdbENC49 As DataTable 'CATALOGO DE CONCEPTOS MPD
    Private dtdbENC77 As DataTable 'CATALOGO DE TRABAJADORES

    ''' <summary>
    ''' Validates the chosen file row by row, filling dt and dtE, and then either enables export or
    ''' shows the errors.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' The period's two special flags pick the process kind; only the plain "Nomina" kind
        ' counts inactive workers further down.
        mPERIODO = LORVAVEX.ESPIRIT.CLS_PERIODO.GetPeriodoActualEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        Dim tipoprocesonomina As String

        With mPERIODO
            If .IsEspecial = True And .IsEspecial2 = False Then
                tipoprocesonomina = "Aguinaldo"
            ElseIf .IsEspecial = False And .IsEspecial2 = True Then
                tipoprocesonomina = "Fondo Ahorro]"
            ElseIf .IsEspecial = True And .IsEspecial2 = True Then
                tipoprocesonomina = "PTU"
            Else
                tipoprocesonomina = "Nomina"
            End If
        End With

        'leer el archivo excel
        'ubicar el trabajador en el maestro
        'cargarlo a la tabla de movimientos
        If txtarchivo.Text = "" Then Exit Sub

        ' Stays False when reading fails, so the rest of the handler is skipped after the message.
        Dim hayexcel As Boolean
        Try
            If txtarchivo.Text.Trim <> "" Then
                Dim ds As DataSet
                ' Only the first table of the returned DataSet is used.
                ds = LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                dtExcel = ds.Tables(0)
                hayexcel = True
            End If
        Catch ex As Exception
            hayexcel = False
            MessageBox.Show("Error al abrir archivo Excel: " & ex.Message)
        End Try

        Dim drExcel As DataRow
        'Filtrar Conceptos a las tablas dbENC49 y por Rango de fechas
        Dim dr, drT As DataRow
        Dim drC() As DataRow
        Dim drTrab() As DataRow
        Dim drTrab2() As DataRow
        Dim drTrab3() As DataRow
        Dim cargo As Boolean
        Dim bErr As Boolean
        If hayexcel = True Then
            Try
                lblcargando.Visible = True
                Application.DoEvents()
                ' Both tables and the inactive count are cleared, so results never mix with a
                ' previous file.
                dt.Clear()
                dtE.Clear()
                inactivos = 0

                dtdbENC49 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoConceptosMPD 'CATALOGO DE CONCEPTOS MPD
                ' Catalog mode is "A" when chkActivos is checked and "T" otherwise; a checked
                ' chkForzar replaces either with "F".
                If chkActivos.Checked = True Then
                    dtdbENC77 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTrabajadoresMPD("A", FiltroEmpresa.Trim, _tiponomina.Trim)   '@1 CATALOGO DE TRABAJADORES
                Else
                    dtdbENC77 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTrabajadoresMPD("T", FiltroEmpresa.Trim, _tiponomina.Trim)   '@1 CATALOGO DE TRABAJADORES
                End If

                'agregado
                If chkForzar.Checked = True Then
                    dtdbENC77 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTrabajadoresMPD("F", FiltroEmpresa.Trim, _tiponomina.Trim)   '@1 CATALOGO DE TRABAJADORES
                End If
                'hasta aqui

                'LLenar tabla de resulatdos y errores
                cargo = True
                bErr = False

                pbar.Value = 0
                ' The maximum is the row count, and PerformStep runs once per row, blank rows
                ' included.
                pbar.Maximum = dtExcel.Rows.Count
                For Each drExcel In dtExcel.Rows
                    ' Rows with an empty first cell are skipped without logging any error.
                    If drExcel(0).ToString.Trim <> "" Then
                        'verificar si existe el trabajador
                        _sql = "(cve107 = '" & drExcel.Item(0).ToString.Trim & "')"
                        drTrab = dtdbENC77.Select(_sql)

                        If chkRefC.Checked = True Then
                            _sql = "(ref_cruzada = '" & drExcel.Item(1).ToString.Trim & "')"
                        Else
                            _sql = "(cve93 = '" & drExcel.Item(1).ToString.Trim & "')"
                        End If

                        'sacar los topes
                        drC = dtdbENC49.Select(_sql)

                        _TopeCap1 = 0
                        _TopeCap2 = 0
                        _TopeCap3 = 0
                        If drC.Length > 0 Then
                            ' IIf evaluates both branches, so the catalog value is read even for
                            ' profile 999 and then replaced by zero.
                            _TopeCap1 = IIf(_CvePerfil.Trim = "999", 0, drC(0).Item("TopeCap1"))
                            _TopeCap2 = IIf(_CvePerfil.Trim = "999", 0, drC(0).Item("TopeCap2"))
                            _TopeCap3 = IIf(_CvePerfil.Trim = "999", 0, drC(0).Item("TopeCap3"))
                        End If

                        'agregado
                        cargo = True

                        ' With chkForzar unchecked, a worker and concept pair already accepted
                        ' from an earlier row is logged as a duplicate and this row is dropped;
                        ' with chkForzar checked no duplicate check runs, so repeated pairs are
                        ' all kept.
                        If chkForzar.Checked = False Then
                            If drTrab.Length > 0 And drC.Length > 0 Then
                                drTrab2 = dt.Select("ClaveConcepto = '" & drC(0).Item("cve93").ToString.Trim & "' AND ClaveTrabajador = '" & drTrab(0).Item("cve107").ToString.Trim & "'")
                                If drTrab2.Length > 0 Then
                                    'Concepto Duplicado
                                    '********************
                                    cargo = False
                                    ' When the pair already exists, the row already in dt is kept
                                    ' as it is. The same pair is also logged to dtE below, and no
                                    ' new row is added.
                                End If
                                ' The error row uses the catalog keys of the pair rather than the
                                ' raw spreadsheet text.
                                drTrab3 = dt.Select("ClaveConcepto = '" & drC(0).Item("cve93").ToString.Trim & "' AND ClaveTrabajador = '" & drTrab(0).Item("cve107").ToString.Trim & "'")
                                If drTrab3.Length > 0 Then
                                    'Concepto Duplicado
                                    '********************
                                    bErr = True
                                    dr = dtE.NewRow
                                    dr("Clave Empleado") = drTrab(0).Item("cve107")
                                    dr("Clave Concepto") = drC(0).Item("cve93")
                                    dr("Error") = "Trabajador con Concepto Duplicado"
                                    dtE.Rows.Add(dr)
                                    cargo = False
                                End If
                            End If
                        End If

                        ' Rows reach this point unless they were duplicates; a row is added to dt
                        ' only if bErr is still False at the end.
                        If cargo = True Then
                            'Se cargó el trabajador con algún concepto
                            'y luego aparece con el mismo concepto
                            'no deberia sumarlo sino marcarlo como duplicado
                            If drTrab.Length > 0 Or chkForzar.Checked = True Then
                                drT = dt.NewRow
                                If chkForzar.Checked = True Then
                                    drT("ClaveTrabajador") = drExcel.Item(0)
                                    drT("Nombre") = ""
                                Else
                                    drT("ClaveTrabajador") = drTrab(0).Item("cve107")
                                    ' The name joins txt93, txt91 and txt92 with spaces and is
                                    ' then trimmed.
                                    drT("Nombre") = drTrab(0).Item("txt93").trim & " " & drTrab(0).Item("txt91").trim & " " & drTrab(0).Item("txt92")
                                    drT("Nombre") = drT("Nombre").trim
                                End If

                                ' bErr is reset here for each row, so errors from earlier rows
                                ' never block this one.
                                bErr = False
                                If drC.Length > 0 Then
                                    drT("ClaveConcepto") = drC(0).Item("cve93")
                                    drT("Descripción") = drC(0).Item("txt79")
                                    drT("Cap1") = drExcel.Item(2)
                                    drT("Cap2") = drExcel.Item(3)
                                    drT("Cap3") = drExcel.Item(4)
                                    drT("Total") = drExcel.Item(5)
                                    bErr = False
                                    'Checar los topes
                                    If _TopeCap1 > 0 Then
                                        If drExcel.Item(2) > _TopeCap1 Then
                                            bErr = True
                                            dr = dtE.NewRow
                                            dr("Clave Empleado") = drT("ClaveTrabajador")
                                            dr("Clave Concepto") = drExcel.Item(1)
                                            dr("Error") = "Valor rebasa el tope permitido"
                                            dtE.Rows.Add(dr)
                                        End If
                                    End If
                                    If _TopeCap2 > 0 Then
                                        If drExcel.Item(3) > _TopeCap2 Then
                                            bErr = True
                                            dr = dtE.NewRow
                                            dr("Clave Empleado") = drT("ClaveTrabajador")
                                            dr("Clave Concepto") = drExcel.Item(1)
                                            dr("Error") = "Valor rebasa el tope permitido"
                                            dtE.Rows.Add(dr)
                                        End If
                                    End If
                                    If _TopeCap3 > 0 Then
                                        If drExcel.Item(4) > _TopeCap3 Then
                                            bErr = True
                                            dr = dtE.NewRow
                                            dr("Clave Empleado") = drT("ClaveTrabajador")
                                            dr("Clave Concepto") = drExcel.Item(1)
                                            dr("Error") = "Valor rebasa el tope permitido"
                                            dtE.Rows.Add(dr)
                                        End If
                                    End If
                                Else
                                    ' Unknown concept: the row is logged and not added, even when
                                    ' chkForzar is checked.
                                    bErr = True
                                    dr = dtE.NewRow
                                    dr("Clave Empleado") = drT("ClaveTrabajador")
                                    dr("Clave Concepto") = drExcel.Item(1)
                                    dr("Error") = "No existe el concepto o no esta vigente"
                                    dtE.Rows.Add(dr)
                                End If

                                If chkForzar.Checked = False Then
                                    ' drTrab(0) is only read when chkForzar is unchecked, where
                                    ' the worker is known to exist; such rows are still added to
                                    ' dt and only make export ask for confirmation.
                                    If drTrab(0).Item("cve343").trim = "NO" And tipoprocesonomina = "Nomina" Then
                                        inactivos += 1
                                    End If
                                End If


                                ' Index 1 of cmbSubir rejects rows whose total is zero; the same
                                ' index also keeps export disabled whenever errors exist.
                                If cmbSubir.SelectedIndex = 1 Then
                                    'no permitir totales cero
                                    If drExcel.Item(5) = 0 Then
                                        bErr = True
                                        dr = dtE.NewRow
                                        dr("Clave Empleado") = drExcel.Item(0)
                                        ' Uses the catalog concept key when it was found,
                                        ' otherwise the raw spreadsheet value.
                                        dr("Clave Concepto") = If(drC.Length > 0, drC(0).Item("cve93"), drExcel.Item(1))
                                        dr("Error") = "Total debe ser diferente de Cero"
                                        dtE.Rows.Add(dr)
                                    End If
                                End If

                            Else
                                ' Worker not found: the error text tells whether the concept was
                                ' also missing.
                                If chkForzar.Checked = False Then
                                    bErr = True
                                    dr = dtE.NewRow
                                    dr("Clave Empleado") = drExcel.Item(0)
                                    If drC.Length > 0 Then
                                        dr("Clave Concepto") = drC(0).Item("cve93")
                                        dr("Error") = "No existe el trabajador"
                                    Else
                                        dr("Clave Concepto") = drExcel.Item(1)
                                        dr("Error") = "No existe el trabajador ni concepto"
                                    End If
                                    dtE.Rows.Add(dr)
                                End If
                            End If
                            ' Only rows with no error of any kind are kept, so rows with errors
                            ' appear only in dtE.
                            If bErr = False Then
                                dt.Rows.Add(drT)
                            End If
                        End If
                    End If
                    pbar.PerformStep()
                Next
                ' Export is enabled here when at least one row was accepted.
                If dt.Rows.Count > 0 Then
                    btnexportar.Enabled = True
                End If
                lblcargando.Visible = False
                DataGrid1.DataSource = dt
                ' When errors exist, export keeps the state set just above unless cmbSubir is at
                ' index 1, which disables it; with no errors, export is enabled even when dt is
                ' empty.
                If dtE.Rows.Count > 0 Then
                    If cmbSubir.SelectedIndex = 1 Then
                        btnexportar.Enabled = False
                    End If
                    ' Errors are shown modally in Form3, which receives the dtE table.
                    Dim frm As New Form3
                    frm.dtE = dtE
                    frm.ShowDialog()
                    frm.Dispose()
                Else
                    btnexportar.Enabled = True
                End If
            Catch ex As Exception
                ' Any failure during validation is reported by a message only; dt and dtE keep
                ' whatever was filled before the failure.
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the file dialog and copies the chosen path; btnAceptar returns early whenever that
    ''' path is blank.
    ''' </summary>
    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click

        oFile.Filter = "Excel Files (*.xl*)|*.xl*"
        oFile.FilterIndex = 1
        oFile.RestoreDirectory = True
        oFile.ShowDialog()
        Me.txtarchivo.Text = oFile.FileName
        btnAceptar.Enabled = True
    End Sub


    ''' <summary>
    ''' Asks for confirmation when the last load logged errors or counted inactive workers, and
    ''' otherwise exports straight away.
    ''' </summary>
    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click

        If dtE.Rows.Count > 0 Then
            If MessageBox.Show("Existen errores en la captura ¿Desea continuar?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then
                Exportar()
            End If
        Else
            If inactivos > 0 Then
                If MessageBox.Show("Existen Trabajadores inactivos o que no estan dados de alta ¿Desea continuar?", "Eliga una opcion para continuar", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then
                    Exportar()
                End If
            Else
                Exportar()
            End If
        End If
        ' Whatever the answer, the form is reset, so another export needs the file to be loaded
        ' again.
        btnexportar.Enabled = False
        btnAceptar.Enabled = False
        pbar.Value = 0
        txtarchivo.Text = ""

    End Sub

    ''' <summary>
    ''' Builds both tables, the grid style and the selection combos that every other handler depends
    ''' on.
    ''' </summary>
    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Show()

        cmbSubir.SelectedIndex = 0
        chkRefC.Checked = False
        'agregado
        dt.Columns.Add("ClaveTrabajador", GetType(String))
        dt.Columns.Add("Nombre", GetType(String))
        dt.Columns.Add("ClaveConcepto", GetType(String))
        dt.Columns.Add("Descripción", GetType(String))
        dt.Columns.Add("Cap1", GetType(Double))
        dt.Columns.Add("Cap2", GetType(Double))
        dt.Columns.Add("Cap3", GetType(Double))
        dt.Columns.Add("Total", GetType(Double))

        dtE.Columns.Add("Clave Empleado", GetType(String))
        dtE.Columns.Add("Clave Concepto", GetType(String))
        dtE.Columns.Add("Error", GetType(String))

        'hasta aqui
        'CREAR ESQUMA DE TABLASTYLE PARA EL GRID PRINCIPAL *****************************************
        TableStyle1.MappingName = dt.TableName

        'CREAR COLOR EL FONDO 
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White
        'Creamos las Columnas

        Dim colTxtTrabajador As New DataGridTextBoxColumn
        colTxtTrabajador.HeaderText = "Clave"
        colTxtTrabajador.NullText = "XXXX"
        colTxtTrabajador.Width = 50
        colTxtTrabajador.MappingName = "ClaveTrabajador"
        TableStyle1.GridColumnStyles.Add(colTxtTrabajador)

        Dim colTxtnombretrab As New DataGridTextBoxColumn
        colTxtnombretrab.HeaderText = "Nombre Empleado"
        colTxtnombretrab.NullText = "XXXX"
        colTxtnombretrab.Width = 180
        colTxtnombretrab.MappingName = "Nombre"
        TableStyle1.GridColumnStyles.Add(colTxtnombretrab)

        Dim colTxtConcept As New DataGridTextBoxColumn
        colTxtConcept.HeaderText = "Concepto"
        colTxtConcept.NullText = "XXXX"
        colTxtConcept.Width = 40
        colTxtConcept.MappingName = "ClaveConcepto"
        colTxtConcept.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colTxtConcept)

        Dim colTxtdesc As New DataGridTextBoxColumn
        colTxtdesc.HeaderText = "Descripción"
        colTxtdesc.NullText = "XXXX"
        colTxtdesc.Width = 120
        colTxtdesc.MappingName = "Descripción"
        TableStyle1.GridColumnStyles.Add(colTxtdesc)

        Dim colTxtCap1 As New DataGridTextBoxColumn
        colTxtCap1.HeaderText = "Cap1"
        colTxtCap1.NullText = "XXXX"
        colTxtCap1.Width = 50
        colTxtCap1.MappingName = "Cap1"
        colTxtCap1.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colTxtCap1)

        Dim colTxtCap2 As New DataGridTextBoxColumn
        colTxtCap2.HeaderText = "Cap2"
        colTxtCap2.NullText = "XXXX"
        colTxtCap2.Width = 35
        colTxtCap2.MappingName = "Cap2"
        colTxtCap2.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colTxtCap2)

        Dim colTxtCap3 As New DataGridTextBoxColumn
        colTxtCap3.HeaderText = "Cap3"
        colTxtCap3.NullText = "XXXX"
        colTxtCap3.Width = 35
        colTxtCap3.MappingName = "Cap3"
        colTxtCap3.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colTxtCap3)

        Dim colTxtTotales As New DataGridTextBoxColumn
        colTxtTotales.HeaderText = "Total"
        colTxtTotales.NullText = "XXXX"
        colTxtTotales.Width = 37
        colTxtTotales.MappingName = "Total"
        colTxtTotales.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colTxtTotales)

        ' The style takes effect because its MappingName matches dt's table name.
        DataGrid1.TableStyles.Add(TableStyle1)
        '*****************************************************************************

        cmbCargar.SelectedIndex = 0

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''  Cargar los combos de Empresa y Nomina        ''''     
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        _CvePerfil = LORVAVEX.ESPIRIT.CLS_PARAMETROS.GetClavePerfilUsuario(LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO.Login.Trim)
        ' An empty or missing company list disables every input, which leaves the form unusable.
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            ' Order matters: HabilitaDesa enables all inputs, FiltraporEmpresa may then lock some
            ' of them through TomaBloqueos, and lcontinua is set only after that.
            Call HabilitaDesa(True)
            Call FiltraporEmpresa()
            lcontinua = True

            ' Load and export stay off until a file is picked.
            btnAceptar.Enabled = False
            btnexportar.Enabled = False

        Else
            Call HabilitaDesa(False)
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''

    End Sub
    ''' <summary>
    ''' Sums dt per concept into dtReporte and opens Form22 with those totals, the detail rows and
    ''' the chosen options.
    ''' </summary>
    Private Sub Exportar()

        Dim dtConceptos As New DataTable
        dtConceptos.Columns.Add("ClaveConcepto", GetType(String))
        dtConceptos.Columns.Add("Descripción", GetType(String))

        ' Builds the distinct concept list in first-seen order.
        For Each dr As DataRow In dt.Rows
            Dim drC() As DataRow
            drC = dtConceptos.Select("ClaveConcepto = '" & dr.Item("ClaveConcepto") & "'")
            If drC.Length = 0 Then
                Dim drnew As DataRow = dtConceptos.NewRow
                drnew("ClaveConcepto") = dr.Item("ClaveConcepto")
                drnew("Descripción") = dr.Item("Descripción")
                dtConceptos.Rows.Add(drnew)
            End If
        Next dr

        Dim dtReporte As New DataTable
        dtReporte.Columns.Add("Clave Concepto", GetType(String))
        dtReporte.Columns.Add("Descripción", GetType(String))
        dtReporte.Columns.Add("Cap1", GetType(Double))
        dtReporte.Columns.Add("Cap2", GetType(Double))
        dtReporte.Columns.Add("Cap3", GetType(Double))
        dtReporte.Columns.Add("Total", GetType(Double))

        Dim objsuma As Object
        For Each drC As DataRow In dtConceptos.Rows
            Dim dr As DataRow = dtReporte.NewRow
            'Sumatorias del importe
            objsuma = dt.Compute("SUM(Cap1)", "ClaveConcepto = '" & drC("ClaveConcepto") & "'")
            dr("Cap1") = objsuma
            objsuma = dt.Compute("SUM(Cap2)", "ClaveConcepto = '" & drC("ClaveConcepto") & "'")
            dr("Cap2") = objsuma
            objsuma = dt.Compute("SUM(Cap3)", "ClaveConcepto = '" & drC("ClaveConcepto") & "'")
            dr("Cap3") = objsuma
            objsuma = dt.Compute("SUM(Total)", "ClaveConcepto = '" & drC("ClaveConcepto") & "'")
            dr("Total") = objsuma
            dr("Clave Concepto") = drC("ClaveConcepto")
            dr("Descripción") = drC("Descripción")
            dtReporte.Rows.Add(dr)
        Next drC

        'Exportar*********************************************************************************************
        Dim frm As New Form22
        frm.dtReporte = dtReporte
        frm.dtConceptos = dt
        frm.Periodo = lblperiodo.Text
        frm.CveEmpresa = FiltroEmpresa.Trim
        frm.TablaDestino = _TablaDestino.Trim
        frm.ArchivoXLS = txtarchivo.Text.Trim
        ' Form22 also receives the raw cmbSubir index and the two check box states, so it sees the
        ' same options that were used to validate.
        frm.Subir = cmbSubir.SelectedIndex
        frm.ForzaTrab = chkForzar.Checked
        frm.AplicaRefCruzada = chkRefC.Checked
        frm.ShowDialog()
        frm.Dispose()

        ' The grid is unbound after the dialog closes, while dt keeps its rows until the next load
        ' clears them.
        DataGrid1.DataSource = Nothing
        '*****************************************************************************************************

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' A company change reloads the payroll types, selects the first one, refreshes the period and
    ''' reapplies the screen locks.
    ''' </summary>
    Private Sub FiltraporEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPOSNOMINA = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        Call FiltraPeriodo2()

        Call TomaBloqueos()

    End Sub

    ''' <summary>
    ''' Reads the current period for the selected payroll type and shows its key and dates;
    ''' btnAceptar fetches the period again with a different call.
    ''' </summary>
    Private Sub FiltraPeriodo2()

        _tiponomina = cmbNomina.SelectedValue
        mPERIODO = LORVAVEX.ESPIRIT.CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(_tiponomina.Trim, FiltroEmpresa.Trim)
        lblperiodo.Text = mPERIODO.Clave.Trim
        lblfechaini.Text = mPERIODO.FechaInicial.ToShortDateString
        lblfechafin.Text = mPERIODO.FechaFinal.ToShortDateString

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skipped while the Load handler is still binding the combos.
        If lcontinua Then
            Call FiltraporEmpresa()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lcontinua Then
            Call FiltraPeriodo2()
        End If
    End Sub

    ''' <summary>
    ''' Maps the chosen index to the target table name; any other index leaves the previous name in
    ''' place.
    ''' </summary>
    Private Sub cmbCargar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCargar.SelectedIndexChanged
        If cmbCargar.SelectedIndex = 0 Then
            _TablaDestino = "dbTRABNOMI_ACT"
        ElseIf cmbCargar.SelectedIndex = 1 Then
            _TablaDestino = "dbCONFRONTA"
        ElseIf cmbCargar.SelectedIndex = 2 Then
            _TablaDestino = "dtREVERSA_NOM"
        End If
    End Sub
    '*****************************************
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' Turns every input on or off together, including cmbEmpresa.
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbCargar.Enabled = Valor
        cmbSubir.Enabled = Valor
        chkForzar.Enabled = Valor
        chkRefC.Enabled = Valor
        chkActivos.Enabled = Valor
        txtarchivo.Enabled = Valor
        btnbuscar.Enabled = Valor
        btnAceptar.Enabled = Valor
        btnexportar.Enabled = Valor
    End Sub
    Private Sub TomaBloqueos()

        ' The lock is looked up by company and the fixed screen key "FORM1".
        Dim isBlock As Boolean = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetBloqueoByPantalla(FiltroEmpresa.Trim, "FORM1")

        ' cmbEmpresa is not changed here, so the user can still switch to a company that is not
        ' locked.
        Me.cmbNomina.Enabled = Not isBlock
        Me.cmbCargar.Enabled = Not isBlock
        Me.cmbSubir.Enabled = Not isBlock
        Me.chkForzar.Enabled = Not isBlock
        Me.chkRefC.Enabled = Not isBlock
        Me.chkActivos.Enabled = Not isBlock

        Me.txtarchivo.Enabled = Not isBlock
        Me.btnbuscar.Enabled = Not isBlock
        Me.btnAceptar.Enabled = Not isBlock
        ' Export is always disabled here, because no file has been loaded for the new selection.
        Me.btnexportar.Enabled = False

        If isBlock Then
            MessageBox.Show("Pantalla Bloqueada por el Administrador.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

End Class
