' A report filter form that collects a company, payroll type, active status, date range, grouping
' and checked lists of branches, worker types and group members, and sends them as parameters to a
' Crystal report shown in a modal viewer. Load fills the company combo, and FiltraPorEmpresa
' reloads every per-company catalog whenever the company changes after load has finished, as
' guarded by lContinua. PreparaFiltro turns the checked items into SQL condition fragments held in
' the Cadena fields, which btnAceptar reads right afterwards. Each selection button checks or
' unchecks a whole list and swaps its caption between a leading "S" and "Des".
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Data.SqlClient

Namespace ESPIRIT.REPRH
Public Class NR600010
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Per-company catalogs filled by FiltraPorEmpresa; the department, cost-center and position
    ''' tables are only bound into chkAgrupado when the grouping selects them.
    ''' </summary>
    Dim dtCOMPANIAS, dtSUCURSALES, dtTIPOTRABAJADOR, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO As DataTable
    Public cmbOpcionSeleccionada As String = ""

    Dim CadenaFiltro As String

    ''' <summary>
    ''' Stays False until the first load has filled the companies, so binding cmbEmpresa (which
    ''' raises SelectedIndexChanged) does not run FiltraPorEmpresa early; it is also never set when
    ''' the user has no companies.
    ''' </summary>
    Dim lContinua As Boolean = False

    Dim FiltroEmpresa As String

    ''' <summary>
    ''' SQL fragments rebuilt by PreparaFiltro: CadenaSucursal opens with "(" while the others begin
    ''' with " and", so they read as one condition when appended after it.
    ''' </summary>
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaAgrupado As String
    Dim CadenaTipoNomina As String
    Dim CadenaActivo As String


    Private Sub NR600010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbArea As New ComboBox
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the current login; with none, every input and the accept
    ''' button stay disabled and the company filter is never prepared.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            FiltraPorEmpresa()

            ' Both dates start at today, so the start-before-end handlers below make no change.
            dtpInicio.Value = Now.Date
            dtpFinal.Value = Now.Date
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub NR600010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab, moving focus to the next control.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Built before the buttons are disabled; if it throws, the Catch shows the message and
            ' Finally re-enables both buttons and resets the cursor.
            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim report As New NR600010_R
            report.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            report.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            report.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim)
            report.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            report.SetParameterValue("@fecha_i", dtpInicio.Value)
            report.SetParameterValue("@fecha_f", dtpFinal.Value)

            report.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            report.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            report.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)


            ' The viewer is shown modally, so the report is only closed and disposed after the
            ' user closes it.
            Dim oForma As New CR_VISOR
            oForma.ReporteLogon(report)
            oForma.crvVisor.ReportSource = report
            oForma.ShowDialog()
            oForma.Dispose()
            report.Close()
            report.Dispose()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click_1  : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Binds a checked list to a table using the given display and value columns; callers use it as
    ''' a statement.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, _
                                     ByVal dt As DataTable, _
                                     ByVal display As String, _
                                     ByVal value As String)
        clb.DataSource = dt : clb.DisplayMember = display : clb.ValueMember = value
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, _
            btnSeleccion3.Click, btnSeleccion4.Click

        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If

    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, _
                             ByVal boton As Button, ByVal opcion As Integer)
        ' Only the first caption letter decides the toggle. Example: caption starting with "S"
        ' checks all items and replaces every capital "S" with "Des"; otherwise, if anything is
        ' checked, all are unchecked and "Des" goes back to "S". An empty check set always leads
        ' to checking.
        Dim texto As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or texto = "S" Then
            Call CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        ' An empty list skips the loop and changes nothing.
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
    ''' Only the three texts below bind a catalog into chkAgrupado and check all of it; any other
    ''' grouping clears and disables the list. Replacing "S" on a caption that already reads
    ''' "Des..." has no effect, since "Des" holds no capital S.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If cmbAgrupar.Text = "Departamento" Then
            Call infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Call infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Call infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Every fragment is cleared first, so a value from an earlier click never carries over.
    ''' </summary>
    Private Sub PreparaFiltro()
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        Dim Campo As String
        Dim Valor As String
        Dim i As Integer
        Dim col As CheckedListBox.CheckedItemCollection

        ' Example: checked keys "01" and "O'X" give "(CLAVE_SUCURSAL in ('01','O''X'))"; with none
        ' checked the condition becomes in (''), which matches only empty keys rather than all
        ' rows.
        Campo = "CLAVE_SUCURSAL"
        col = chkSucursales.CheckedItems
        If col.Count > 0 Then
            CadenaSucursal = "(" & Campo & " in ("
            For i = 0 To col.Count - 1
                ' Selecting each checked item is how its key is read through SelectedValue; as a
                ' side effect the list's selection ends on the last checked item.
                chkSucursales.SelectedItem = col(i)
                Valor = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaSucursal &= "'" & Valor & "'"
                If i < col.Count - 1 Then
                    CadenaSucursal &= ","
                End If
            Next
            CadenaSucursal &= "))"
        Else
            CadenaSucursal = "(" & Campo & " in (''))"
        End If


        ' Unlike branches, no checked worker type leaves the fragment empty, so no restriction is
        ' added.
        Campo = "CLAVE_FACTOR"
        col = chkTipoTrabajador.CheckedItems
        If col.Count > 0 Then
            CadenaTipoTrabajador = " and (" & Campo & " in ("
            For i = 0 To col.Count - 1
                chkTipoTrabajador.SelectedItem = col(i)
                Valor = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaTipoTrabajador &= "'" & Valor & "'"
                If i < col.Count - 1 Then
                    CadenaTipoTrabajador &= ","
                End If
            Next
            CadenaTipoTrabajador &= "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        ' The field depends on item position in cmbAgrupar, so reordering its items changes the
        ' filtered column. With no selection (-1), Campo keeps "CLAVE_FACTOR" and CadenaAgrupado
        ' stays empty.
        If cmbAgrupar.SelectedIndex = 0 Then   ''  departamento   CLAVE_DEPTO
            Campo = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then ''  centro costo  CLAVE_CENTRO
            Campo = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then ''  puesto   CLAVE_PUESTO
            Campo = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then ''  Sucursal
            Campo = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then ''  general, empresa
            Campo = "CLAVE_COMPANIA"
        End If

        ' Only the first three groupings filter by checked members; indexes 3 and 4 only require
        ' the field to be non-empty.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            col = chkAgrupado.CheckedItems
            If col.Count > 0 Then
                CadenaAgrupado = " and (" & Campo & " in ("
                For i = 0 To col.Count - 1
                    chkAgrupado.SelectedItem = col(i)
                    Valor = chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaAgrupado &= "'" & Valor & "'"
                    If i < col.Count - 1 Then
                        CadenaAgrupado &= ","
                    End If
                Next
                CadenaAgrupado &= "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = " and (" & Campo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = " and (" & Campo & " <> '')"
        End If

        'Personal
        If cmbPersonal.SelectedIndex = 0 Then
            ' Index 0 keeps ACTIVO = 'SI', index 1 keeps 'NO', and index 2 keeps any non-empty
            ' value, which is the default set in FiltraPorEmpresa.
            CadenaActivo = " and (ACTIVO = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (ACTIVO = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (ACTIVO <> '')"
        End If


        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina &= ""
        Else
            CadenaTipoNomina &= " and (CLAVE_NOMINA = '" & cmbNomina.SelectedValue.Trim.Replace("'", "''") & "')"
        End If

    End Sub

    ''' <summary>
    ''' Runs on load and on each later company change, reloading the catalogs and then resetting the
    ''' combos and checks to their defaults.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        Call infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        Call infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")


        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ' The first payroll row is selected by default, so the accept button always finds a value
        ' unless the table is empty.
        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Setting the grouping raises its change handler only if the index really changes, so the
        ' block further down repeats that handler's work.
        cmbPersonal.SelectedIndex = 2
        cmbAgrupar.SelectedIndex = 0

        ' The branch and worker-type lists were just rebound and have nothing checked, so each
        ' call checks all items.
        Call selecdeselec(chkSucursales, btnSeleccion2, 1)


        Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        ' chkAgrupado may still hold the previous company's catalog here; it is rebound below.
        Call selecdeselec(chkAgrupado, btnSeleccion4, 1)
        Call CheckListItems_(chkAgrupado)

        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")


        ' Rebinds chkAgrupado from the freshly loaded tables even when setting the grouping index
        ' raised no change event.
        If cmbAgrupar.Text = "Departamento" Then
            Call infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Call infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Call infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then FiltraPorEmpresa()
    End Sub

    Private Sub dtpInicio_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged
        ' Keeps start on or before end. Moving the start past the end drags the end along; that
        ' change raises the other handler, whose test is then false, so the two do not loop.
        If dtpInicio.Value > dtpFinal.Value Then
            dtpFinal.Value = dtpInicio.Value
        End If
    End Sub

    Private Sub dtpFinal_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged
        ' Moving the end before the start pulls the start back to the same date.
        If dtpFinal.Value < dtpInicio.Value Then
            dtpInicio.Value = dtpFinal.Value
        End If
    End Sub
End Class
End Namespace
