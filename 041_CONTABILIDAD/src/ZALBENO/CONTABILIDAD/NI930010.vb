' A Windows form that gathers the parameters for an accounting policy run and passes them to an
' NI930011 form. On load it binds the companies allowed for the logged-in user. Each company
' choice reloads, in cascade, that company's branches, its payroll types and the closed periods of
' the selected payroll. Choosing a period looks up that period's start, end and payment dates. The
' lContinua flag stays False until the first cascade finishes, so the selection-changed handlers
' do nothing while the combos are first being bound.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess.DataHelper

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.PROCNASA.DataAccess
Imports Microsoft.VisualBasic
Imports System.io

Namespace ZALBENO.CONTABILIDAD
Public Class NI930010
    Inherits System.Windows.Forms.Form

    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private row As DataRow
    Private lCancelar As Boolean = False
    Private dt As DataTable
    Private dtPERIODOS As DataTable
    Private dtCOMPANIAS2 As DataTable
    Private dtSUCURSALES As DataTable
    Private FiltroEmpresa As String
    Private lContinua As Boolean = False
    ''' <summary>
    ''' Filled only by SelFechas from the first matching row. When a lookup finds no row they keep
    ''' their earlier values (Date's default if none was ever found) and are still passed to
    ''' NI930011.
    ''' </summary>
    Dim _fecIniPer, _fecFinPer, _fecPago As Date
    Public cmbOpcionSeleccionada As String = ""

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Private Sub NI930010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub
    ''' <summary>
    ''' Fixed starting indexes assume the combos already hold their items; cmbAgrupar must have at
    ''' least five. Company-dependent controls are enabled only when the user has at least one
    ''' company.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        Try
            cmbPoliza.SelectedIndex = 0
            cmbAgrupar.SelectedIndex = 4
            cmbInterface.SelectedIndex = 0
            dtpFechaIni.Value = Now.Date
            dtpFechaFin.Value = Now.Date
            dtpFechaPoliza.Value = Now.Date

            dtCOMPANIAS2 = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(LORVAVEX.ESPIRIT.MOD_GLOBAL.gUSUARIO.Login.Trim)

            ' With no companies, lContinua stays False, so no later selection change triggers any
            ' reload.
            If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS2
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                FiltraPorEmpresa()
                ' Set only after the first full cascade. From now on, binding cmbNomina in
                ' FiltraPorEmpresa also fires cmbNomina_SelectedIndexChanged, so periods may load
                ' twice per company change.
                lContinua = True
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' FiltroEmpresa keeps the selected company key, which FiltraPeriodos and SelFechas reuse later
    ''' for their own queries.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        Try
            FiltroEmpresa = cmbEmpresa.SelectedValue
            dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesUUID(LORVAVEX.ESPIRIT.MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
            infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

            cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(LORVAVEX.ESPIRIT.MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            ' With an empty payroll list no index is set, and the branches and periods still reload.
            If cmbNomina.Items.Count > 0 Then
                cmbNomina.SelectedIndex = 0
            End If

            ' Every branch starts checked, so the list built on accept covers all branches unless
            ' the user unchecks some.
            CheckListItems_(chkSucursales)
            FiltraPeriodos()
        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the old periods first, so a payroll with no value or no closed periods leaves the
    ''' combo empty and disabled instead of showing stale periods.
    ''' </summary>
    Private Sub FiltraPeriodos()
        Try
            dtPERIODOS = Nothing
            cmbPeriodos.DataSource = Nothing
            If Not cmbNomina.SelectedValue Is Nothing Then
                dtPERIODOS = LORVAVEX.ESPIRIT.CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbrado(FiltroEmpresa.Trim, cmbNomina.SelectedValue)
            End If
            cmbPeriodos.Enabled = IIf(Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
            If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
                cmbPeriodos.DataSource = dtPERIODOS
                cmbPeriodos.DisplayMember = "PERIODO"
                cmbPeriodos.ValueMember = "PERIODO"
                cmbPeriodos.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraPeriodos : " & ex.Message)
        End Try
    End Sub
    Private Sub NI930010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Called only to bind a data table to a checked list; it returns nothing.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        End If
    End Sub
    ''' <summary>
    ''' Acts as a toggle. It checks everything when nothing is checked or the button text starts
    ''' with "S"; otherwise it unchecks everything. For example, "Seleccionar" becomes
    ''' "Deseleccionar" after checking, and Replace("Des", "S") turns it back. Replace is
    ''' case-sensitive and changes every uppercase S or "Des" in the text. The opcion argument is
    ''' not read.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letra As String
        letra = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    ''' <summary>
    ''' Setting the check state and then the checked flag gives the same result; each item ends up
    ''' Checked.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next i
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i
    End Sub
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        sbpMensaje.Text = "<F4> Buscar Trabajadores"
    End Sub
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        sbpMensaje.Text = ""
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Only company-dependent inputs are toggled; the policy, grouping and interface selectors stay
    ''' as they are.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    Private Sub cmbRecibos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPoliza.SelectedIndexChanged, cmbRecibos.SelectedIndexChanged
        ' The panel is shown for any policy choice except the first. The handler also fires on
        ' cmbRecibos changes but reads only cmbPoliza.
        pnlFiniquitos.Visible = IIf(cmbPoliza.SelectedIndex = 0, False, True)
    End Sub

    ''' <summary>
    ''' When policy index 1 is chosen, the payroll type is the literal "F" and the payroll
    ''' description and period are empty. Otherwise the values come from the payroll and period
    ''' combos. Interfase receives the index, not the text.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim CadSuc As String = ""
        Try
            ' With AplicaCampo False and branches 01 and 02 checked, CadSuc is ('01','02').
            CadSuc = (ArmaCadenaConCampo(chkSucursales, "", False))
            Dim Frm As NI930011 = New NI930011
            With Frm
                .CveEmp = cmbEmpresa.SelectedValue
                .DesEmp = cmbEmpresa.Text.Trim
                .TipNom = IIf(cmbPoliza.SelectedIndex = 1, "F", cmbNomina.SelectedValue)
                .DesNom = IIf(cmbPoliza.SelectedIndex = 1, "", cmbNomina.Text.Trim)
                .CvePer = IIf(cmbPoliza.SelectedIndex = 1, "", cmbPeriodos.SelectedValue)
                .CadSuc = CadSuc.Trim
                .Agrupa = cmbAgrupar.Text.Trim
                .FecIni = dtpFechaIni.Value
                .FecFin = dtpFechaFin.Value
                .Interfase = cmbInterface.SelectedIndex
                .FecPol = dtpFechaPoliza.Value
                .FecIniPer = _fecIniPer
                .FecFinPer = _fecFinPer
                .Fecpago = _fecPago
                .ShowDialog()
                .Dispose()
            End With
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a parenthesized, single-quoted SQL value list from the ValueMember values of the
    ''' checked items, doubling embedded quotes. With AplicaCampo True, CampoLlave "X" and values A
    ''' and O'B, the result is (X in ('A','O''B')). With nothing checked, the result is ('') or (X
    ''' in ('')). On an exception it shows a message and returns Nothing.
    ''' </summary>
    Public Function ArmaCadenaConCampo(ByVal ListaChk As CheckedListBox, ByVal CampoLlave As String, ByVal AplicaCampo As Boolean) As String
        Try
            Dim CadenaFinal As String
            Dim Contador As Integer
            Dim ItemCollecion As CheckedListBox.CheckedItemCollection = ListaChk.CheckedItems

            If ItemCollecion.Count > 0 Then
                CadenaFinal = IIf(AplicaCampo, "(" + CampoLlave + " in (", "(")
                Dim valueConcepto As String
                For Contador = 0 To ItemCollecion.Count - 1
                    ' The value of a checked item can only be read through SelectedValue, so each
                    ' checked item is selected in turn. The list is left with the last checked
                    ' item selected.
                    ListaChk.SelectedItem = ItemCollecion.Item(Contador)
                    valueConcepto = ListaChk.SelectedValue().ToString.Trim.Replace("'", "''")
                    CadenaFinal += "'" + valueConcepto + "'"
                    If Contador < ItemCollecion.Count - 1 Then
                        CadenaFinal += ","
                    End If
                Next
                CadenaFinal &= IIf(AplicaCampo, "))", ")")
            Else
                CadenaFinal = IIf(AplicaCampo, "(" + CampoLlave + " in (''))", "('')")
            End If
            Return CadenaFinal.Trim
        Catch ex As Exception
            MessageBox.Show("ArmaCadenaConCampo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs both a payroll value and a period text. It joins the header and detail tables on
    ''' NUM_DOC, filters by payroll type, company and period, and uses only the first row. If
    ''' nothing matches, it exits without touching the stored dates or the policy date.
    ''' </summary>
    Private Sub SelFechas()
        If cmbNomina.SelectedValue Is Nothing Then
            Exit Sub
        End If
        dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT D.fha64 AS FECINI, D.fha65 AS FECFIN, D.FECHA_PAGO FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE (E.cve63 = '" & cmbNomina.SelectedValue.ToString.Trim.Replace("'", "''") & "') AND (E.CLAVE_EMPRESA = '" & FiltroEmpresa.Trim.Replace("'", "''") & "') AND (D.cve64 = '" & cmbPeriodos.Text.Trim.Replace("'", "''") & "')", LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Exit Sub
        End If
        _fecPago = CDate(dt.Rows(0)("FECHA_PAGO"))
        _fecIniPer = CDate(dt.Rows(0)("FECINI"))
        _fecFinPer = CDate(dt.Rows(0)("FECFIN"))
        ' The policy date defaults to the period's payment date but can still be edited before
        ' accepting.
        dtpFechaPoliza.Value = _fecPago
    End Sub

    ''' <summary>
    ''' This also fires when FiltraPeriodos binds and selects index 0, so the dates follow the first
    ''' period of each newly loaded list.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        SelFechas()
    End Sub
End Class
End Namespace
