' Collects report criteria on a form and opens a Crystal report viewer with them. On load it
' fetches the companies available to the current user's login. If there are any, it enables the
' controls and loads that company's catalogs into the checked lists and the type combo. After the
' first load, changing the company reloads those catalogs. On accept, PreparaFiltro turns the
' checked lists and combo choices into SQL-style condition strings kept in form fields, and these
' are passed with the two dates as report parameters. The three select/deselect buttons use the
' first letter of their own caption as the toggle state.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Helpers
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports System.Console
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.REPRH
Public Class NR800010
    Dim da As PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    ''' <summary>
    ''' Set to the trimmed grouping caption whenever the grouping changes or the company catalogs
    ''' reload; nothing in this class reads it.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ finishes, so the company combo's selection events
    ''' fired during initial binding do not run FiltraPorEmpresa a second time.
    ''' </summary>
    Private lContinua As Boolean = False

    Dim FiltroEmpresa As String
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaAgrupado As String
    Dim CadenaTipoNomina As String
    Dim CadenaActivo As String

    Private Sub NR800010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cboImpresoras As New ComboBox

        SetCatalogosGenerales_()

    End Sub

#Region "Catalogos"

    ''' <summary>
    ''' Binds the company combo and then either enables every criteria control and loads the first
    ''' company's catalogs, or disables them all when the user has no companies.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This fires SelectedIndexChanged while lContinua is still False, so the catalogs are
            ' loaded by the explicit FiltraPorEmpresa call below instead.
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbDeterminar.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True
            FiltraPorEmpresa()

            dtpInicio.Value = Now.Date
            dtpFinal.Value = Now.Date
            ' Index 2 makes PreparaFiltro build "(ACTIVO <> '')", and grouping index 0 selects
            ' CLAVE_DEPTO.
            cmbPersonal.SelectedIndex = 2
            cmbAgrupar.SelectedIndex = 0
            cmbDeterminar.SelectedIndex = 0

            lContinua = True

        Else
            ' With btnAceptar disabled the report cannot be launched, so FiltroEmpresa and the
            ' filter strings are never read unset.
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbDeterminar.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub

#End Region

    Private Sub NR800010_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, like Tab.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            ' Runs before the buttons are disabled; if it throws, Catch shows the message and
            ' Finally still re-enables both buttons and the cursor.
            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Using oNomina = New LORVAVEX.NR800010_R
                oNomina.SetParameterValue("@CampoAgrupacion", cmbAgrupar.Text.Trim)
                oNomina.SetParameterValue("@fecha_inicial", dtpInicio.Value)
                oNomina.SetParameterValue("@fecha_final", dtpFinal.Value)
                oNomina.SetParameterValue("@estado", CadenaActivo.Trim)
                oNomina.SetParameterValue("@CVEEMPRESA", FiltroEmpresa.Trim)
                oNomina.SetParameterValue("@CVESUCURSALES", CadenaSucursal.Trim)
                oNomina.SetParameterValue("@TIPONOMINA", CadenaTipoNomina.Trim)
                oNomina.SetParameterValue("@TIPOFACTORES", CadenaTipoTrabajador.Trim)
                oNomina.SetParameterValue("@AGRUPAR", CadenaAgrupado.Trim)
                ' Receives the combo's index, not its text.
                oNomina.SetParameterValue("@DETERMINAR", cmbDeterminar.SelectedIndex)

                ' ShowDialog blocks until the viewer closes, so the report stays open while viewed
                ' and is closed only afterwards.
                Using ofrmVisor = New CR_VISOR
                    ofrmVisor.ReporteLogon(oNomina)
                    ofrmVisor.crvVisor.ReportSource = oNomina
                    ofrmVisor.ShowDialog()
                End Using
                oNomina.Close()
            End Using

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Binds a checked list to a catalog table with the given display and value columns; it returns
    ''' no value.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' One handler serves all three buttons and routes each to its own list.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        ' Matching is by caption, while PreparaFiltro picks the field by index, so captions
        ' "Departamento", "Centro Costo" and "Puesto" must sit at indices 0, 1 and 2 for the list
        ' to match CLAVE_DEPTO, CLAVE_CENTRO and CLAVE_PUESTO.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            ' Every uppercase "S" in the caption becomes "Des", so the caption no longer starts
            ' with "S" and selecdeselec treats the list as fully checked.
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True : btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True : btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True : btnSeleccion4.Enabled = True

        Else
            ' For the other groupings the list is cleared and disabled, because PreparaFiltro then
            ' builds a "<> ''" condition instead of reading checked items.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False : btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Builds each condition string from the current controls. Checked values are single-quoted
    ''' with embedded quotes doubled, so checked values 01 and O'K give "(CLAVE_SUCURSAL in
    ''' ('01','O''K'))".
    ''' </summary>
    Private Sub PreparaFiltro()

        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""
        Dim Campo As String
        Dim valor As String
        Dim k As Integer

        '**************************************
        '			SUCURSAL
        '**************************************
        Campo = "CLAVE_SUCURSAL"
        Dim col = chkSucursales.CheckedItems
        If col.Count > 0 Then
            CadenaSucursal = "(" & Campo & " in ("
            For i As Integer = 0 To col.Count - 1
                ' Selecting each checked item is how its ValueMember is read through
                ' SelectedValue; as a side effect the list's selection ends on the last checked
                ' item.
                chkSucursales.SelectedItem = col(i)
                valor = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal &= "'" & valor.Replace("'", "''") & "'"
                If i < col.Count - 1 Then CadenaSucursal &= ","
            Next
            CadenaSucursal &= "))"
        Else
            ' With nothing checked the branch string is "(CLAVE_SUCURSAL in (''))", whereas an
            ' empty worker-type list below leaves CadenaTipoTrabajador as an empty string.
            CadenaSucursal = "(" & Campo & " in (''))"
        End If

        '**************************************
        '			TIPO TRABAJADOR
        '**************************************
        Campo = "CLAVE_FACTOR"
        Dim colF = chkTipoTrabajador.CheckedItems
        If colF.Count > 0 Then
            CadenaTipoTrabajador = "(" & Campo & " in ("
            For i As Integer = 0 To colF.Count - 1
                chkTipoTrabajador.SelectedItem = colF(i)
                valor = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador &= "'" & valor.Replace("'", "''") & "'"
                If i < colF.Count - 1 Then CadenaTipoTrabajador &= ","
            Next
            CadenaTipoTrabajador &= "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        '**************************************
        '         GENERALES TIPO NOMINA TRABS
        '**************************************
        If cmbAgrupar.SelectedIndex = 0 Then
            Campo = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            Campo = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            Campo = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            Campo = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            Campo = "CLAVE_COMPANIA"
        End If

        '**************************************
        '           FILTRO AGRUPAR POR
        '**************************************

        If (cmbAgrupar.SelectedIndex = 0) Or (cmbAgrupar.SelectedIndex = 1) Or (cmbAgrupar.SelectedIndex = 2) Then
            Dim cold = chkAgrupado.CheckedItems
            If cold.Count > 0 Then
                CadenaAgrupado = "(" & Campo & " in ("
                For i As Integer = 0 To cold.Count - 1
                    chkAgrupado.SelectedItem = cold(i)
                    valor = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado &= "'" & valor.Replace("'", "''") & "'"
                    If i < cold.Count - 1 Then CadenaAgrupado &= ","
                Next
                CadenaAgrupado &= "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            ' Branch and company grouping use a fixed "<> ''" condition on their key column, e.g.
            ' "(CLAVE_SUCURSAL <> '')".
            CadenaAgrupado = "(" & Campo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = "(" & Campo & " <> '')"
        End If

        '**************************************
        '         ESTADO PERSONAL
        '**************************************
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = "(ACTIVO = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = "(ACTIVO = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = "(ACTIVO <> '')"
        End If

        '**************************************
        '           TIPO NOMINA
        '**************************************
        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina &= "(CLAVE_NOMINA <> '')"
        Else
            CadenaTipoNomina &= "(CLAVE_NOMINA = '" & cmbNomina.SelectedValue.Trim.Replace("'", "''") & "')"
        End If

    End Sub

    ''' <summary>
    ''' Reloads every company-dependent catalog, rebinds the lists and type combo, resets their
    ''' check states and rebinds the grouping list for the current grouping choice.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        ' Through ValueMember this is the CLAVE_COMPANIA of the selected row.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        '**************************************
        '           FILTROS DE SELECCION (CHK LST)
        '**************************************

        '			SUCURSAL
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        '			TIPO FACTORES
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        '           GENERALES AGRUPADO POR
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        '          COMBOS NOMINA
        Dim dtTIPONOMINA As DataTable = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DataSource = dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Setting index 0 requires the returned table to hold at least one row.
        cmbNomina.SelectedIndex = 0

        ' After rebinding, each list is checked fully when nothing is checked or its button
        ' caption starts with "S", and unchecked otherwise.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' Repeats the grouping handler's logic because the catalog tables were just replaced, and
        ' chkAgrupado is still bound to the previous company's table until here.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True : btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True : btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True : btnSeleccion4.Enabled = True

        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False : btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Only reacts once initial loading has set lContinua.
        If lContinua Then FiltraPorEmpresa()
    End Sub

    Private Sub dtpInicio_ValueChanged(sender As Object, e As EventArgs) Handles dtpInicio.ValueChanged
        ' Keeps start no later than end: moving the start to the 10th while the end is the 5th
        ' moves the end to the 10th; the other handler then finds nothing to change, so the two do
        ' not loop.
        If dtpInicio.Value > dtpFinal.Value Then dtpFinal.Value = dtpInicio.Value
    End Sub

    Private Sub dtpFinal_ValueChanged(sender As Object, e As EventArgs) Handles dtpFinal.ValueChanged
        If dtpFinal.Value < dtpInicio.Value Then dtpInicio.Value = dtpFinal.Value
    End Sub

    ''' <summary>
    ''' Checks every item when none are checked or the caption begins with "S", then swaps "S" for
    ''' "Des" in the caption; otherwise unchecks every item and swaps back.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim var As String = Mid(boton.Text, 1, 1)
        If (chkList.CheckedItems.Count = 0) Or (var = "S") Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        ' Sets each item's state both ways; an empty list leaves the loop without iterating.
        For x As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Checked)
            chkList.SetItemChecked(x, True)
        Next
    End Sub

    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        ' Same pattern as CheckListItems_, clearing each item.
        For x As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Unchecked)
            chkList.SetItemChecked(x, False)
        Next
    End Sub

End Class
End Namespace
