' Builds a manifest report for one group, company, payroll type and period from the checked
' perception, deduction and branch items, shows it in grids and exports it to Excel. Picking a
' group cascades through the lookups: selecting the first company loads branches and payroll
' types, and selecting the first type loads periods, with ValidaBotonGenerar enabling generation
' only when all of these are filled. Generating first checks that the period exists, then
' PreparaParametros turns the checked items into bracketed column fragments and CalculaManifiesto
' asks the business layer for detail, summary and header tables. The fields dt, row, dtView and i
' are scratch state shared by many methods and overwritten on each call. lContinua links a
' successful calculation to the export, which appends the summary under the detail only once.
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.ESPIRIT

Public Class NR730011
    ''' <summary>
    ''' Class-level loop counter reused by seleccionarTodo, PreparaParametros and CalculaManifiesto,
    ''' so its value is not meaningful between calls.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Set True after a calculation produces detail rows and cleared once export has appended the
    ''' summary, so repeated exports do not add the summary twice.
    ''' </summary>
    Public lContinua As Boolean = False
    ''' <summary>
    ''' dt is a scratch table that each lookup method overwrites with its latest business-layer
    ''' result; controls already bound to an earlier result keep that earlier table.
    ''' </summary>
    Dim dt As New DataTable, dtAuxRes As New DataTable, dtGRUPOS As New DataTable
    Dim dtCOMPANIAS As New DataTable, dtTIPONOMINA As New DataTable
    Dim dtPERIODOS As New DataTable, dtEncabezado As New DataTable
    Dim dtManifiestoDetalle As New DataTable, dtManifiestoResumen As New DataTable, dtAux As New DataTable
    ''' <summary>
    ''' row and dtView are shared scratch references reused while copying rows into the lookup
    ''' tables and wrapping them for sorting.
    ''' </summary>
    Dim row As DataRow
    Dim dtView As DataView
    Dim m_CLS_GrupoBAL As New ESPIRIT.BusinessLayer.CLS_GrupoBAL
    Dim m_CLS_CatalogoCompaniaBAL As New ESPIRIT.BusinessLayer.CLS_CatalogoCompaniaBAL
    Dim m_CLS_CatalogoTipoNominaBAL As New ESPIRIT.BusinessLayer.CLS_CatalogoTipoNominaBAL
    Dim m_CLS_CatalogoPeriodoBAL As New Espirit.BusinessLayer.CLS_PeriodosBAL
    Dim m_CLS_CatalogoConceptoBAL As New Espirit.BusinessLayer.CLS_ConceptosBAL
    Dim m_CLS_ManifiestoBAL As New ESPIRIT.BusinessLayer.CLS_ManifiestoBAL
    Dim m_CLS_SucursalBAl As New Espirit.BusinessLayer.CLS_SucursalBAL
    ''' <summary>
    ''' Step marker written before each stage so the error messages in PreparaParametros and
    ''' CalculaManifiesto report where an exception happened.
    ''' </summary>
    Private _Paso As String

#Region "Events"
    ''' <summary>
    ''' Defines the lookup table columns, then loads groups and concepts; loading groups starts the
    ''' whole lookup cascade.
    ''' </summary>
    Private Sub NR730011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.FormNameBarStaticItem.Caption = Me.Name
        GridView1.OptionsView.ShowViewCaption = False

        ' These columns must exist before GetGrupos runs, because selecting the first group raises
        ' the events that fill these tables.
        dtTIPONOMINA.Columns.Add("Clave", Type.GetType("System.String"))
        dtTIPONOMINA.Columns.Add("Descripción", Type.GetType("System.String"))
        dtPERIODOS.Columns.Add("Periodo", Type.GetType("System.String"))

        dtCOMPANIAS.Columns.Add("Clave", Type.GetType("System.String"))
        dtCOMPANIAS.Columns.Add("Compania", Type.GetType("System.String"))

        dtEncabezado.Columns.Add("ENCABEZADO", Type.GetType("System.String"))

        ' Setting the group's ItemIndex inside GetGrupos raises EditValueChanged, which loads
        ' companies and, through them, branches, payroll types and periods.
        GetGrupos()

        GetConceptos()
    End Sub
    ''' <summary>
    ''' A new group reloads its companies and clears any previously generated results so they are
    ''' not shown against the wrong selection.
    ''' </summary>
    Private Sub LookUpEditGrupo_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LookUpEditGrupo.EditValueChanged

        GetEmpresaByGrupo()
        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing

        GridView1.OptionsView.ShowViewCaption = False

    End Sub
    ''' <summary>
    ''' A company change reloads branches and payroll types for that company; GetTipoNomina also
    ''' reloads periods.
    ''' </summary>
    Private Sub LookUpEditEmpresa_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LookUpEditEmpresa.EditValueChanged
        GetSucursal()
        GetTipoNomina()
        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing
        GridView1.OptionsView.ShowViewCaption = False
    End Sub
    ''' <summary>
    ''' Reloads periods for the chosen payroll type and clears stale result grids.
    ''' </summary>
    Private Sub LookUpEditTipoNomina_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LookUpEditTipoNomina.EditValueChanged

        GetPeriodo()

        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing

        GridView1.OptionsView.ShowViewCaption = False
    End Sub
    ''' <summary>
    ''' Generation only proceeds when the business layer reports the selected period exists; its
    ''' EXISTE column is read from the first returned row.
    ''' </summary>
    Private Sub btnGenerar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGenerar.ItemClick

        dt = m_CLS_CatalogoPeriodoBAL.VerificaExistePeriodo(LookUpEditPeriodo.EditValue.ToString.Trim)
        Dim row As DataRow
        Dim Ok As Boolean
        ' Ok starts False, so an empty or missing result is treated as a period that does not
        ' exist and shows the error.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            row = dt.Rows.Item(0)
            Ok = row("EXISTE")
        End If
        If Ok Then
            PreparaParametros()
        Else
            MessageBox.Show("No Existe Kardex " & Me.LookUpEditPeriodo.EditValue.ToString.Trim, "Calculo Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    Private Sub CheckEditSeleccionarPercepcion_Click(sender As Object, e As EventArgs) Handles CheckEditSeleccionarPercepcion.Click
        seleccionarTodo(Me.ChkListBoxPercepciones, Me.CheckEditSeleccionarPercepcion, "(Percepción)")
    End Sub
    Private Sub CheckEditSeleccionarDeduccion_Click(sender As Object, e As EventArgs) Handles CheckEditSeleccionarDeduccion.Click
        seleccionarTodo(Me.ChkListBoxDeducciones, Me.CheckEditSeleccionarDeduccion, "(Deducción)")
    End Sub
    ''' <summary>
    ''' bEnableEvents is cleared while exporting and restored in Finally, so the body runs only when
    ''' it is set and the flag is reset even after an error.
    ''' </summary>
    Private Sub btnExportar_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnExportar.ItemClick
        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                ' Appends two blank rows, a RESUMEN label row and one row per summary entry to the
                ' detail table, so the exported grid holds both detail and summary.
                If lContinua Then
                    dtManifiestoDetalle.Rows.Add(New Object() {""})
                    dtManifiestoDetalle.Rows.Add(New Object() {""})
                    ' The label and each summary description go in the ninth value position and
                    ' amounts in the tenth, placing them in the detail table's ninth and tenth
                    ' columns.
                    dtManifiestoDetalle.Rows.Add(New Object() {"", "", "", "", "", "", "", "", "RESUMEN"})
                    For Each row As DataRow In dtManifiestoResumen.Rows
                        dtManifiestoDetalle.Rows.Add(New Object() {"", "", "", "", "", "", "", "", row("DESCRIPCION").ToString(), row("IMPORTE")})
                    Next
                    GridDetalle.DataSource = dtManifiestoDetalle
                    lContinua = False
                End If
                ' Exports whatever GridDetalle currently shows, with or without the appended
                ' summary depending on lContinua.
                CLS_Excel.ExportAndOpenExcelFile(GridDetalle)
            Catch ex As Exception
                MessageBox.Show(String.Format("btnExportar_ItemClick: {0}", ex.Message))
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Clears the results and header and disables Aceptar and Exportar until the next successful
    ''' calculation enables them again.
    ''' </summary>
    Private Sub btnAceptar_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAceptar.ItemClick
        btnAceptar.Enabled = False
        btnExportar.Enabled = False
        GridDetalle.DataSource = Nothing

        GridResumen.DataSource = Nothing
        GridEncabezado.DataSource = Nothing
        LabelControl2.Text = "0"
        GridView1.OptionsView.ShowViewCaption = False

    End Sub

#End Region

#Region "Subs"

    ''' <summary>
    ''' Loads perception concepts (type P) and deduction concepts (type D) into their checked lists,
    ''' checks every item by default and sets the matching select-all boxes.
    ''' </summary>
    Private Sub GetConceptos()
        dt = m_CLS_CatalogoConceptoBAL.GetConceptosByTipo("P")
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            ChkListBoxPercepciones.DataSource = dt
            ChkListBoxPercepciones.DisplayMember = "clave_nombre"
            ChkListBoxPercepciones.ValueMember = "CLAVE_CONCEPTO"
            ChkListBoxPercepciones.CheckAll()
            CheckEditSeleccionarPercepcion.Checked = True
        Else
            MessageBox.Show("No encontre información de Percepciones", "Percepciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Reassigning dt leaves the perception list bound to the first result table, so both lists
        ' keep their own data.
        dt = m_CLS_CatalogoConceptoBAL.GetConceptosByTipo("D")
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            ChkListBoxDeducciones.DataSource = dt
            ChkListBoxDeducciones.DisplayMember = "clave_nombre"
            ChkListBoxDeducciones.ValueMember = "CLAVE_CONCEPTO"
            ChkListBoxDeducciones.CheckAll()
            CheckEditSeleccionarDeduccion.Checked = True
        Else
            MessageBox.Show("No encontre información de Deducciones", "Deducciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Fills the company lookup for the selected group and user, sorted by key; with no companies
    ''' it disables every dependent control and the generate button.
    ''' </summary>
    Private Sub GetEmpresaByGrupo()
        dt = m_CLS_CatalogoCompaniaBAL.GetCatalogoCompaniasByGrupo_Pfl_(gUSUARIO.Login.Trim, Me.LookUpEditGrupo.EditValue.Trim, "*")
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dtCOMPANIAS.Clear()
            For Each dgc_Rows As DataRow In dt.Rows
                row = dtCOMPANIAS.NewRow
                row("Clave") = dgc_Rows("CLAVE_COMPANIA").ToString.Trim
                row("Compania") = dgc_Rows("nombre_compania").ToString.Trim
                dtCOMPANIAS.Rows.Add(row)
            Next
            dtView = New DataView(dtCOMPANIAS)
            dtView.Sort = "Clave"
            LookUpEditEmpresa.Enabled = True
            Me.LookUpEditEmpresa.Properties.DataSource = dtView
            Me.LookUpEditEmpresa.Properties.DisplayMember = "Compania"
            Me.LookUpEditEmpresa.Properties.ValueMember = "Clave"
            ' Selecting the first row changes EditValue, which runs
            ' LookUpEditEmpresa_EditValueChanged and loads that company's branches and payroll
            ' types.
            LookUpEditEmpresa.ItemIndex = 0
        Else
            ' The old company key is dropped without its handler, so a later group whose first
            ' company has the same key raises EditValueChanged and loads its lists again.
            RemoveHandler LookUpEditEmpresa.EditValueChanged, AddressOf LookUpEditEmpresa_EditValueChanged
            LookUpEditEmpresa.EditValue = Nothing
            AddHandler LookUpEditEmpresa.EditValueChanged, AddressOf LookUpEditEmpresa_EditValueChanged
            dtCOMPANIAS.Clear()
            LookUpEditEmpresa.Enabled = False
            ChkListBoxSucursales.Enabled = False
            ChkListBoxSucursales.DataSource = Nothing
            LookUpEditTipoNomina.Enabled = False
            LookUpEditTipoNomina.Properties.DataSource = Nothing
            LookUpEditPeriodo.Enabled = False
            LookUpEditPeriodo.Properties.DataSource = Nothing
            ValidaBotonGenerar()
            btnAceptar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Fills the payroll type lookup for the selected company and group, selects the first type and
    ''' loads its periods; with no types it disables the type and period lookups.
    ''' </summary>
    Private Sub GetTipoNomina()
        dt = m_CLS_CatalogoTipoNominaBAL.GetCatalogoTipoNomina_(gUSUARIO.Login, Me.LookUpEditEmpresa.EditValue.ToString.Trim, Me.LookUpEditGrupo.EditValue.ToString.Trim)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dtTIPONOMINA.Clear()
            For Each dgc_Rows As DataRow In dt.Rows
                row = dtTIPONOMINA.NewRow
                row("Clave") = dgc_Rows("CLAVE_NOMINA").ToString.Trim
                row("Descripción") = dgc_Rows("descripcion").ToString.Trim
                dtTIPONOMINA.Rows.Add(row)
            Next
            dtView = New DataView(dtTIPONOMINA)
            dtView.Sort = "Clave"

            LookUpEditTipoNomina.Enabled = True
            Me.LookUpEditTipoNomina.Properties.DataSource = dtView
            Me.LookUpEditTipoNomina.Properties.DisplayMember = "Descripción"
            Me.LookUpEditTipoNomina.Properties.ValueMember = "Clave"

            ' When the first type's key equals the previous value, no EditValueChanged is raised,
            ' so the direct GetPeriodo call keeps the periods current.
            LookUpEditTipoNomina.ItemIndex = 0

            GetPeriodo()
        Else
            LookUpEditTipoNomina.Properties.DataSource = Nothing
            LookUpEditTipoNomina.Enabled = False
            LookUpEditPeriodo.Enabled = False
            LookUpEditPeriodo.Properties.DataSource = Nothing
        End If
        ' Re-evaluated on both branches because the type and period lookups may have just been
        ' enabled or disabled.
        ValidaBotonGenerar()
    End Sub

    ''' <summary>
    ''' Loads periods for the selected type, company and group, unsorted in the order returned, and
    ''' selects the first one.
    ''' </summary>
    Private Sub GetPeriodo()

        ' When the type lookup is disabled its EditValue may be Nothing, so nothing is queried and
        ' the current enable state stays as set by the caller.
        If LookUpEditTipoNomina.Enabled Then

            dt = m_CLS_CatalogoPeriodoBAL.GetPeriodo(Me.LookUpEditTipoNomina.EditValue.ToString.Trim, Me.LookUpEditEmpresa.EditValue.ToString.Trim, Me.LookUpEditGrupo.EditValue.ToString.Trim)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                dtPERIODOS.Clear()
                For Each dgc_Rows As DataRow In dt.Rows
                    row = dtPERIODOS.NewRow
                    row("Periodo") = dgc_Rows("CLAVE_PERIODO").ToString.Trim
                    dtPERIODOS.Rows.Add(row)
                Next
                dtView = New DataView(dtPERIODOS)
                LookUpEditPeriodo.Enabled = True
                Me.LookUpEditPeriodo.Properties.DataSource = dtView
                Me.LookUpEditPeriodo.Properties.DisplayMember = "Periodo"
                Me.LookUpEditPeriodo.Properties.ValueMember = "Periodo"
                LookUpEditPeriodo.ItemIndex = 0
            Else
                LookUpEditPeriodo.Enabled = False
                Me.LookUpEditPeriodo.Properties.DataSource = Nothing
            End If
            ValidaBotonGenerar()
        End If
    End Sub

    ''' <summary>
    ''' When the select-all box reads checked, every item is unchecked; otherwise every item is
    ''' checked.
    ''' </summary>
    Private Sub seleccionarTodo(clb As DevExpress.XtraEditors.CheckedListBoxControl, chkedit As DevExpress.XtraEditors.CheckEdit, TipoConcepto As String)

        If chkedit.Checked Then
            For i = 0 To clb.ItemCount - 1
                clb.SetItemChecked(i, False)
            Next
        Else
            For i = 0 To clb.ItemCount - 1
                clb.SetItemChecked(i, True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Collects the checked deductions, perceptions and branches into comma-separated fragments and
    ''' passes them to CalculaManifiesto, or reports that no concept was selected.
    ''' </summary>
    Private Sub PreparaParametros()
        Dim P1 As String = "", P2 As String = "", P3 As String = "", P4 As String = "", P5 As String = "", P6 As String = "", ValorId As String = "", Conceptos As String = ""
        Dim Companias As String = "", ClavesSucursales As String = "", Claves As String = "", claveCompania As String = "", compania As String = "", P7 As String = ""
        Dim Manifiesto As Boolean = False
        Dim PClaves As String() = Nothing
        Dim sClave As String = String.Empty
        Try
            ' Each stage sets _Paso so the Catch message names the stage that failed.
            _Paso = "1"
            Me.Cursor = Cursors.WaitCursor
            SplashScreenManager2.ShowWaitForm()
            SplashScreenManager2.SetWaitFormCaption("Espere un momento por favor...")
            SplashScreenManager2.SetWaitFormDescription("Generando Manifiesto.")
            _Paso = "2"
            For i = 0 To ChkListBoxDeducciones.ItemCount - 1
                If ChkListBoxDeducciones.GetItemChecked(i) Then
                    ' The column name is the item's display text with spaces removed, cut to 20
                    ' characters; for example "01 SUELDO BASE" becomes "01SUELDOBASE".
                    sClave = Mid(ChkListBoxDeducciones.GetItemText(i).Trim.Replace(" ", ""), 1, 20)

                    ' Fragments are prepended, so the final order is the reverse of list order,
                    ' with perceptions ahead of deductions: checked deductions A, B and then
                    ' perception C give P2 as "[C],[B],[A],".
                    P1 = "[" & sClave & "] numeric(18,2)," & P1
                    P2 = "[" & sClave & "]," & P2
                    Conceptos = sClave & "," & Conceptos
                    P3 = "0," & P3
                    P4 = "SUM([" & sClave & "])," & P4
                    ' P6 is built from deductions only, joined with "+", while P5 below holds only
                    ' perceptions.
                    P6 = "([" & sClave & "])+" & P6
                    ValorId = ChkListBoxDeducciones.GetItemValue(i).ToString.Trim & "," & ValorId
                    Manifiesto = True
                End If
            Next
            _Paso = "3"
            For i = 0 To ChkListBoxPercepciones.ItemCount - 1
                If ChkListBoxPercepciones.GetItemChecked(i) Then
                    sClave = Mid(ChkListBoxPercepciones.GetItemText(i).Trim.Replace(" ", ""), 1, 20)

                    P1 = "[" & sClave & "] numeric(18,2)," & P1
                    P2 = "[" & sClave & "]," & P2
                    Conceptos = sClave & "," & Conceptos
                    P3 = "0," & P3
                    P4 = "SUM([" & sClave & "])," & P4
                    P5 = "([" & sClave & "])+" & P5   'el P5 se usa para calcular comisiones
                    ValorId = ChkListBoxPercepciones.GetItemValue(i).ToString.Trim & "," & ValorId
                    Manifiesto = True
                End If
            Next
            '------------------------claves de Sucursales 
            _Paso = "4"
            ' Each checked branch value is split at "|": the part before goes into
            ' ClavesSucursales and the part after into Companias, each kept as a list with a
            ' trailing comma.
            For i = 0 To ChkListBoxSucursales.ItemCount - 1
                If ChkListBoxSucursales.GetItemChecked(i) Then
                    Claves = (ChkListBoxSucursales.GetItemValue(i).ToString.Trim)
                    ' A value without "|" makes the Mid length negative, which raises an exception
                    ' reported as step 4.
                    claveCompania = Mid(Claves, 1, InStr(Claves, "|") - 1)
                    compania = Mid(Claves, InStr(Claves, "|") + 1, Len(Claves))
                    ' A key is skipped when InStr finds it as a whole comma-delimited entry in the
                    ' list so far.
                    If InStr("," & ClavesSucursales, "," & claveCompania & ",") = 0 Then
                        ClavesSucursales = ClavesSucursales & claveCompania & ","
                    End If
                    If InStr("," & Companias, "," & compania & ",") = 0 Then
                        Companias = Companias & compania & ","
                    End If

                    Manifiesto = True
                End If
            Next
            ' Drops the trailing comma; when no branch was checked the list is empty, the length
            ' becomes -1 and Mid throws, reported as step 4.
            ClavesSucursales = Mid(ClavesSucursales, 1, Len(ClavesSucursales) - 1)
            Companias = Mid(Companias, 1, Len(Companias) - 1)
            _Paso = "5"
            ' Manifiesto is also set by a checked branch alone. In that case P1 is empty and
            ' the no-concept message is shown.
            If Manifiesto AndAlso P1.Length > 0 Then
                ' Each fragment ends with a comma or "+", so removing the last character leaves a
                ' clean list such as "[C],[B],[A]".
                P1 = P1.Remove(P1.Length - 1)
                P2 = P2.Remove(P2.Length - 1)
                Conceptos = Conceptos.Remove(Conceptos.Length - 1)
                P3 = P3.Remove(P3.Length - 1)
                P4 = P4.Remove(P4.Length - 1)
                ' Unless ChkIncluirTotNceros is checked, this fragment adds a condition excluding
                ' rows whose NETO is zero.
                P7 = IIf(Me.ChkIncluirTotNceros.Checked, " ", " AND NETO <> 0")
                If P5.Length > 0 Then
                    ' P5 and P6 stay empty when no perception or no deduction was checked,
                    ' respectively.
                    P5 = P5.Remove(P5.Length - 1)
                Else
                    P5 = ""
                End If
                If P6.Length > 0 Then
                    P6 = P6.Remove(P6.Length - 1)
                Else
                    P6 = ""
                End If
                ValorId = ValorId.Remove(ValorId.Length - 1)

                ' Arguments are matched by position to CalculaManifiesto's parameter list, not by
                ' name.
                CalculaManifiesto(P1, P2, P3, P4, P5, P6, ValorId, P7, Conceptos, ClavesSucursales.Trim, Companias.Trim)
            Else
                MessageBox.Show("No selecciono ningun concepto", "Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            SplashScreenManager2.SetWaitFormDescription("Proceso terminado.")
            SplashScreenManager2.CloseWaitForm()
            ' The wait form is closed here before the message so it does not stay over the dialog.
            MessageBox.Show("NR730011.PreparaParametros (" & _Paso.Trim & "): " & ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            ' The inner Try ignores any error from closing the wait form a second time after the
            ' Catch already closed it.
            Try
                SplashScreenManager2.SetWaitFormDescription("Proceso terminado.")
                SplashScreenManager2.CloseWaitForm()
            Catch aex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Requests three tables from the business layer with the same fragments and reshapes the
    ''' detail grid: the header sets the caption, zero-sum concept columns can be hidden, column
    ''' widths and formats are set, and the summary is copied into its own grid.
    ''' </summary>
    Private Sub CalculaManifiesto(ByVal P1 As String, ByVal P2 As String, ByVal P3 As String, ByVal P4 As String, ByVal P5 As String, ByVal P6 As String, ByVal P7 As String, ByVal filtro As String, Conceptos As String, ClavesEmpresas As String, ClavesSucursales As String)
        Try
            Dim Consecutivo As String = String.Empty
            ' Clears previous results and grid columns first, so binding a new detail table
            ' regenerates the grid's columns from scratch.
            dtAuxRes.Rows.Clear()
            GridDetalle.DataSource = Nothing
            GridResumen.DataSource = Nothing
            GridView1.Columns.Clear()
            GridView2.Columns.Clear()
            LabelControl2.Text = "0"
            dtManifiestoResumen = Nothing
            dtManifiestoDetalle = Nothing
            dtEncabezado = Nothing
            _Paso = "1"
            ' The mode letter selects the result: "D" fills the detail table, "R" the summary and
            ' "E" the header.
            dtManifiestoDetalle = m_CLS_ManifiestoBAL.CalculaManifiesto(Me.LookUpEditGrupo.EditValue, ClavesEmpresas.Trim, Me.LookUpEditTipoNomina.EditValue, Me.LookUpEditPeriodo.EditValue, "D", P1, P2, P3, P4, P5, P6, P7, filtro, ClavesSucursales.Trim())
            _Paso = "2"
            dtManifiestoResumen = m_CLS_ManifiestoBAL.CalculaManifiesto(Me.LookUpEditGrupo.EditValue, ClavesEmpresas.Trim, Me.LookUpEditTipoNomina.EditValue, Me.LookUpEditPeriodo.EditValue, "R", P1, P2, P3, P4, P5, P6, P7, filtro, ClavesSucursales.Trim())
            _Paso = "3"
            dtEncabezado = m_CLS_ManifiestoBAL.CalculaManifiesto(Me.LookUpEditGrupo.EditValue, ClavesEmpresas.Trim, Me.LookUpEditTipoNomina.EditValue, Me.LookUpEditPeriodo.EditValue, "E", P1, P2, P3, P4, P5, P6, P7, filtro, ClavesSucursales.Trim())
            _Paso = "4"
            ' The caption joins TITULO from the first two header rows. A header with only one row
            ' shows only that title.
            If dtEncabezado IsNot Nothing AndAlso dtEncabezado.Rows.Count <> 0 Then
                GridView1.OptionsView.ShowViewCaption = True
                GridView1.ViewCaption = dtEncabezado.Rows(0)("TITULO") + If(dtEncabezado.Rows.Count > 1, vbCrLf + dtEncabezado.Rows(1)("TITULO"), "")
            Else
                GridView1.OptionsView.ShowViewCaption = False
                GridView1.ViewCaption = String.Empty
            End If
            If dtManifiestoDetalle IsNot Nothing AndAlso dtManifiestoDetalle.Rows.Count > 0 Then
                ' Shows one less than the number of detail rows.
                LabelControl2.Text = dtManifiestoDetalle.Rows.Count - 1
                Dim Columnas As String = ""
                Dim Split As String() = Nothing


                ' Unless ChkIncluirColumnNceros is checked, every column outside the fixed
                ' identification and total columns whose sum is zero is removed from the detail
                ' table.
                If ChkIncluirColumnNceros.Checked = False Then
                    For Each Col As DataColumn In dtManifiestoDetalle.Columns
                        Select Case Col.ColumnName
                            Case "CLAVE", "NOMBRE DEL TRABAJADOR", "DEPTO_CLAVE", "DEPTO_DESCRIPCION", "BANCO", "NOMBREBANCO", "CUENTA", "TARJETA", "RFC", "CURP", "NETO", "BANCO SAT", "BANCO DESCRIPCION", "COMISION %", "COMISION"
                            Case Else
                                ' An aggregate in a DataTable filter is evaluated over the whole
                                ' table, so Select returns every row when the column sums to zero
                                ' and none otherwise.
                                Dim Cols As DataRow() = dtManifiestoDetalle.Select("SUM([" & Col.ColumnName & "]) = 0")
                                If Cols.Length > 0 Then
                                    Columnas &= Col.ColumnName & "°|°"
                                End If
                        End Select
                    Next
                    ' Names are collected first and removed after the loop, since the column
                    ' collection cannot change while being enumerated. The trailing separator
                    ' leaves an empty last element, so "A°|°B°|°" splits into three parts and only
                    ' the first two are removed.
                    Split = Strings.Split(Columnas, "°|°")
                    For i = 0 To Split.Length - 2
                        dtManifiestoDetalle.Columns.Remove(Split(i))
                    Next
                End If
                GridDetalle.DataSource = dtManifiestoDetalle

                ' Grid column i is matched to table column i, relying on the grid's generated
                ' columns following the table's order; unnamed columns are concept amounts and get
                ' numeric formatting.
                For i = 0 To dtManifiestoDetalle.Columns.Count - 1
                    Dim cName As String = dtManifiestoDetalle.Columns(i).ColumnName
                    Select Case cName
                        Case "CLAVE", "DEPTO_CLAVE", "BANCO", "CUENTA", "TARJETA", "BANCO SAT"
                            GridView1.Columns(i).Width = 80
                        Case "NOMBRE DEL TRABAJADOR"
                            GridView1.Columns(i).Width = 300
                        Case "RFC"
                            GridView1.Columns(i).Width = 100
                        Case "CURP", "DEPTO_DESCRIPCION", "NOMBREBANCO", "BANCO DESCRIPCION"
                            GridView1.Columns(i).Width = 150
                        Case Else
                            GridView1.Columns(i).Width = 80
                            GridView1.Columns(i).DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    End Select
                Next
                '-----Resumen-----------------------------
                If dtManifiestoResumen IsNot Nothing AndAlso dtManifiestoResumen.Rows.Count > 0 Then
                    ' dtAuxRes keeps its two columns across calculations; only its rows are
                    ' cleared at the start, so columns are added only the first time.
                    If dtAuxRes.Columns.Count = 0 Then
                        With dtAuxRes.Columns
                            .Add("DESCRIPCION")
                            .Add("$ IMPORTE")
                        End With
                    End If
                    GridView2.OptionsBehavior.Editable = False
                    For Each row As DataRow In dtManifiestoResumen.Rows
                        With dtAuxRes.Rows
                            .Add(New Object() {row("DESCRIPCION").ToString.Trim, row("IMPORTE")})
                        End With
                        GridResumen.DataSource = dtAuxRes
                    Next
                End If

                ' Enables export and Aceptar and marks the summary as not yet appended to the
                ' detail.
                lContinua = True
                btnExportar.Enabled = True
                btnAceptar.Enabled = True
            Else
                MessageBox.Show("No encontre información para generar manifiesto", "Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("NR730011.CalculaManifiesto (" & _Paso.Trim & "): " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Loads groups into the group lookup and selects the first, which starts the company cascade
    ''' through EditValueChanged.
    ''' </summary>
    Private Sub GetGrupos()
        dtGRUPOS = m_CLS_GrupoBAL.GetGrupo()
        If dtGRUPOS IsNot Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then

            Me.LookUpEditGrupo.Enabled = True
            Me.LookUpEditGrupo.Properties.DataSource = dtGRUPOS
            Me.LookUpEditGrupo.Properties.DisplayMember = "Nombre"
            Me.LookUpEditGrupo.Properties.ValueMember = "Clave"
            Me.LookUpEditGrupo.ItemIndex = 0

        Else
            MessageBox.Show("No encontre información de Grupos", "Grupos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Builds a fresh branch table sorted by description for the selected company and checks every
    ''' branch by default; with no branches it disables the list and clears results.
    ''' </summary>
    Private Sub GetSucursal()
        dtAux = New DataTable
        dtAux.Columns.Add("Clave", Type.GetType("System.String"))
        dtAux.Columns.Add("Descripción", Type.GetType("System.String"))
        ChkListBoxSucursales.DataSource = Nothing
        dt = m_CLS_SucursalBAl.GetCatalogoSucursalTodoByEmpresa(Me.LookUpEditEmpresa.EditValue.ToString.Trim)


        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dtAux.Clear()
            For Each dgc_Rows As DataRow In dt.Rows
                row = dtAux.NewRow
                row("Clave") = dgc_Rows("CLAVE_SUCURSAL").ToString.Trim
                row("Descripción") = dgc_Rows("CLAVE_NOMBRE").ToString.Trim
                dtAux.Rows.Add(row)
            Next
            dtView = New DataView(dtAux)
            dtView.Sort = "Descripción"
            ChkListBoxSucursales.Enabled = True
            ChkListBoxSucursales.DataSource = dtView
            ChkListBoxSucursales.DisplayMember = "Descripción"
            ChkListBoxSucursales.ValueMember = "Clave"
            ChkListBoxSucursales.CheckAll()
            CheckEditSeleccionarSucursales.Checked = True
        Else
            ChkListBoxSucursales.Enabled = False
            ChkListBoxSucursales.DataSource = Nothing

            GridDetalle.DataSource = Nothing
            GridResumen.DataSource = Nothing
            GridView1.OptionsView.ShowViewCaption = False
        End If
        ValidaBotonGenerar()
    End Sub

    ''' <summary>
    ''' Toggles every branch using the same rule as the concept select-all boxes.
    ''' </summary>
    Private Sub CheckEditSeleccionarSucursales_Click(sender As Object, e As EventArgs) Handles CheckEditSeleccionarSucursales.Click

        seleccionarTodo(Me.ChkListBoxSucursales, Me.CheckEditSeleccionarSucursales, "")
    End Sub

    ''' <summary>
    ''' Generation is allowed only while the branch list, payroll type lookup and period lookup are
    ''' all enabled; any disabled one turns the button off.
    ''' </summary>
    Private Sub ValidaBotonGenerar()

        btnGenerar.Enabled = True
        If ChkListBoxSucursales.Enabled = False Or LookUpEditTipoNomina.Enabled = False Or LookUpEditPeriodo.Enabled = False Then
            btnGenerar.Enabled = False
        End If
    End Sub

#End Region

End Class
