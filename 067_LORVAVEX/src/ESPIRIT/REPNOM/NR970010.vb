' Lets the user choose a company, year, payroll type and filter lists, loads the matching workers,
' and sends the chosen workers and options as parameters to a report shown in a viewer dialog. On
' load, ValidaEsNorberia sets the operation combo, then SetCatalogosGenerales_ loads companies and
' calls FiltraPorEmpresa, which fills the per-company catalogs and ends in FiltraTrabajadores.
' FiltraTrabajadores puts every matching worker in dtgTrab2's table and an empty clone in
' dtgTrab1's table, and the four move buttons shift rows between those two tables. The lContinua
' flag keeps the change handlers idle until the first load has finished. GeneraReporteNuevo reads
' the worker keys from dtgTrab2's table.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Constantes


Namespace ESPIRIT.REPNOM
Public Class NR970010

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Per-company catalogs filled by FiltraPorEmpresa. The department, cost-centre and position
    ''' tables are kept so that a change in cmbAgrupar can rebind chkAgrupado without querying
    ''' again.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtEJERCICIOS As DataTable

    ''' <summary>
    ''' FiltraTrabajadores declares locals with the same names as the last two fields, so it neither
    ''' reads nor writes them.
    ''' </summary>
    Private CadenaFiltroOriginal As String
    Private CadenaFiltro As String
    Private CadenaFiltro2 As String

    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ has run FiltraPorEmpresa once. The combo and list
    ''' handlers check it, so selection events raised by data binding during the first load do not
    ''' trigger reloads. If the user has no companies it is never set, and those handlers never act.
    ''' </summary>
    Private lContinua As Boolean = False
    '_______________________________________________________________________

    Private NominaCan As String

#Region "Variables de globales del modulo"
    ''' <summary>
    ''' _TabAcum and _MesSelect are written only by GeneraReporte. FiltroEmpresa holds
    ''' cmbEmpresa.SelectedValue as set by FiltraPorEmpresa, and is read by both report builders and
    ''' by FiltraTrabajadores.
    ''' </summary>
    Private _tipreporte As String
    Private FiltroEmpresa As String
    Private _TabAcum As String
    Private _MesSelect As String
#End Region

    ''' <summary>
    ''' Holds the trimmed cmbAgrupar text after each grouping change, whether it is made by the
    ''' handler or by FiltraPorEmpresa.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""

    ''' <summary>
    ''' Result of CLS_PARAMETROS.GetEsNorberia. It drives whether the operation label and combo are
    ''' visible and which index cmbOperacion starts at.
    ''' </summary>
    Private OPERACION As Boolean

    '_______________________________________________________________________
    '_______________________________________________________________________

    Private Sub NR970010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mensaje2 As String = My.Application.Info.Copyright.ToString.Trim

        Dim mensaje As String = "20.1.06.1653"

        sbpMensaje.Text = mensaje.Trim

        ' ValidaEsNorberia runs first because FiltraTrabajadores, reached during the catalog load,
        ' passes cmbOperacion.SelectedIndex. While lContinua is still false, setting that index
        ' triggers no reload.
        ValidaEsNorberia()
        SetCatalogosGenerales_()

    End Sub


    ''' <summary>
    ''' Sets the month combo and the grid column styles before any data is bound, then loads the
    ''' companies available to the logged-in user. lContinua is set only after FiltraPorEmpresa
    ''' returns. Binding cmbEmpresa raises SelectedIndexChanged, and while the flag is False that
    ''' handler does nothing, so the company is loaded here and not a second time through the event.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        'ACUMULDOS
        Me.cmbMeses.SelectedIndex = 0
        '_____________________________________________________________________________________________
        SetTableStyle1_()
        SetTableStyle2_()

        '------------------------------------------------------
        'COMPAÑIAS
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' With no company rows, or a Nothing table, every input control is disabled and the form
        ' stays inert, because lContinua remains False.
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Index 0 guarantees that SelectedValue is set before FiltraPorEmpresa reads it.
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Makes Enter behave like Tab: ProcessTabKey(True) moves focus forward to the next control in
    ''' tab order.
    ''' </summary>
    Private Sub NR970010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub


    ''' <summary>
    ''' The Accept button builds only the report from GeneraReporteNuevo.
    ''' </summary>
    Private Sub btnAceptar_Click_1(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        GeneraReporteNuevo()
    End Sub

    ''' <summary>
    ''' Builds the NR970010_R report for the selected workers and period, disables both buttons
    ''' while it runs, and always restores them in Finally.
    ''' </summary>
    Private Sub GeneraReporte()
        Try

            Me.btnAceptar.Enabled = False
            Me.btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor


            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            _MesSelect = Me.cmbMeses.Text.ToUpper.Trim()
            ' Maps the month combo index to a period code: 0–11 give "M" (monthly), 12–17 give "B"
            ' (bimonthly), and 18 gives "A" (annual). For example, index 13 gives "B" and sets
            ' _MesSelect to the first 10 characters of the upper-cased text. Any other index
            ' leaves _TabAcum at its previous value.
            If Me.cmbMeses.SelectedIndex >= 0 And Me.cmbMeses.SelectedIndex <= 11 Then
                '-----------------------------------------------------------------
                _TabAcum = "M"  'MENSUAL
                '-----------------------------------------------------------------
            ElseIf Me.cmbMeses.SelectedIndex >= 12 And Me.cmbMeses.SelectedIndex <= 17 Then
                _TabAcum = "B"  'BIMESTRAL
                _MesSelect = Mid(Me.cmbMeses.Text.ToUpper.Trim(), 1, 10)
            ElseIf Me.cmbMeses.SelectedIndex = 18 Then
                _TabAcum = "A"  'ANUAL
            End If


            '___________________________________________________________________
            Dim Clave_trabajador As String
            ' The clause gets one quoted key per row of dtgTrab2's table. For keys 001 and 002 the
            ' loop yields "(CLAVE_TRABAJADOR IN ('001','002'," and the next two lines drop the
            ' trailing comma and close it as "(CLAVE_TRABAJADOR IN ('001','002'))".
            Dim FiltroTrab As String = "(CLAVE_TRABAJADOR IN ("

            For Each row As DataRow In CType(Me.dtgTrab2.DataSource, DataTable).Rows
                Clave_trabajador = row.Item("CLAVE_TRABAJADOR")
                FiltroTrab += "'" + Clave_trabajador.Trim + "',"
            Next

            FiltroTrab = Mid(FiltroTrab, 1, Len(FiltroTrab) - 1)
            FiltroTrab += "))"


            '____________________________________________________________________

            Dim rep As New NR970010_R

            '-------------------------------------------------------------------------------
            rep.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            ' CInt throws if cmbEjercicio is empty or not numeric. The exception is caught below
            ' and shown as a message.
            rep.SetParameterValue("@EJERCICIO", CInt(Me.cmbEjercicio.Text.Trim()))
            rep.SetParameterValue("@FILTRO_TRAB", FiltroTrab.Trim())
            rep.SetParameterValue("@MES", Me.cmbMeses.Text.ToUpper.Trim)
            rep.SetParameterValue("@TABACUM", _TabAcum.Trim)
            '-------------------------------------------------------------------------------
            'sección detalles_acumulados
            '-------------------------------------------------------------------------------
            rep.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim, "detalles_acumulados")
            rep.SetParameterValue("@EJERCICIO", CInt(Me.cmbEjercicio.Text.Trim()), "detalles_acumulados")
            rep.SetParameterValue("@FILTRO_TRAB", FiltroTrab.Trim(), "detalles_acumulados")
            rep.SetParameterValue("@MES", Me.cmbMeses.Text.ToUpper.Trim, "detalles_acumulados")
            rep.SetParameterValue("@TABACUM", _TabAcum.Trim, "detalles_acumulados")
            '-------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------
            'hacia la pantalla
            Dim f As New CR_VISOR
            ' ReporteLogon receives the report before it is assigned to the viewer. ShowDialog
            ' blocks until the viewer closes, so the Finally block runs only after that.
            f.ReporteLogon(rep)
            f.crvVisor.ReportSource = rep
            f.ShowDialog()
            '------------------------------------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("GeneraReporte  : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub GeneraReporteNuevo()
        Try

            Me.btnAceptar.Enabled = False
            Me.btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor


            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            Dim Clave_trabajador As String
            Dim FiltroTrab As String = ""

            Dim SOLO_DIFERENCIAS As String
            Dim SOLO_RESUMEN As String

            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            SOLO_DIFERENCIAS = IIf(Me.chkSoloDiferencias.Checked = True, "SI", "NO")
            SOLO_RESUMEN = IIf(Me.chkSoloResumen.Checked = True, "SI", "NO")


            ' Only rows currently in dtgTrab2's table are reported, so rows moved back to dtgTrab1
            ' are excluded.
            For Each row As DataRow In CType(Me.dtgTrab2.DataSource, DataTable).Rows
                Clave_trabajador = row.Item("CLAVE_TRABAJADOR")
                FiltroTrab += "'" + Clave_trabajador.Trim + "',"
            Next


            ' Removes the trailing comma. For example, "'001','002'," becomes "'001','002'", which
            ' is the value passed as @CLAVE_TRABAJADOR.
            FiltroTrab = Mid(FiltroTrab, 1, Len(FiltroTrab) - 1)
            FiltroTrab = If(FiltroTrab Is Nothing, "", FiltroTrab)

            Dim rep As New NC300011_R3

            '-------------------------------------------------------------------------------
            rep.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            rep.SetParameterValue("@EJERCICIO", CInt(Me.cmbEjercicio.Text.Trim()))
            rep.SetParameterValue("@CLAVE_TRABAJADOR", FiltroTrab.Trim())

            ' "D" goes to the main report, "C" to MOVS_CORTE and "A" to MOVS_AGRUPADOS. Those are
            ' the only differences between the three parameter blocks apart from @SOLORESUMEN.
            rep.SetParameterValue("@MOSTRAR", "D")
            rep.SetParameterValue("@SOLO_DIFERENCIAS", SOLO_DIFERENCIAS.Trim())

            rep.SetParameterValue("@AGRUPARPOR", Me.cmbAgrupar.Text.Trim())
            ' @SOLORESUMEN is set only on the main report, not on either subreport.
            rep.SetParameterValue("@SOLORESUMEN", SOLO_RESUMEN.Trim())
            rep.SetParameterValue("@Operacion", Me.cmbOperacion.SelectedIndex) ' no aplica para este reporte, solo por evitar errores en el sp

            '-------------------------------------------------------------------------------
            'sección MOVS_CORTE
            '-------------------------------------------------------------------------------
            rep.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim, "MOVS_CORTE")
            rep.SetParameterValue("@EJERCICIO", CInt(Me.cmbEjercicio.Text.Trim()), "MOVS_CORTE")
            rep.SetParameterValue("@CLAVE_TRABAJADOR", FiltroTrab.Trim(), "MOVS_CORTE")

            rep.SetParameterValue("@MOSTRAR", "C", "MOVS_CORTE")
            rep.SetParameterValue("@SOLO_DIFERENCIAS", SOLO_DIFERENCIAS.Trim(), "MOVS_CORTE")

            rep.SetParameterValue("@AGRUPARPOR", Me.cmbAgrupar.Text.Trim(), "MOVS_CORTE")
            rep.SetParameterValue("@Operacion", Me.cmbOperacion.SelectedIndex, "MOVS_CORTE") ' no aplica para este reporte, solo por evitar errores en el sp
            '-------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------
            'sección MOVS_AGRUPADOS
            '-------------------------------------------------------------------------------
            rep.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim, "MOVS_AGRUPADOS")
            rep.SetParameterValue("@EJERCICIO", CInt(Me.cmbEjercicio.Text.Trim()), "MOVS_AGRUPADOS")
            rep.SetParameterValue("@CLAVE_TRABAJADOR", FiltroTrab.Trim(), "MOVS_AGRUPADOS")

            rep.SetParameterValue("@MOSTRAR", "A", "MOVS_AGRUPADOS")
            rep.SetParameterValue("@SOLO_DIFERENCIAS", SOLO_DIFERENCIAS.Trim(), "MOVS_AGRUPADOS")

            rep.SetParameterValue("@AGRUPARPOR", Me.cmbAgrupar.Text.Trim(), "MOVS_AGRUPADOS")
            rep.SetParameterValue("@Operacion", Me.cmbOperacion.SelectedIndex, "MOVS_AGRUPADOS")
            '-------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------
            'hacia la pantalla
            Dim f As New CR_VISOR
            f.ReporteLogon(rep)
            f.crvVisor.ReportSource = rep
            f.ShowDialog()
            '------------------------------------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("GeneraReporteNuevo  : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Binds a CheckedListBox to a catalog table. Its ValueMember column is what FiltraTrabajadores
    ''' later reads through SelectedValue. No value is returned, and every caller ignores the
    ''' result.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    ''' <summary>
    ''' Each of the three toggle buttons flips all items of its own list, then reloads the workers
    ''' at once. Unlike the LostFocus and combo handlers, this does not check lContinua.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles btnSeleccion4.Click, btnSeleccion3.Click, btnSeleccion2.Click

        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)

        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If

        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Uses the first letter of the button text as state. If the list has nothing checked, or the
    ''' text starts with "S", every item is checked and each "S" in the text becomes "Des".
    ''' Otherwise every item is unchecked and each "Des" becomes "S". For example, "Seleccionar"
    ''' becomes "Deseleccionar" and back. The replacement is case-sensitive and applies to every
    ''' occurrence.
    ''' </summary>
    Private Sub selecdeselec(chkList As CheckedListBox, boton As Button, opcion As Integer)
        Dim vboton As String = Mid(boton.Text, 1, 1)
        If (chkList.CheckedItems.Count = 0) Or (vboton = "S") Then
            Me.CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Me.UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    ''' <summary>
    ''' Checks each item by index. An empty list leaves the loop without iterations.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim Cont As Integer
        For Cont = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Cont, CheckState.Checked)
            chkList.SetItemChecked(Cont, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim Cont As Integer
        For Cont = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Cont, CheckState.Unchecked)
            chkList.SetItemChecked(Cont, False)
        Next
    End Sub


    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog that matches the grouping text and checks all of it. Any
    ''' other choice unchecks and disables the list and its button. FiltraTrabajadores chooses the
    ''' filter column by index, so items 0–2 of cmbAgrupar must stay in the order Departamento,
    ''' Centro Costo, Puesto. This handler does not reload the workers; that happens on a later
    ''' trigger.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(Me.chkAgrupado, Me.dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Me.CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(Me.chkAgrupado, Me.dtCENTROCOSTO, "txt1", "cve1")
            Me.CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(Me.chkAgrupado, Me.dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Me.CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        Else
            ' The list keeps its previous binding here and is only cleared of checks and disabled.
            Me.UnCheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False

        End If
        Me.cmbOpcionSeleccionada = Me.cmbAgrupar.Text.Trim
    End Sub


    '_______________________________________________________________________
    Private Sub SetTableStyle1_()

        Try

            ' Expects a table style already present at index 0 of the grid. The column is shown
            ' only if MappingName matches the CLAVE_TRABAJADOR column of the bound table. Any
            ' error is shown as a message, and the form keeps loading.
            Dim ts As DataGridTableStyle = dtgTrab1.TableStyles(0)
            Dim tbcProductCodeText As DataGridTextBoxColumn

            tbcProductCodeText = New DataGridTextBoxColumn
            tbcProductCodeText.MappingName = "CLAVE_TRABAJADOR"
            tbcProductCodeText.HeaderText = "Trabajador"
            tbcProductCodeText.Alignment = HorizontalAlignment.Left
            tbcProductCodeText.Width = 92
            tbcProductCodeText.NullText = ""
            ts.GridColumnStyles.Add(tbcProductCodeText)


            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)
        End Try
    End Sub
    '_______________________________________________________________________
    Private Sub SetTableStyle2_()

        Try

            ' Same single key column as dtgTrab1, so both lists look alike while rows move between
            ' them.
            Dim ts As DataGridTableStyle = dtgTrab2.TableStyles(0)
            Dim tbcProductCodeText As DataGridTextBoxColumn

            tbcProductCodeText = New DataGridTextBoxColumn
            tbcProductCodeText.MappingName = "CLAVE_TRABAJADOR"
            tbcProductCodeText.HeaderText = "Trabajador"
            tbcProductCodeText.Alignment = HorizontalAlignment.Left
            tbcProductCodeText.Width = 92
            tbcProductCodeText.NullText = ""
            ts.GridColumnStyles.Add(tbcProductCodeText)


            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)
        End Try
    End Sub
    '_______________________________________________________________________

    Private Sub FiltraTrabajadores()
        '//////////////////////////////////////////////////////////////////////////////////////////
        Dim dtFILTRADO As DataTable
        Dim dtTEMP As DataTable

        Dim keyName As String

        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        keyName = "CLAVE_SUCURSAL"
        ' Builds each condition from the checked items of a list. For example, branches 01 and 03
        ' give "(CLAVE_SUCURSAL in ('01','03'))". An empty selection yields "(CLAVE_SUCURSAL in
        ' (''))", so the clause stays well formed instead of becoming an empty IN list.
        Dim enumerator As CheckedListBox.CheckedItemCollection = Me.chkSucursales.CheckedItems
        Dim CadResultante As String
        Dim I As Integer
        Dim CadenaFiltro As String
        Dim CadenaFiltro2 As String
        Dim CadenaFiltro3 As String

        If enumerator.Count > 0 Then
            CadenaFiltro = "(" + keyName + " in ("
            For I = 0 To enumerator.Count - 1
                ' The value of a checked item is read by making it the selected item and then
                ' reading SelectedValue. This moves the list's selection, so the last checked item
                ' is left selected.
                chkSucursales.SelectedItem = enumerator(I)
                CadResultante = chkSucursales.SelectedValue.ToString.Trim
                CadenaFiltro += "'" + CadResultante + "'"
                If I < (enumerator.Count - 1) Then
                    CadenaFiltro += ","
                End If
            Next
            CadenaFiltro += "))"
        Else
            CadenaFiltro = "(" + keyName + " in (''))"
        End If

        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        keyName = "CLAVE_FACTOR"
        enumerator = Me.chkTipoTrabajador.CheckedItems

        If enumerator.Count > 0 Then
            CadenaFiltro2 = "(" + keyName + " in ("
            For I = 0 To enumerator.Count - 1
                chkTipoTrabajador.SelectedItem = enumerator(I)
                CadResultante = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaFiltro2 += "'" + CadResultante + "'"
                If I < (enumerator.Count - 1) Then
                    CadenaFiltro2 += ","
                End If
            Next
            CadenaFiltro2 += "))"
        Else
            CadenaFiltro2 = "(" + keyName + " in (''))"
        End If

        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        If Me.cmbAgrupar.SelectedIndex = 0 Then
            keyName = "CLAVE_DEPARTAMENTO"
        ElseIf Me.cmbAgrupar.SelectedIndex = 1 Then
            keyName = "CLAVE_CENTRO"
        ElseIf Me.cmbAgrupar.SelectedIndex = 2 Then
            keyName = "CLAVE_PUESTO"
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            keyName = "CLAVE_SUCURSAL"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            keyName = "CLAVE_EMPRESA"
        End If

        If Me.cmbAgrupar.SelectedIndex = 0 Or _
        Me.cmbAgrupar.SelectedIndex = 1 Or _
        Me.cmbAgrupar.SelectedIndex = 2 Then
            enumerator = Me.chkAgrupado.CheckedItems
            If enumerator.Count > 0 Then
                CadenaFiltro3 = "(" + keyName + " in ("
                For I = 0 To enumerator.Count - 1
                    chkAgrupado.SelectedItem = enumerator(I)
                    CadResultante = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaFiltro3 += "'" + CadResultante + "'"
                    If I < (enumerator.Count - 1) Then
                        CadenaFiltro3 += ","
                    End If
                Next
                CadenaFiltro3 += "))"
            Else
                CadenaFiltro3 = "(" + keyName + " in (''))"
            End If
        ElseIf Me.cmbAgrupar.SelectedIndex = 3 Then
            CadenaFiltro3 = "(" + keyName + " <> '')"
        ElseIf Me.cmbAgrupar.SelectedIndex = 4 Then
            CadenaFiltro3 = "(" + keyName + " <> '')"
        End If

        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        Dim FiltroNomina As String

        ' A payroll value of "*" means all payroll types. Any other value gives an equality test;
        ' for example, Q gives "(CLAVE_NOMINA = 'Q')".
        FiltroNomina = IIf(Me.cmbNomina.SelectedValue = "*", "(CLAVE_NOMINA <> '')", "(CLAVE_NOMINA = '" & Me.cmbNomina.SelectedValue.TRIM & "')")

        ' A company with no accumulated years leaves no year to query, so both lists are emptied.
        If Me.cmbEjercicio.Text.Trim() = "" Then
            Me.dtgTrab1.DataSource = Nothing
            Me.dtgTrab2.DataSource = Nothing
            Me.Label11.Text = "Empleados: 0"
            Exit Sub
        End If
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------

        dtTEMP = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetTrabajadoresAcumByTrabajador(FiltroEmpresa.Trim, _
                                                                            CInt(Me.cmbEjercicio.Text.Trim()), _
                                                                            CadenaFiltro.Trim, _
                                                                            CadenaFiltro2.Trim, _
                                                                            CadenaFiltro3.Trim, _
                                                                            FiltroNomina.Trim, Me.cmbOperacion.SelectedIndex)

        ' Sorting by key orders both grids. AllowNew False keeps the grids from offering a blank
        ' new row.
        dtTEMP.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtTEMP.DefaultView.AllowNew = False

        ' Clone copies only the schema. dtgTrab1 therefore starts empty but has the same columns,
        ' so ImportRow can move rows into it.
        dtFILTRADO = dtTEMP.Clone
        dtFILTRADO.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtFILTRADO.DefaultView.AllowNew = False
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------
        '-------------------------------------------------------------------------

        Me.dtgTrab1.DataSource = dtFILTRADO
        ' Every reload rebinds both grids to fresh tables, which discards rows the user moved by
        ' hand. After any filter or combo change, every matching worker is selected again.
        Me.dtgTrab2.DataSource = dtTEMP

        ' The count shows the rows in dtgTrab2's table, which are the workers the report will
        ' receive.
        Me.Label11.Text = "Empleados: " + CStr(dtTEMP.Rows.Count)
    End Sub


    ''' <summary>
    ''' Runs once per row counted at the start. Each pass moves the row that dtgTrab1's binding
    ''' manager points at, and removing it shifts the current position to a remaining row. Clearing
    ''' RowFilter after the first pass makes rows hidden by the txtClave prefix reachable too. For
    ''' example, 3 rows take 3 passes and leave dtgTrab1 empty.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCargaTodos.Click
        Try
            Dim dtFILTRADO As DataTable
            Dim dtTEMP As DataTable

            Dim dr As DataRow
            Dim bmBinding As BindingManagerBase

            dtFILTRADO = CType(Me.dtgTrab1.DataSource, DataTable)
            dtTEMP = CType(Me.dtgTrab2.DataSource, DataTable)

            For I = 1 To dtFILTRADO.Rows.Count
                If Not dtFILTRADO Is Nothing AndAlso dtFILTRADO.Rows.Count > 0 Then
                    bmBinding = Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    dr = CType(bmBinding.Current, DataRowView).Row
                    ' The row is imported while it still belongs to its table, and only then
                    ' removed, because Remove detaches it.
                    dtTEMP.ImportRow(dr)
                    dtFILTRADO.Rows.Remove(dr)
                    dtFILTRADO.DefaultView.RowFilter = ""
                End If
            Next

            Me.Label11.Text = "Empleados: " + CStr(dtTEMP.Rows.Count)

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves only the current row of dtgTrab1 to dtgTrab2 and then clears the prefix filter.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCargaUno.Click
        Try
            Dim dtFILTRADO As DataTable
            Dim dtTEMP As DataTable

            Dim dr As DataRow
            Dim bmBinding As BindingManagerBase

            dtFILTRADO = CType(Me.dtgTrab1.DataSource, DataTable)
            dtTEMP = CType(Me.dtgTrab2.DataSource, DataTable)

            If Not dtFILTRADO Is Nothing AndAlso dtFILTRADO.Rows.Count > 0 Then
                bmBinding = Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                dr = CType(bmBinding.Current, DataRowView).Row
                dtTEMP.ImportRow(dr)
                dtFILTRADO.Rows.Remove(dr)
                dtFILTRADO.DefaultView.RowFilter = ""
            End If

            ' Clearing the text raises txtClave_TextChanged when the text was not already empty.
            ' That handler sets the filter to "like '%'" and highlights the first row again.
            txtClave.Text = ""
            Me.Label11.Text = "Empleados: " + CStr(dtTEMP.Rows.Count)

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
        End Try
    End Sub
    '_______________________________________________________________________


    Private Sub btnQuitaUno_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnQuitaUno.Click
        Try

            Dim dtFILTRADO As DataTable
            Dim dtTEMP As DataTable


            dtFILTRADO = CType(Me.dtgTrab1.DataSource, DataTable)
            dtTEMP = CType(Me.dtgTrab2.DataSource, DataTable)

            If Not dtTEMP Is Nothing AndAlso dtTEMP.Rows.Count > 0 Then
                Dim dr As DataRow
                Dim bmBinding As BindingManagerBase

                ' The binding manager is looked up by data source, so passing dtgTrab2's source
                ' returns the manager for dtgTrab2's current row, provided both grids share the
                ' form's BindingContext.
                bmBinding = Me.dtgTrab1.BindingContext(Me.dtgTrab2.DataSource, dtgTrab2.DataMember)
                dr = CType(bmBinding.Current, DataRowView).Row
                ' The returned row is not re-filtered. If it does not match the current txtClave
                ' prefix, it stays hidden in dtgTrab1.
                dtFILTRADO.ImportRow(dr)
                dtTEMP.Rows.Remove(dr)
            End If

            Me.Label11.Text = "Empleados: " + CStr(dtTEMP.Rows.Count)

        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of btnCargaTodos. The loop count is fixed at the starting row count of dtgTrab2, and
    ''' each pass moves its current row back to dtgTrab1.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnQuitaTodos.Click
        Try

            Dim dtFILTRADO As DataTable
            Dim dtTEMP As DataTable

            Dim dr As DataRow
            Dim bmBinding As BindingManagerBase

            dtFILTRADO = CType(Me.dtgTrab1.DataSource, DataTable)
            dtTEMP = CType(Me.dtgTrab2.DataSource, DataTable)


            For I = 1 To dtTEMP.Rows.Count
                If Not dtTEMP Is Nothing AndAlso dtTEMP.Rows.Count > 0 Then
                    bmBinding = Me.dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    dr = CType(bmBinding.Current, DataRowView).Row
                    dtFILTRADO.ImportRow(dr)
                    dtTEMP.Rows.Remove(dr)
                End If
            Next

            Me.Label11.Text = "Empleados: " + CStr(dtTEMP.Rows.Count)

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.TextChanged
        Try

            Dim dtFILTRADO As DataTable = CType(Me.dtgTrab1.DataSource, DataTable)

            ' Filters dtgTrab1 to keys that start with the typed text, for example "12" gives
            ' "CLAVE_TRABAJADOR like '12%'". Single quotes are doubled so that a typed apostrophe
            ' does not break the filter expression.
            dtFILTRADO.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & Me.txtClave.Text.Replace("'", "''") & "%'"
            Dim iRow As Int32 = dtFILTRADO.DefaultView.Count
            If iRow > 0 Then
                ' Highlights the first visible match when there is at least one.
                dtgTrab1.Select(0)
            End If


        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " + ex.Message)
        End Try
    End Sub


    '********************************************************************************************************
    Private Sub FiltraPorEmpresa()
        '_____________________________________________________________________________________________
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue

        ' Loads the accumulated years for the company. Once lContinua is True, rebinding
        ' cmbEjercicio and cmbNomina can raise their shared SelectedIndexChanged handler, which
        ' runs FiltraTrabajadores before this method's own final call.
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        Me.cmbEjercicio.DataSource = dtEJERCICIOS
        Me.cmbEjercicio.DisplayMember = "ejercicio"
        Me.cmbEjercicio.ValueMember = "ejercicio"
        '_____________________________________________________________________________________________

        '------------------------------------------------------
        'SUCURSALES
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        ' Branch and worker-type catalogs are restricted to the user's login and the company, and
        ' are bound directly to their lists.
        infoLstconceptos(Me.chkSucursales, Me.dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        '------------------------------------------------------
        'TIPOS DE TRABAJADOR
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(Me.chkTipoTrabajador, Me.dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        '=================================================================================================================================================================
        '=================================================================================================================================================================
        '=================================================================================================================================================================
        '------------------------------------------------------
        'DEPARTAMENTOS
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        ' Position and cost-centre catalogs are only stored here. chkAgrupado is bound to one of
        ' them further down, according to the grouping choice.
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        '------------------------------------------------------
        'TIPOS CENTROS DE COSTOS
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        '=================================================================================================================================================================
        '=================================================================================================================================================================
        '=================================================================================================================================================================
        '------------------------------------------------------
        'TIPOS DE NOMINAS
        Me.cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        Me.cmbNomina.DisplayMember = "descripcion"
        Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Index 0 gives FiltraTrabajadores a payroll value to read. The value "*" is the one it
        ' treats as all payroll types.
        Me.cmbNomina.SelectedIndex = 0

        ' SELECCION/DESELECCION AL INICIO DEL REPORTE
        Me.cmbAgrupar.SelectedIndex = 0
        ' Each list is then checked fully if it has nothing checked or its button text starts with
        ' "S". The chkAgrupado lines that follow force it fully checked in any case.
        selecdeselec(chkSucursales, Me.btnSeleccion2, 1)

        selecdeselec(chkTipoTrabajador, Me.btnSeleccion3, 1)

        selecdeselec(chkAgrupado, Me.btnSeleccion4, 1)
        Me.CheckListItems_(Me.chkAgrupado)
        Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")

        ' Repeats the cmbAgrupar handler's logic. If the index was already 0, setting it raises no
        ' event, and without this block chkAgrupado would keep the previous company's catalog.
        If Me.cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(Me.chkAgrupado, Me.dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Me.CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(Me.chkAgrupado, Me.dtCENTROCOSTO, "txt1", "cve1")
            Me.CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        ElseIf Me.cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(Me.chkAgrupado, Me.dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Me.CheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("S", "Des")
            Me.chkAgrupado.Enabled = True
            Me.btnSeleccion4.Enabled = True

        Else
            Me.UnCheckListItems_(Me.chkAgrupado)
            Me.btnSeleccion4.Text = Me.btnSeleccion4.Text.Replace("Des", "S")
            Me.chkAgrupado.Enabled = False
            Me.btnSeleccion4.Enabled = False
        End If
        Me.cmbOpcionSeleccionada = Me.cmbAgrupar.Text.Trim

        ' Final reload for the new company, using the lists and combos prepared above.
        FiltraTrabajadores()

    End Sub


    ''' <summary>
    ''' After the first load, a company change reloads every catalog and the worker lists.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub


    ''' <summary>
    ''' Enables or disables the main inputs together. cmbEjercicio, cmbMeses, cmbOperacion, the
    ''' check lists and btnCancelar are not affected.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)

        Me.cmbEmpresa.Enabled = Valor
        Me.cmbNomina.Enabled = Valor
        Me.txtClave.Enabled = Valor
        Me.cmbAgrupar.Enabled = Valor
        Me.btnSeleccion2.Enabled = Valor
        Me.btnSeleccion3.Enabled = Valor
        Me.btnSeleccion4.Enabled = Valor
        Me.btnCargaTodos.Enabled = Valor
        Me.btnCargaUno.Enabled = Valor
        Me.btnQuitaUno.Enabled = Valor
        Me.btnQuitaTodos.Enabled = Valor
        Me.btnAceptar.Enabled = Valor

    End Sub


    ''' <summary>
    ''' A payroll or year change reloads the workers without reloading the catalogs.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbNomina.SelectedIndexChanged, cmbEjercicio.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Checking items in a list does not reload the workers by itself. The reload happens when
    ''' focus leaves one of the three lists.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(sender As Object, e As EventArgs) Handles chkSucursales.LostFocus, chkTipoTrabajador.LostFocus, chkAgrupado.LostFocus
        If lContinua = True Then
            FiltraTrabajadores()
        End If

    End Sub
    Private Sub ValidaEsNorberia()
        OPERACION = CLS_PARAMETROS.GetEsNorberia()

        Me.Label39.Visible = OPERACION
        Me.cmbOperacion.Visible = OPERACION

        ' Item 0 is Norberia and item 1 is Normal, so the index sent to the query and report is 0
        ' when GetEsNorberia is true and 1 otherwise. The label and combo stay hidden when it is
        ' false.
        Me.cmbOperacion.SelectedIndex = IIf(OPERACION = True, 0, 1)
    End Sub

    ''' <summary>
    ''' The operation index is passed to the worker query, so a change reloads the whole company
    ''' state, catalogs included, once loading is done.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperacion.SelectedIndexChanged
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub
End Class

End Namespace
