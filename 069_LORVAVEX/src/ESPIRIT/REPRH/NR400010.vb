' Collects filter choices for four personnel reports for one company, turns them into text filter
' clauses, and passes those clauses as parameters to a report object that is shown in a modal
' viewer. On load, the companies for the current login are fetched. FiltraPorEmpresa then loads
' that company's catalogs into the checked lists and the nomina combo, and cmbAgrupar decides
' which catalog fills the group list. On Aceptar, PreparaFiltro rebuilds the Cadena fields from
' the current checks. One of the four RPT_ methods then reads those fields, sets the report
' parameters, and shows and disposes the report. PreparaFiltro must therefore run before any RPT_
' method. lContinua keeps company changes from reloading catalogs until the first load is done.
Imports DevExpress.XtraEditors
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPRH
Public Class NR400010
    'AQUI LAS VARIABLE PUBLICAS
    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private dt As DataTable, row As DataRow
    ''' <summary>
    ''' Catalog tables for the form. The company table is loaded by login in SetCatalogosGenerales_.
    ''' The others are replaced by FiltraPorEmpresa each time the company changes, and the
    ''' department, cost-center, post and employer-registry tables only feed chkAgrupado when
    ''' cmbAgrupar selects them.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtRegPatronal As DataTable


    Public cmbOpcionSeleccionada As String = ""
    Private CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the first company load finishes, so the change events raised while
    ''' cmbEmpresa is bound and positioned do not start a reload. If no company is found it never
    ''' becomes True.
    ''' </summary>
    Private lContinua As Boolean = False

    Private FiltroEmpresa As String
    ''' <summary>
    ''' Hold "SI" or "NO" from the two salary checkboxes, recomputed on each Aceptar click.
    ''' </summary>
    Private VerSueldo As String
    Private FiltraSueldo As String
    ''' <summary>
    ''' Filter fragments that PreparaFiltro resets and rebuilds on every Aceptar click; the RPT_
    ''' methods pass them on trimmed, so they must be filled before any report runs.
    ''' </summary>
    Private CadenaSucursal As String
    Private CadenaTipoTrabajador As String
    Private CadenaAgrupado As String
    Private CadenaTipoNomina As String
    Private CadenaActivo As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub


    Private Sub NR400010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbNomina As New ComboBox

        ' Loads the company list and, when it is not empty, the first company's catalogs.
        SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()
        ' A result of Nothing or an empty table disables every input and leaves lContinua False,
        ' so no report can be run.
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            '20220407
            cmbReporte.Enabled = True
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            chkMostrarSueldo.Enabled = True
            chkFiltraSueldos.Enabled = True
            cmbOrden.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            ' Called explicitly because lContinua is still False here, so the company combo's own
            ' change events did not load the catalogs.
            FiltraPorEmpresa()
            ' When this changes the index, cmbReporte_SelectedIndexChanged enables the salary
            ' checkboxes, since report 0 is the one that reads @mostrarSueldo.
            cmbReporte.SelectedIndex = 0
            cmbOrden.SelectedIndex = 0
            dtpInicio.Value = Now.Date
            dtpFinal.Value = Now.Date
            chkMostrarSueldo.Checked = True

            ' Set last so that later company changes reload catalogs through
            ' cmbEmpresa_SelectedIndexChanged.
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            '20220407
            cmbReporte.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            chkMostrarSueldo.Enabled = False
            chkFiltraSueldos.Enabled = False
            cmbOrden.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If

    End Sub


    Private Sub NR400010_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus forward in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(sender As Object, e As EventArgs) Handles btnAceptar.Click

        ' Must run before the report methods, which read the Cadena fields it rebuilds.
        PreparaFiltro()

        ' IIf evaluates both branches and returns Object; the string "SI" or "NO" is stored.
        VerSueldo = IIf(chkMostrarSueldo.Checked = True, "SI", "NO")
        FiltraSueldo = IIf(chkFiltraSueldos.Checked = True, "SI", "NO")

        ' The cmbReporte index picks the report: 0 vigentes, 1 kardex, 2 personal data, 3 clock
        ' data. Any other index runs nothing.
        Select Case cmbReporte.SelectedIndex
            Case 0
                RPT_Vigentes()
            Case 1
                RPT_DatosKardex()
            Case 2
                RPT_DatosPersonales()
            Case 3
                RPT_DatosReloj()
        End Select
    End Sub

    Private Sub RPT_Vigentes()
        Dim reporte As NR400010_R
        ' Declared without a value, so if construction throws, both are still Nothing and the
        ' checks in Finally skip them.
        Dim visor As CR_VISOR
        '20210720
        Dim vTitPer As String
        Dim vTitFec As String
        '
        Try
            ' Buttons are disabled and the wait cursor is shown while the report builds; Finally
            ' restores them whether or not an error occurs.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Index 2 of cmbPersonal is the combined option and gets fixed title text. The date
            ' title below follows the same three indexes that PreparaFiltro uses for the ACTIVO
            ' filter.
            If cmbPersonal.SelectedIndex = 2 Then
                vTitPer = "Activo / Inactivo"
            Else
                vTitPer = cmbPersonal.Text.Trim
            End If

            If cmbPersonal.SelectedIndex = 0 Then
                vTitFec = "Feche de Ingreso"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                vTitFec = "Fecha de Baja"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                vTitFec = "Fecha Ingreso/Baja"
            End If

            reporte = New NR400010_R()
            ' This report trims @CampoAgrupacion and alone also receives @mostrarSueldo, @Personal
            ' and @TitFec. The other three reports get only the shared eleven parameters. @Orden
            ' is the raw index of cmbOrden.
            reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada.Trim)
            reporte.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            reporte.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim)
            reporte.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            reporte.SetParameterValue("@fecha_i", dtpInicio.Value)
            reporte.SetParameterValue("@fecha_f", dtpFinal.Value)
            reporte.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            reporte.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            reporte.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            reporte.SetParameterValue("@mostrarSueldo", VerSueldo.Trim)
            reporte.SetParameterValue("@Orden", cmbOrden.SelectedIndex)
            reporte.SetParameterValue("@FiltroSueldos", FiltraSueldo.Trim)
            reporte.SetParameterValue("@Personal", vTitPer.Trim)
            reporte.SetParameterValue("@TitFec", vTitFec.Trim)

            visor = New CR_VISOR
            ' The viewer logs the report on before it is bound. ShowDialog blocks until the viewer
            ' closes, so Finally disposes both only after the user is done.
            visor.ReporteLogon(reporte)
            visor.crvVisor.ReportSource = reporte
            visor.ShowDialog()
        Catch ex As Exception
            ' Any failure is reported with the method name and message, and the buttons are still
            ' restored in Finally.
            MessageBox.Show("RPT_Vigentes  : " & ex.Message)
        Finally
            ' The viewer is disposed first, then the report is closed and disposed.
            If visor IsNot Nothing Then visor.Dispose()
            If reporte IsNot Nothing Then
                reporte.Close()
                reporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub RPT_DatosKardex()
        Dim reporte As NR400020_R
        Dim visor As CR_VISOR
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Same flow as RPT_Vigentes with the kardex report, without salary display or the
            ' title parameters.
            reporte = New NR400020_R
            reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            reporte.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            reporte.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim)
            reporte.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            reporte.SetParameterValue("@fecha_i", dtpInicio.Value)
            reporte.SetParameterValue("@fecha_f", dtpFinal.Value)
            reporte.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            reporte.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            reporte.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            reporte.SetParameterValue("@Orden", cmbOrden.SelectedIndex)
            reporte.SetParameterValue("@FiltroSueldos", FiltraSueldo.Trim)

            visor = New CR_VISOR
            visor.ReporteLogon(reporte)
            visor.crvVisor.ReportSource = reporte
            visor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("RPT_DatosKardex  : " & ex.Message)
        Finally
            If visor IsNot Nothing Then visor.Dispose()
            If reporte IsNot Nothing Then
                reporte.Close()
                reporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub RPT_DatosPersonales()
        Dim reporte As NR400030_R
        Dim visor As CR_VISOR
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Same flow as RPT_DatosKardex with the personal data report.
            reporte = New NR400030_R
            reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            reporte.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            reporte.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim)
            reporte.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            reporte.SetParameterValue("@fecha_i", dtpInicio.Value)
            reporte.SetParameterValue("@fecha_f", dtpFinal.Value)
            reporte.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            reporte.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            reporte.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            reporte.SetParameterValue("@Orden", cmbOrden.SelectedIndex)
            reporte.SetParameterValue("@FiltroSueldos", FiltraSueldo.Trim)

            visor = New CR_VISOR
            visor.ReporteLogon(reporte)
            visor.crvVisor.ReportSource = reporte
            visor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("RPT_DatosPersonales  : " & ex.Message)
        Finally
            If visor IsNot Nothing Then visor.Dispose()
            If reporte IsNot Nothing Then
                reporte.Close()
                reporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub RPT_DatosReloj()
        Dim reporte As NR400040_R
        Dim visor As CR_VISOR
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Same flow as RPT_DatosKardex with the clock data report.
            reporte = New NR400040_R
            reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            reporte.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            reporte.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim)
            reporte.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            reporte.SetParameterValue("@fecha_i", dtpInicio.Value)
            reporte.SetParameterValue("@fecha_f", dtpFinal.Value)
            reporte.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            reporte.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            reporte.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            reporte.SetParameterValue("@Orden", cmbOrden.SelectedIndex)
            reporte.SetParameterValue("@FiltroSueldos", FiltraSueldo.Trim)

            visor = New CR_VISOR
            visor.ReporteLogon(reporte)
            visor.crvVisor.ReportSource = reporte
            visor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("RPT_DatosReloj  : " & ex.Message)
        Finally
            If visor IsNot Nothing Then visor.Dispose()
            If reporte IsNot Nothing Then
                reporte.Close()
                reporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Declared as a Function but returns Nothing and is used only for its effect. ValueMember
    ''' names the column that PreparaFiltro later reads through SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        'Lista conceptos
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' One handler for the three select-all buttons; each button toggles the checked list it
    ''' belongs to.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is Me.btnSeleccion2 Then '20190602
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is Me.btnSeleccion3 Then '20190602
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is Me.btnSeleccion4 Then '20210914
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        ' The first letter of the caption chooses the direction: "S" means the next click checks
        ' everything.
        Dim swTitle As String = Microsoft.VisualBasic.Mid(boton.Text, 1, 1)

        ' Checks all items when nothing is checked or the caption starts with "S", otherwise
        ' unchecks all. Replace swaps every capital S, so a caption such as "Seleccionar" becomes
        ' "Deseleccionar" and the reverse Replace restores it.
        If chkList.CheckedItems.Count = 0 Or swTitle = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Walks the items by index; an empty list is left as it is.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim cont As Integer
        For cont = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(cont, CheckState.Checked)
            chkList.SetItemChecked(cont, True)
        Next
    End Sub

    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim cont As Integer
        For cont = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(cont, CheckState.Unchecked)
            chkList.SetItemChecked(cont, False)
        Next
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        ' Matches the displayed text, while PreparaFiltro maps the same choices by index (0, 1, 2,
        ' 5), so the item order in cmbAgrupar must keep both in step.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            ' The cost-center table exposes its columns as txt1 and cve1, unlike the other
            ' catalogs.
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
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtRegPatronal, "descripcion_registro", "registro_patronal")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            ' Any other grouping leaves the list unchecked and disabled, so PreparaFiltro builds
            ' no list-based clause for it.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        ' Runs for every choice, so @CampoAgrupacion always follows the current text.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Builds each filter fragment from the checked lists and combos; each key is trimmed and its
    ''' single quotes are doubled before quoting.
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim i As Integer
        Dim cveaux As String
        Dim lCampoFiltro As String
        Dim lItems As CheckedListBox.CheckedItemCollection
        Dim j As Integer, k As Integer, l As Integer

        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        ' The sucursal clause is always produced. With nothing checked it becomes "(CLAVE_SUCURSAL
        ' in (''))", which matches only an empty key. Unlike the other fragments it has no leading
        ' " and ".
        lCampoFiltro = "CLAVE_SUCURSAL"
        lItems = chkSucursales.CheckedItems
        If lItems.Count > 0 Then
            CadenaSucursal = "(" & lCampoFiltro & " in ("
            j = lItems.Count - 1
            For i = 0 To j
                ' Selecting each checked item makes SelectedValue return its ValueMember key, and
                ' it moves the list's selection as a side effect. Keys "01" and "A'B" give
                ' "(CLAVE_SUCURSAL in ('01','A''B'))".
                chkSucursales.SelectedItem = lItems(i)
                cveaux = chkSucursales.SelectedValue.ToString().Trim
                CadenaSucursal &= "'" & cveaux.Replace("'", "''") & "'"
                If i < (lItems.Count - 1) Then
                    CadenaSucursal &= ","
                End If
            Next i
            CadenaSucursal &= "))"
        Else
            CadenaSucursal = "(" & lCampoFiltro & " in (''))"
        End If

        lCampoFiltro = "CLAVE_FACTOR"
        lItems = chkTipoTrabajador.CheckedItems
        If lItems.Count > 0 Then
            CadenaTipoTrabajador = " and (" & lCampoFiltro & " in ("
            ' With no worker type checked the fragment stays empty, so CLAVE_FACTOR adds no
            ' condition.
            k = lItems.Count - 1
            For i = 0 To k
                chkTipoTrabajador.SelectedItem = lItems(i)
                cveaux = chkTipoTrabajador.SelectedValue.ToString().Trim
                CadenaTipoTrabajador &= "'" & cveaux.Replace("'", "''") & "'"
                If i < (lItems.Count - 1) Then
                    CadenaTipoTrabajador &= ","
                End If
            Next i
            CadenaTipoTrabajador &= "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        ' Maps the grouping index to its key column; index 3 is the sucursal column and 4 the
        ' company column.
        If cmbAgrupar.SelectedIndex = 0 Then
            lCampoFiltro = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            lCampoFiltro = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            lCampoFiltro = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            lCampoFiltro = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            lCampoFiltro = "CLAVE_COMPANIA"
        ElseIf cmbAgrupar.SelectedIndex = 5 Then '20210910
            lCampoFiltro = "REG_PATRONAL" '20210910
        End If

        ' Only Departamento, Centro Costo, Puesto and Registro Patronal filter on the checked list.
        ' Sucursal and General emit a test on a filled key, and any other index leaves
        ' CadenaAgrupado empty from the reset above.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Or cmbAgrupar.SelectedIndex = 5 Then
            lItems = chkAgrupado.CheckedItems
            ' A list-based grouping with nothing checked gives an empty fragment, meaning no
            ' condition, unlike the sucursal case above.
            If lItems.Count > 0 Then
                CadenaAgrupado = " and (" & lCampoFiltro & " in ("
                l = lItems.Count - 1
                For i = 0 To l
                    chkAgrupado.SelectedItem = lItems(i)
                    cveaux = chkAgrupado.SelectedValue.ToString().Trim
                    CadenaAgrupado &= "'" & cveaux.Replace("'", "''") & "'"
                    If i < (lItems.Count - 1) Then
                        CadenaAgrupado &= ","
                    End If
                Next i
                CadenaAgrupado &= "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then 'Sucursal
            ' The sucursal and company groupings only require a non-empty key.
            CadenaAgrupado = " and (" & lCampoFiltro & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'Compañia
            CadenaAgrupado = " and (" & lCampoFiltro & " <> '')"
        End If

        '20220407
        If cmbPersonal.SelectedIndex = 0 Then
            ' cmbPersonal index 0 keeps ACTIVO = 'SI', 1 keeps 'NO', and 2 keeps any non-empty
            ' value.
            CadenaActivo = " and (ACTIVO = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (ACTIVO = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (ACTIVO <> '')"
        End If

        '20211202
        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina &= " and (CLAVE_NOMINA <> '')"
        Else
            CadenaTipoNomina &= " and (CLAVE_NOMINA = '" & cmbNomina.SelectedValue.Trim.Replace("'", "''") & "')" '20211125
        End If
    End Sub

    Private Sub FiltraPorEmpresa()
        ' SelectedValue is an Object and is stored in the string field.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        ' Each catalog is fetched for the current login and company and replaces the previous
        ' company's table.
        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa) '20200107
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL") 'Muestra las ubicaciones

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa) '20200107
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa) '20200107
        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa) '20200107
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtRegPatronal = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login, FiltroEmpresa)

        '20211202
        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' The nomina combo is rebound and positioned on its first item, which PreparaFiltro reads
        ' through Text and SelectedValue.
        cmbNomina.SelectedIndex = 0

        '20220406
        cmbPersonal.SelectedIndex = 2
        ' Setting index 0 raises cmbAgrupar_SelectedIndexChanged only if the index was different.
        ' The block below therefore binds the group list again to the newly loaded tables in
        ' either case.
        cmbAgrupar.SelectedIndex = 0
        ' For a list with no checked items, each call checks all of them and flips its button
        ' caption to the "Des" form.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        CheckListItems_(chkAgrupado)
        ' Once the caption reads like "Deseleccionar" it has no capital S left, so this Replace
        ' leaves it unchanged.
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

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
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtRegPatronal, "descripcion_registro", "registro_patronal")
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

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until the first company load has completed.
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub dtpInicio_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged
        ' Keeps the start date on or before the end date. A start of the 10th with an end of the
        ' 5th moves the end to the 10th. The resulting dtpFinal event then finds the dates equal
        ' and changes nothing, so the two handlers do not loop.
        If dtpInicio.Value > dtpFinal.Value Then
            dtpFinal.Value = dtpInicio.Value()
        End If
    End Sub

    Private Sub dtpFinal_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged
        ' Mirrors dtpInicio_ValueChanged: an end before the start pulls the start back to it.
        If dtpFinal.Value < dtpInicio.Value Then
            dtpInicio.Value = dtpFinal.Value
        End If
    End Sub

    '20220407
    Private Sub cmbReporte_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbReporte.SelectedIndexChanged
        ' The salary checkboxes are enabled only for report 0. Their checked state is still read
        ' on every Aceptar click and sent as @FiltroSueldos to all four reports.
        If cmbReporte.SelectedIndex = 0 Then
            chkMostrarSueldo.Enabled = True
            chkFiltraSueldos.Enabled = True
        Else
            chkMostrarSueldo.Enabled = False
            chkFiltraSueldos.Enabled = False
        End If
    End Sub

End Class
End Namespace
