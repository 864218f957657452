' Lets the user pick a company, payroll type, date range, branches, worker types, absence types
' and a grouping, and turns those choices into a SQL condition string that loads matching workers
' into two grids: dtgTrab2 holds the included workers and dtgTrab1 the excluded ones. Buttons move
' rows between the two tables. On accept, the included worker keys are written through a stored
' procedure, a second procedure prepares the period's data, and a detailed or statistical report
' opens in CR_VISOR. FiltraPorEmpresa must run before FiltraTrabajadores, because it sets
' FiltroEmpresa and the catalogs that the filter reads. The lContinua flag keeps change events
' from refiltering until setup has finished.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.REPRH
''' <summary>
''' Report criteria form. Its state lives in the catalog tables, the filter strings and the two
''' worker tables bound to dtgTrab1 and dtgTrab2.
''' </summary>
Public Class NR000010
    Inherits System.Windows.Forms.Form

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    ''' <summary>
    ''' Per-company catalogs loaded by FiltraPorEmpresa. Departments, cost centres and positions are
    ''' swapped into chkAgrupado depending on the grouping chosen.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtAUSENTISMO As DataTable
    Public cmbOpcionSeleccionada As String = ""
    ''' <summary>
    ''' Condition string rebuilt by FiltraTrabajadores and passed to GetTrabajadoresByAusentismos.
    ''' </summary>
    Dim CadenaFiltro As String

    ''' <summary>
    ''' Stays False until the company catalog returns at least one row. Every change handler checks
    ''' it, so events raised while controls are being filled during setup do not query, and a user
    ''' with no companies never triggers a query.
    ''' </summary>
    Dim lContinua As Boolean = False

    ''' <summary>
    ''' Company key taken from cmbEmpresa.SelectedValue. It is used by the catalog queries, the
    ''' worker query and both report procedures.
    ''' </summary>
    Dim FiltroEmpresa As String

    Dim CadenaCvesAusentismos As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' All setup is delegated to SetCatalogosGenerales_.
    ''' </summary>
    Private Sub NR000010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim cmb As New ComboBox

        SetCatalogosGenerales_()

    End Sub

    ''' <summary>
    ''' Styles both grids, then loads the companies allowed for the login. With at least one company
    ''' it enables the inputs, loads that company's catalogs and only then sets lContinua. With none
    ''' it disables every input, so no report can be requested.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()


        SetTableStyle1_()
        SetTableStyle2_()

        cmbOperacion.SelectedIndex = 0

        lblIncidencia.Visible = True
        txtIncidencia.Visible = True

        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

        '***** cambio por que si no tiene configurado el acceso salta marca
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting the first company can raise SelectedIndexChanged, but the handler ignores
            ' it because lContinua is False. FiltraPorEmpresa therefore runs once, explicitly,
            ' below.
            cmbEmpresa.SelectedIndex = 0


            cmbEmpresa.Enabled = True
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            cmbOperacion.Enabled = True
            dtpFechaIni.Enabled = True
            dtpFechaFin.Enabled = True
            chkbSoloResumen.Enabled = True
            txtClave.Enabled = True
            btnAceptar.Enabled = True
            btnSeleccion1.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnCargaTodos.Enabled = True
            btnCargaUno.Enabled = True
            btnQuitaUno.Enabled = True
            btnQuitaTodos.Enabled = True
            cmbAgrupar.Enabled = True

            ' Must run before lContinua is set, so the catalog and date changes it makes do not
            ' each trigger a refilter.
            FiltraPorEmpresa()

            lContinua = True
        Else
            ' No company access: every input stays disabled, and lContinua stays False for the
            ' life of the form.
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            cmbOperacion.Enabled = False
            dtpFechaIni.Enabled = False
            dtpFechaFin.Enabled = False
            chkbSoloResumen.Enabled = False
            txtClave.Enabled = False
            btnAceptar.Enabled = False
            btnSeleccion1.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnCargaTodos.Enabled = False
            btnCargaUno.Enabled = False
            btnQuitaUno.Enabled = False
            btnQuitaTodos.Enabled = False
            cmbAgrupar.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control in tab order, as Tab would.
    ''' </summary>
    Private Sub NR000010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Return Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Index 0 of cmbOperacion gives the detailed report; any other index gives the statistical
    ''' one.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If cmbOperacion.SelectedIndex = 0 Then
            Operacion_Detallado()
        Else
            Operacion_Estadistico()
        End If
    End Sub

    ''' <summary>
    ''' Runs on one connection in order: clear the criteria with operation C, insert each included
    ''' worker with operation I, prepare data with the P1 procedure, then open report NR000010_R.
    ''' Any failure stops the sequence, and the error is shown in a message box.
    ''' </summary>
    Private Sub Operacion_Detallado()

        Dim Reporte As NR000010_R
        Dim visor As CR_VISOR
        Dim sRutaPlantilla As String

        Dim sFiltro As String = ""
        Dim total As Integer

        Dim cxn As SqlConnection
        Dim cmm As SqlCommand
        Dim result, sCancel As String

        Dim regs As Integer

        Dim CheckItems As CheckedListBox.CheckedItemCollection

        Dim SoloResumen As String
        Dim row As DataRow

        Dim CteBuscar As String

        ''**** INVOCA A CRITERIOS DE BUSQUEDA
        '----------consulta los criterios de busqueda

        Try

            ' The report parameter expects the text SI or NO rather than a Boolean.
            SoloResumen = IIf(chkbSoloResumen.Checked, "SI", "NO")

            ' Both buttons stay disabled until the Finally block runs. Because the viewer is
            ' modal, that happens only after the viewer closes.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor


            ''***** rutina a usar con sqls----->
            '----------inserta los criterios en tabla
            sFiltro = ""

            cxn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cxn.Open()

            cmm = New SqlCommand
            cmm.Connection = cxn
            ' CommandTimeout is in seconds, so the procedures may run for a long time before
            ' ADO.NET gives up.
            cmm.CommandTimeout = 30000

            '----------Elimina la tabla temporal de criterios
            cmm.CommandType = CommandType.StoredProcedure
            ' Operation C with an empty worker key clears the previously stored worker list before
            ' the new one is inserted.
            cmm.CommandText = "sp_rpt_AusentismosCreaDatosGeneralesP0_"
            cmm.Parameters.Add("@operacion", "C")
            cmm.Parameters.Add("@clave_trabajador", "")
            regs = cmm.ExecuteNonQuery()
            cmm.Parameters.Clear()

            ' Only rows still in the included table are sent. Workers moved out with the Quita
            ' buttons are left out. The Rows collection is read directly, so the view's sort order
            ' does not matter here.
            For Each row In CType(dtgTrab2.DataSource, DataTable).Rows
                CteBuscar = row("CLAVE_TRABAJADOR")
                '----------inserta los criterios en tabla
                cmm.CommandType = CommandType.StoredProcedure
                ' The same command object is reused for every worker. Parameters.Clear after each
                ' call is what keeps a second @operacion and @clave_trabajador from piling up on
                ' the next iteration.
                cmm.CommandText = "sp_rpt_AusentismosCreaDatosGeneralesP0_"
                cmm.Parameters.Add("@operacion", "I")
                cmm.Parameters.Add("@clave_trabajador", CteBuscar)
                regs = cmm.ExecuteNonQuery()
                cmm.Parameters.Clear()
            Next


            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_rpt_AusentismosCreaDatosGeneralesP1_"
            cmm.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim())
            cmm.Parameters.Add("@TIPONOMINA", cmbNomina.SelectedValue) '** poner tipo de nomina
            cmm.Parameters.Add("@FECHA_I", dtpFechaIni.Value)
            cmm.Parameters.Add("@FECHA_F", dtpFechaFin.Value)
            ' Holds the checked absence keys from the last FiltraTrabajadores call, so it must
            ' have run at least once before this point.
            cmm.Parameters.Add("@AUSENTISMOS", CadenaCvesAusentismos.Trim())
            ' An empty box sends 0, and "3" sends 3. A number too large for Integer makes CInt
            ' throw, and the Catch reports it.
            cmm.Parameters.Add("@totalIncidencia", CInt(IIf(txtIncidencia.Text.Trim() <> "", txtIncidencia.Text, "0")))

            regs = cmm.ExecuteNonQuery()
            cmm.Parameters.Clear()


            '----------invoca al reporte

            Reporte = New LORVAVEX.NR000010_R


            '----------Asigna valores a los parametros del CR
            Reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            ' Passed uppercased and trimmed, e.g. SI or NO, so the report can compare it as text.
            Reporte.SetParameterValue("@SoloResumen", SoloResumen.Trim().ToUpper())

            visor = New CR_VISOR
            ' Logon information is applied to the report before it becomes the viewer's source.
            visor.ReporteLogon(Reporte)
            visor.crvVisor.ReportSource = Reporte
            ' The form is blocked here until the user closes the viewer.
            visor.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Operacion_Detallado  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

            ' A local that was never assigned is Nothing in VB, so these checks cover a failure
            ' before the connection or command was created.
            If Not cxn Is Nothing Then cxn.Close()
            If Not cmm Is Nothing Then cmm.Dispose()
            If Not cxn Is Nothing Then cxn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as Operacion_Detallado, except that the preparation step is P2, which takes no
    ''' absence list or incidence count, and the report is NR000011_R.
    ''' </summary>
    Private Sub Operacion_Estadistico()

        Dim Reporte As NR000011_R
        Dim visor As CR_VISOR
        Dim sRutaPlantilla As String

        Dim sFiltro As String = ""
        Dim total As Integer

        Dim cxn As SqlConnection
        Dim cmm As SqlCommand
        Dim result, sCancel As String

        Dim regs As Integer

        Dim CheckItems As CheckedListBox.CheckedItemCollection

        Dim SoloResumen As String
        Dim row As DataRow

        Dim CteBuscar As String

        ''**** INVOCA A CRITERIOS DE BUSQUEDA
        '----------consulta los criterios de busqueda

        Try

            SoloResumen = IIf(chkbSoloResumen.Checked, "SI", "NO")

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor


            ''***** rutina a usar con sqls----->
            '----------inserta los criterios en tabla
            sFiltro = ""

            cxn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cxn.Open()

            cmm = New SqlCommand
            cmm.Connection = cxn
            cmm.CommandTimeout = 30000

            '----------Elimina la tabla temporal de criterios
            cmm.CommandType = CommandType.StoredProcedure
            cmm.CommandText = "sp_rpt_AusentismosCreaDatosGeneralesP0_"
            cmm.Parameters.Add("@operacion", "C")
            cmm.Parameters.Add("@clave_trabajador", "")
            regs = cmm.ExecuteNonQuery()
            cmm.Parameters.Clear()

            For Each row In CType(dtgTrab2.DataSource, DataTable).Rows
                CteBuscar = row("CLAVE_TRABAJADOR")
                '----------inserta los criterios en tabla
                cmm.CommandType = CommandType.StoredProcedure
                cmm.CommandText = "sp_rpt_AusentismosCreaDatosGeneralesP0_"
                cmm.Parameters.Add("@operacion", "I")
                cmm.Parameters.Add("@clave_trabajador", CteBuscar)
                regs = cmm.ExecuteNonQuery()
                cmm.Parameters.Clear()
            Next


            cmm.CommandType = CommandType.StoredProcedure
            ' No absence keys are sent here. In this mode FiltraTrabajadores also widens the
            ' absence condition to any non-empty key.
            cmm.CommandText = "sp_rpt_AusentismosEstCreaDatosGeneralesP2_"
            cmm.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim())
            cmm.Parameters.Add("@TIPONOMINA", cmbNomina.SelectedValue) '** poner tipo de nomina
            cmm.Parameters.Add("@FECHA_I", dtpFechaIni.Value)
            cmm.Parameters.Add("@FECHA_F", dtpFechaFin.Value)
            regs = cmm.ExecuteNonQuery()
            cmm.Parameters.Clear()


            '----------invoca al reporte

            Reporte = New LORVAVEX.NR000011_R


            '----------Asigna valores a los parametros del CR
            Reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            Reporte.SetParameterValue("@SoloResumen", SoloResumen.Trim().ToUpper())

            visor = New CR_VISOR
            visor.ReporteLogon(Reporte)
            visor.crvVisor.ReportSource = Reporte
            visor.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Operacion_Estadistico  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

            If Not cxn Is Nothing Then cxn.Close()
            If Not cmm Is Nothing Then cmm.Dispose()
            If Not cxn Is Nothing Then cxn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Binds a catalog table to a checklist by display and value column. Callers that want every
    ''' item checked call CheckListItems_ afterwards.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' One handler serves all four toggle buttons: it maps the clicked button to its checklist and
    ''' then refilters straight away.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click, btnSeleccion1.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ElseIf sender Is btnSeleccion1 Then
            selecdeselec(chkAusentismos, btnSeleccion1, 1)
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Toggles a whole list using the button caption as its state. If nothing is checked or the
    ''' caption starts with S, it checks every item and replaces each capital S with Des, so "Sel"
    ''' becomes "Desel". Otherwise it unchecks all items and reverses the caption. The Replace is
    ''' case-sensitive.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim InicialBoton As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or InicialBoton = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets both CheckState and Checked for each index. An empty list is left as it is.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim indice As Integer
        For indice = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(indice, CheckState.Checked)
            chkList.SetItemChecked(indice, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim indice As Integer
        For indice = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(indice, CheckState.Unchecked)
            chkList.SetItemChecked(indice, False)
        Next
    End Sub

    ''' <summary>
    ''' The catalog shown in chkAgrupado is chosen by the combo's text, starting fully checked. Any
    ''' other grouping empties the checks and disables the list. This handler does not refilter; the
    ''' worker grids update on the next FiltraTrabajadores call, for example when a checklist loses
    ''' focus.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            ' Puts the caption in its Des form to match the all-checked list, so the next toggle
            ' unchecks.
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        ' Recorded for every choice, including groupings that disable the list, because both
        ' reports receive it.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()
    End Sub

    ''' <summary>
    ''' Adds one read-only column, mapped to CLAVE_TRABAJADOR, to the grid's first table style. If
    ''' the grid has no style at index 0, the exception is shown in a message box. Run once only,
    ''' since a second call would add a duplicate column.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Try

            Dim cts As DataGridTableStyle = dtgTrab1.TableStyles(0)
            Dim cexcelea As DataGridTextBoxColumn

            cexcelea = New DataGridTextBoxColumn
            cexcelea.MappingName = "CLAVE_TRABAJADOR"
            cexcelea.HeaderText = "Trabajador"
            cexcelea.Alignment = HorizontalAlignment.Left
            cexcelea.Width = 92
            cexcelea.NullText = ""
            '***************************
            cts.GridColumnStyles.Add(cexcelea)

            cts.ReadOnly = True
            cts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same column setup as SetTableStyle1_, applied to the included-workers grid dtgTrab2.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Try

            Dim cts As DataGridTableStyle = dtgTrab2.TableStyles(0)
            Dim cexcelea As DataGridTextBoxColumn

            cexcelea = New DataGridTextBoxColumn
            cexcelea.MappingName = "CLAVE_TRABAJADOR"
            cexcelea.HeaderText = "Trabajador"
            cexcelea.Alignment = HorizontalAlignment.Left
            cexcelea.Width = 92
            cexcelea.NullText = ""
            '***************************
            cts.GridColumnStyles.Add(cexcelea)

            cts.ReadOnly = True
            cts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one condition each for absences, branches, worker types and grouping, joins them with
    ''' AND, and appends the personnel and payroll conditions. It then reloads the workers. All
    ''' results go to the included grid and an empty copy goes to the excluded grid, which discards
    ''' any manual moves made earlier.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Dim dtCON As DataTable
        Dim dtSIN As DataTable

        Dim strMiCampo As String = "T.cve111"
        Dim strSucursales As String
        Dim strAusentismos As String
        Dim strAgrupadores As String
        Dim strTipoTrabajador As String
        Dim contador As Integer
        Dim CheckItems As CheckedListBox.CheckedItemCollection
        Dim strClave As String

        'FILTRA SELECCIONADOS
        CheckItems = chkSucursales.CheckedItems
        ' With branches 01 and 03 checked this yields (T.cve111 in ('01','03')). With none checked
        ' it yields in (''), which only matches an empty key.
        If CheckItems.Count > 0 Then
            strSucursales = "(" & strMiCampo & " in ("
            For contador = 0 To CheckItems.Count - 1
                ' Selecting each checked item and reading SelectedValue gets that item's
                ' ValueMember key. This changes the list's selection, and the last checked item is
                ' left selected.
                chkSucursales.SelectedItem = CheckItems(contador)
                strClave = chkSucursales.SelectedValue.ToString.Trim
                strSucursales = strSucursales & "'" & strClave & "'"
                If contador < CheckItems.Count - 1 Then strSucursales = strSucursales & ","
            Next
            strSucursales += "))"
        Else
            strSucursales = "(" & strMiCampo & " in (''))"
        End If


        '-----------------AUSENTISMOS--------------------
        strMiCampo = "DA.cve147"
        CheckItems = chkAusentismos.CheckedItems
        If CheckItems.Count > 0 Then
            strAusentismos = "(" & strMiCampo & " in ("
            For contador = 0 To CheckItems.Count - 1
                chkAusentismos.SelectedItem = CheckItems(contador)
                strClave = chkAusentismos.SelectedValue.ToString.Trim
                strAusentismos = strAusentismos & "'" & strClave & "'"
                If contador < CheckItems.Count - 1 Then strAusentismos = strAusentismos & ","
            Next
            strAusentismos += "))"
        Else
            strAusentismos = "(" & strMiCampo & " in (''))"
        End If
        ' The statistical mode ignores the checked absences and accepts any record whose absence
        ' key is not empty.
        If cmbOperacion.SelectedIndex = 1 Then 'estadistico
            strAusentismos = "(" & strMiCampo & " <> '')" 'se usa para u filtro
        End If

        ' The same checked keys are listed again without the column prefix, because the detailed
        ' procedure takes them as its own parameter.
        CheckItems = chkAusentismos.CheckedItems
        If CheckItems.Count > 0 Then
            CadenaCvesAusentismos = "("
            For contador = 0 To CheckItems.Count - 1
                chkAusentismos.SelectedItem = CheckItems(contador)
                strClave = chkAusentismos.SelectedValue.ToString.Trim
                CadenaCvesAusentismos = CadenaCvesAusentismos & "'" & strClave & "'"
                If contador < CheckItems.Count - 1 Then CadenaCvesAusentismos = CadenaCvesAusentismos & ","
            Next
            CadenaCvesAusentismos += ")"
        Else
            CadenaCvesAusentismos = "('')"
        End If
        If cmbOperacion.SelectedIndex = 1 Then 'estadistico
            CadenaCvesAusentismos = "('')" 'se usa para su procedimiento
        End If

        'FILTRA TIPO TRABAJADOR
        strMiCampo = "T.cve329"
        'FILTRA SELECCIONADOS
        CheckItems = chkTipoTrabajador.CheckedItems
        If CheckItems.Count > 0 Then
            strTipoTrabajador = "(" & strMiCampo & " in ("
            For contador = 0 To CheckItems.Count - 1
                chkTipoTrabajador.SelectedItem = CheckItems(contador)
                strClave = chkTipoTrabajador.SelectedValue.ToString.Trim
                strTipoTrabajador += "'" & strClave & "'"
                If contador < CheckItems.Count - 1 Then strTipoTrabajador += ","
            Next
            strTipoTrabajador += "))"
        Else
            strTipoTrabajador = "(" & strMiCampo & " in (''))"
        End If

        ' This mapping is by index, while the catalog in chkAgrupado is chosen by text in
        ' cmbAgrupar_SelectedIndexChanged. The combo's item order must keep the two aligned.
        If cmbAgrupar.SelectedIndex = 0 Then
            strMiCampo = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            strMiCampo = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            strMiCampo = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            strMiCampo = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            strMiCampo = "T.cve340"
        End If
        ' Only indices 0 to 2 limit the rows by the checked grouping keys. Indices 3 and 4 just
        ' require a non-empty value in their column.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            CheckItems = chkAgrupado.CheckedItems
            If CheckItems.Count > 0 Then
                strAgrupadores = "(" & strMiCampo & " in ("
                For contador = 0 To CheckItems.Count - 1
                    chkAgrupado.SelectedItem = CheckItems(contador)
                    strClave = chkAgrupado.SelectedValue.ToString.Trim
                    strAgrupadores += "'" & strClave & "'"
                    If contador < CheckItems.Count - 1 Then strAgrupadores += ","
                Next
                strAgrupadores += "))"
            Else
                strAgrupadores = "(" & strMiCampo & " in (''))"
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then 'sucursal
            strAgrupadores = "(" & strMiCampo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'general
            strAgrupadores = "(" & strMiCampo & " <> '')"
        End If

        ' Example result: (DA.cve147 in ('01')) AND (T.cve111 in ('03')) AND (T.cve329 in ('A'))
        ' AND (T.cve109 in ('10')).
        CadenaFiltro = strAusentismos & " AND " & strSucursales & " AND " & strTipoTrabajador & " AND " & strAgrupadores

        ' Index 0 requires SI and index 1 requires NO. Index 2, the both option set in
        ' FiltraPorEmpresa, adds no condition.
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaFiltro += " AND (T.cve343 = 'SI') "
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaFiltro += " AND (T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaFiltro += " "
        End If

        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaFiltro += " "
        Else
            CadenaFiltro += " AND (N.cve116 = '" & cmbNomina.SelectedValue & "') "
        End If

        '‘‘‘‘‘‘‘‘‘‘‘'‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘'‘‘‘‘‘‘‘‘‘‘‘
        '‘‘‘‘‘‘‘‘‘‘‘'‘‘‘‘‘‘‘‘‘TRABAJADOREs‘‘‘‘‘‘‘‘'‘‘‘‘‘‘‘‘‘‘‘
        '‘‘‘‘‘‘‘‘‘‘‘'‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘‘

        dtCON = CLS_CATALOGOS.GetTrabajadoresByAusentismos(FiltroEmpresa.Trim(), dtpFechaIni.Value, dtpFechaFin.Value, CadenaFiltro.Trim())

        ' Both views sort by key, and AllowNew False keeps the grids from showing a blank new row.
        dtCON.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtCON.DefaultView.AllowNew = False
        ' Clone copies the schema but not the rows, so the excluded grid starts empty with the
        ' same columns and can accept rows moved back into it.
        dtSIN = dtCON.Clone
        dtSIN.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtSIN.DefaultView.AllowNew = False

        dtgTrab1.DataSource = dtSIN
        dtgTrab2.DataSource = dtCON

        ' The count is of included workers, the same rows that are sent to the report procedures.
        Label11.Text = "Empleados: " & dtCON.Rows.Count

    End Sub

    ''' <summary>
    ''' Moves rows from excluded to included one at a time, always taking the binding manager's
    ''' current row. The loop bound is fixed at the starting row count, and that count includes rows
    ''' hidden by the txtClave filter. Since the filter is cleared after the first move, every row
    ''' ends up moved.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click

        Dim dtSin As DataTable
        Dim dtCon As DataTable

        Dim drSin As DataRow

        Dim bmSin As BindingManagerBase

        Try
            dtSin = CType(dtgTrab1.DataSource, DataTable)
            dtCon = CType(dtgTrab2.DataSource, DataTable)


            Dim i As Integer
            For i = 1 To dtSin.Rows.Count
                If Not dtSin Is Nothing AndAlso dtSin.Rows.Count > 0 Then
                    bmSin = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    drSin = CType(bmSin.Current, DataRowView).Row
                    ' ImportRow copies the row into the other table and Remove deletes the
                    ' original, so each worker is in exactly one of the two tables.
                    dtCon.ImportRow(drSin)
                    dtSin.Rows.Remove(drSin)
                    dtSin.DefaultView.RowFilter = ""
                End If
            Next

            Label11.Text = "Empleados: " & dtCon.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Moves only the row under the excluded grid's cursor. Clearing txtClave then resets that
    ''' grid's filter through txtClave_TextChanged.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim dtSin As DataTable
        Dim dtCon As DataTable

        Dim drSin As DataRow

        Dim bmSin As BindingManagerBase

        Try
            dtSin = CType(dtgTrab1.DataSource, DataTable)
            dtCon = CType(dtgTrab2.DataSource, DataTable)

            If Not dtSin Is Nothing AndAlso dtSin.Rows.Count > 0 Then
                bmSin = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                drSin = CType(bmSin.Current, DataRowView).Row
                dtCon.ImportRow(drSin)
                dtSin.Rows.Remove(drSin)
                dtSin.DefaultView.RowFilter = ""
            End If
            txtClave.Text = ""
            Label11.Text = "Empleados: " & dtCon.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Moves the current row of the included grid back to the excluded table. The binding manager
    ''' is looked up with dtgTrab2's source, so it tracks that grid's position.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Dim dtSin As DataTable
        Dim dtCon As DataTable

        Dim drCon As DataRow

        Dim bmCon As BindingManagerBase

        Try
            dtSin = CType(dtgTrab1.DataSource, DataTable)
            dtCon = CType(dtgTrab2.DataSource, DataTable)

            If Not dtCon Is Nothing AndAlso dtCon.Rows.Count > 0 Then
                bmCon = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                drCon = CType(bmCon.Current, DataRowView).Row
                dtSin.ImportRow(drCon)
                dtCon.Rows.Remove(drCon)
            End If
            Label11.Text = "Empleados: " & dtCon.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Reverse of btnCargaTodos_Click. The loop bound is fixed at the starting count, and each pass
    ''' moves the current included row.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Dim dtSin As DataTable
        Dim dtCon As DataTable

        Dim drCon As DataRow

        Dim bmCon As BindingManagerBase

        Try
            dtSin = CType(dtgTrab1.DataSource, DataTable)
            dtCon = CType(dtgTrab2.DataSource, DataTable)

            Dim i As Integer
            For i = 1 To dtCon.Rows.Count

                If Not dtCon Is Nothing AndAlso dtCon.Rows.Count > 0 Then
                    bmCon = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    drCon = CType(bmCon.Current, DataRowView).Row
                    dtSin.ImportRow(drCon)
                    dtCon.Rows.Remove(drCon)
                End If

            Next

            Label11.Text = "Empleados: " & dtCon.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Shows only excluded workers whose key starts with the typed text, e.g. 12 shows 120 and
    ''' 1250, and highlights the first match when there is one.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim dtSin As DataTable
        Dim iTemp As Integer

        Try

            dtSin = CType(dtgTrab1.DataSource, DataTable)

            dtSin.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text & "%'"

            iTemp = dtSin.DefaultView.Count
            If iTemp > 0 Then
                dtgTrab1.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Keeps the start date no later than the end date. Moving the end date raises its own
    ''' ValueChanged, which also refilters, so one change can run the worker query twice.
    ''' </summary>
    Private Sub dtpFechaIni_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaIni.ValueChanged
        If lContinua Then
            If dtpFechaIni.Value > dtpFechaFin.Value Then
                dtpFechaFin.Value = dtpFechaIni.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the start-date rule: an end date earlier than the start date pulls the start date
    ''' back to match it.
    ''' </summary>
    Private Sub dtpFechaFin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaFin.ValueChanged
        If lContinua Then
            If dtpFechaFin.Value < dtpFechaIni.Value Then
                dtpFechaIni.Value = dtpFechaFin.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Reloads every catalog for the selected company and resets the criteria to defaults. When
    ''' called after setup, lContinua is True, so the date and combo assignments here may refilter
    ''' along the way. Only the final FiltraTrabajadores call sees all of the new catalogs.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        ' Both dates start at today's date, with no time part.
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date

        dtAUSENTISMO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa(FiltroEmpresa.Trim())
        infoLstconceptos(chkAusentismos, dtAUSENTISMO, "CLAVE_DESCRIPCION", "CLAVE_AUSENTISMO")

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim(), "")

        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim(), FiltroEmpresa.Trim(), "T")    'estatus

        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        cmbPersonal.SelectedIndex = 2       'AMBOS
        cmbAgrupar.SelectedIndex = 0

        ' Each toggle checks every item when its list has nothing checked or its caption starts
        ' with S, and unchecks them otherwise.
        selecdeselec(chkAusentismos, btnSeleccion1, 1)
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ' Forces chkAgrupado back to fully checked with a Des caption, whatever the toggle above
        ' did.
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' Repeats cmbAgrupar_SelectedIndexChanged by hand. Setting SelectedIndex to the index it
        ' already has raises no event, yet chkAgrupado still needs the new company's catalog.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()

        FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' Ignored during setup. Afterwards a company change reloads all catalogs and refilters.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Checking items in a list does not query. The workers are reloaded once the list loses focus.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus, _
                                                                                                    chkTipoTrabajador.LostFocus, _
                                                                                                    chkAusentismos.LostFocus, _
                                                                                                    chkAgrupado.LostFocus

        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub


    ''' <summary>
    ''' The absence controls and the incidence box only apply to the detailed report, so they are
    ''' disabled or hidden for the statistical one. In that mode FiltraTrabajadores also ignores the
    ''' checked absences.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        If lContinua Then
            If cmbOperacion.SelectedIndex = 0 Then 'selectivo
                Label1.Enabled = True       'Ausentismos
                btnSeleccion1.Enabled = True
                chkAusentismos.Enabled = True
                lblIncidencia.Visible = True
                txtIncidencia.Visible = True
            Else
                Label1.Enabled = False
                btnSeleccion1.Enabled = False
                chkAusentismos.Enabled = False
                lblIncidencia.Visible = False
                txtIncidencia.Visible = False
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Only digits and control keys such as Backspace reach txtIncidencia. Every other typed
    ''' character is discarded, so the box keeps to what CInt in Operacion_Detallado can read.
    ''' </summary>
    Private Sub txtIncidencia_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIncidencia.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If

    End Sub

End Class
End Namespace
