' Drives the filter screen for a payroll report: on load it fills the company combo from the
' user's profile catalog, and each company change reloads branches, trusts, cost centers, payroll
' types and periods for that company. Branches, trusts and the cost centers loaded for the checked
' trusts all start fully checked. On accept, the checked items of each list become quoted,
' parenthesized lists, which go to NR990014 with the payroll type, period, status and dates, and
' that form is shown modally. The flag lContinua keeps the change handlers idle until the initial
' load has found at least one company. Accept stays enabled only while all three lists have
' something checked.
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports MinetraCore
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.Resources
Namespace ESPIRIT.REPNOM
Public Class NR990013

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtCOMPANIAS, dtPERIODOS, dtSUCURSALES As DataTable
    Dim dtFIDEICOMISOS, dtCENTROCOSTO As DataTable
    ''' <summary>
    ''' Set True only after SetCatalogosGenerales_ has loaded companies and run the first
    ''' FiltraPorEmpresa, so events raised while the combos are being bound do nothing. If no
    ''' company is found it stays False, and every handler that checks it stays inert.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Filter strings are rebuilt from the checked lists each time Accept is pressed, so values
    ''' left over from earlier filtering are overwritten before they are passed on.
    ''' </summary>
    Dim FiltroEmpresa, FiltroFideicomiso As String
    Dim FiltroSucursales As String
    Dim FiltroCentrosCosto As String
    Dim FiltroNomina As String
    Dim chklcompapun As Integer
    Dim cargado As Boolean = False
    Public Event clb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub NR990013_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

#Region "metodos de inicio"
    Private Sub SetCatalogosGenerales_()


        ' Companies are limited to those in the profile of the logged-in user.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not (dtCOMPANIAS Is Nothing) AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            ' Binding and setting SelectedIndex can raise cmbEmpresa_SelectedIndexChanged, but
            ' lContinua is still False here, so the first company is loaded by the explicit call
            ' below.
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If




    End Sub

    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        ' Resets status and dates on every company change; index 1 of cmbEstadoFin is later
        ' reported as "Abiertos" in the accept header.
        cargado = False
        cmbEstadoFin.SelectedIndex = 1
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        If Not (dtSUCURSALES Is Nothing) AndAlso dtSUCURSALES.Rows.Count > 0 Then
            chkSucursales.Enabled = True
            btnSeleccion2.Enabled = True
            btnAceptar.Enabled = True
            ' Every branch starts checked, so Accept can go through without the user touching the
            ' list.
            infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            CheckListItems_(chkSucursales)
        Else
            chkSucursales.DataSource = Nothing
            chkSucursales.Enabled = False
            btnSeleccion2.Enabled = False
            btnAceptar.Enabled = False
        End If

        dtFIDEICOMISOS = CLS_CATALOGOS.GetCatalogoFideicomisos(FiltroEmpresa.Trim, "*", "C")

        If Not (dtFIDEICOMISOS Is Nothing) AndAlso dtFIDEICOMISOS.Rows.Count > 0 Then
            chklcompapun = 0
            chkFideicomisos.Enabled = True
            btnSeleccion3.Enabled = True
            btnAceptar.Enabled = True
            ' Trusts are bound and all checked before FiltraCentroCostos runs, because the
            ' cost-center catalog is queried with the checked trusts.
            infoLstconceptos(chkFideicomisos, dtFIDEICOMISOS, "DESCRIPCION2", "CLAVE")
            CheckListItems_(chkFideicomisos)
        Else
            chklcompapun = 0
            chkFideicomisos.DataSource = Nothing
            chkFideicomisos.Enabled = False
            btnSeleccion3.Enabled = False
            btnAceptar.Enabled = False
        End If
        FiltraCentroCostos()

        ' Binding may raise cmbNomina_SelectedIndexChanged. On the first load lContinua is still
        ' False, which is why FiltraPeriodos is called explicitly afterwards.
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaFideicomisosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        If cmbNomina.Items.Count > 0 Then
            cmbNomina.SelectedIndex = 0
        End If

        FiltraPeriodos()

        ' Runs last, so its count-based result replaces the Enabled values that the branches above
        ' assigned to btnAceptar.
        ValidaChecadas(chkSucursales, chkFideicomisos, chkCentrosCosto, btnAceptar)

    End Sub

    Private Sub FiltraCentroCostos()

        ' With no trust checked the filter is "('')", and that string is still sent to the
        ' catalog.
        FiltroFideicomiso = ArmaCadenaFideicomisos()
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCostoFideicomisos(FiltroEmpresa.Trim, FiltroFideicomiso.Trim)

        If Not (dtCENTROCOSTO Is Nothing) AndAlso dtCENTROCOSTO.Rows.Count > 0 Then
            chkCentrosCosto.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True
            infoLstconceptos(chkCentrosCosto, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkCentrosCosto)
        Else
            chkCentrosCosto.DataSource = Nothing
            chkCentrosCosto.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Builds the list by selecting each checked item and reading SelectedValue, so the last
    ''' checked item is left selected. For checked keys "01" and "07" the result is "('01','07')".
    ''' With nothing checked it is "('')".
    ''' </summary>
    Public Function ArmaCadenaFideicomisos() As String
        cargado = False
        Dim MyCheckedItems As CheckedListBox.CheckedItemCollection
        Dim myColumName As String = "CVE_FIDEICOMISO"

        Dim fldval As String
        Dim Valor As String

        MyCheckedItems = chkFideicomisos.CheckedItems

        If MyCheckedItems.Count > 0 Then
            Valor = "("
            For i As Integer = 0 To MyCheckedItems.Count - 1
                chkFideicomisos.SelectedItem = MyCheckedItems(i)
                fldval = chkFideicomisos.SelectedValue.ToString.Trim
                Valor = Valor & "'" & fldval & "'"
                If i < MyCheckedItems.Count - 1 Then
                    Valor += ","
                End If
            Next
            Valor += ")"
        Else
            Valor = "('')"
        End If

        cargado = True


        Return Valor

    End Function

    ''' <summary>
    ''' Works like ArmaCadenaFideicomisos but over the branch list; values are trimmed before
    ''' quoting.
    ''' </summary>
    Public Function ArmaCadenaSucursales() As String
        Dim MyCheckedItems As CheckedListBox.CheckedItemCollection
        Dim myColumName As String = "CLAVE_SUCURSAL"

        Dim fldval As String
        Dim Valor As String

        MyCheckedItems = chkSucursales.CheckedItems

        If MyCheckedItems.Count > 0 Then
            Valor = "("
            For i As Integer = 0 To MyCheckedItems.Count - 1
                chkSucursales.SelectedItem = MyCheckedItems(i)
                fldval = chkSucursales.SelectedValue.ToString.Trim
                Valor = Valor & "'" & fldval & "'"
                If i < MyCheckedItems.Count - 1 Then
                    Valor += ","
                End If
            Next
            Valor += ")"
        Else
            Valor = "('')"
        End If
        Return Valor

    End Function

    ''' <summary>
    ''' Same pattern for cost centers, whose values come from the "cve1" column bound in
    ''' FiltraCentroCostos.
    ''' </summary>
    Public Function ArmaCadenaCentroCosto() As String
        Dim MyCheckedItems As CheckedListBox.CheckedItemCollection
        Dim myColumName As String = "CLAVE_CCOSTO"

        Dim fldval As String
        Dim Valor As String

        MyCheckedItems = chkCentrosCosto.CheckedItems

        If MyCheckedItems.Count > 0 Then
            Valor = "("
            For i As Integer = 0 To MyCheckedItems.Count - 1
                chkCentrosCosto.SelectedItem = MyCheckedItems(i)
                fldval = chkCentrosCosto.SelectedValue.ToString.Trim
                Valor = Valor & "'" & fldval & "'"
                If i < MyCheckedItems.Count - 1 Then
                    Valor += ","
                End If
            Next
            Valor += ")"
        Else
            Valor = "('')"
        End If
        Return Valor

    End Function
    ''' <summary>
    ''' A missing payroll type clears the period list. Type "F" only shows the settlement panel and
    ''' leaves the period combo as it was, because settlements are filtered by status and date range
    ''' rather than by period.
    ''' </summary>
    Private Sub FiltraPeriodos()
        Dim Valor As String = cmbNomina.SelectedValue
        If Valor Is Nothing Then
            cmbPeriodos.DataSource = Nothing
            Return
        End If
        If Valor.Trim <> "F" Then
            PnlFiniquitos.Visible = False
            ' Periods depend on both the payroll type and the current company, so this must run
            ' after FiltroEmpresa is set.
            dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            If cmbPeriodos.Items.Count > 0 Then
                cmbPeriodos.SelectedIndex = 0
            End If
        Else
            PnlFiniquitos.Visible = True
        End If

    End Sub
#End Region


    Private Sub NR990013_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'hace que el enter funcione como un tab
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)

    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try

            Dim CvePeriodo As String
            Dim EstadoFin As Integer
            Dim FecIni As Date
            Dim FecFin As Date

            FiltroSucursales = ArmaCadenaSucursales()
            FiltroFideicomiso = ArmaCadenaFideicomisos()
            FiltroCentrosCosto = ArmaCadenaCentroCosto()
            FiltroNomina = cmbNomina.SelectedValue

            ' The period is taken from the combo text, which shows CLAVE_PERIODO.
            CvePeriodo = cmbPeriodos.Text.Trim
            EstadoFin = cmbEstadoFin.SelectedIndex
            FecIni = dtpFechaIni.Value.Date
            FecFin = dtpFechaFin.Value.Date
            Dim sNomPer As String
            ' For settlements the header gives status and dates: a status index of 0 reads
            ' "Cerrados", any other index reads "Abiertos", and dates are formatted dd/MM/yyyy.
            If FiltroNomina = "F" Then
                sNomPer = "Nomina: Finiquitos " & IIf(EstadoFin = 0, "Cerrados", "Abiertos") & "  Del " & Format(FecIni, "dd/MM/yyyy") & " Al " & Format(FecFin, "dd/MM/yyyy")
            Else
                sNomPer = "Nomina: " & cmbNomina.Text.Trim + " Periodo : " & CvePeriodo.Trim
            End If

            Dim frm As New NR990014()


            frm.TextBox1.Text = FiltroEmpresa.Trim & " - " & cmbEmpresa.Text.Trim
            frm.TextBox2.Text = sNomPer.Trim

            frm.FiltroEmpresa = FiltroEmpresa.Trim
            frm.FiltroFideicomiso = FiltroFideicomiso.Trim
            frm.FiltroSucursales = FiltroSucursales.Trim
            frm.FiltroCentrosCosto = FiltroCentrosCosto.Trim
            frm.FiltroNomina = FiltroNomina.Trim
            frm.CvePeriodo = CvePeriodo.Trim
            frm.EstadoFin = EstadoFin
            frm.FecIni = FecIni
            frm.FecFin = FecFin
            ' A form shown with ShowDialog is not disposed when it closes, hence the explicit
            ' Dispose after it returns.
            frm.ShowDialog()
            frm.Dispose()


        Catch ex As Exception
            ' Any failure while building the filters or showing the report is reported in a
            ' message box instead of being propagated.
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Binds a checked list to a catalog table, showing one column and using another as the value.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three toggle buttons. Toggling trusts also reloads cost centers,
    ''' since that list is derived from the checked trusts.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion4.Click, btnSeleccion3.Click, btnSeleccion2.Click


        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkFideicomisos, btnSeleccion3, 1)
            FiltraCentroCostos()
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkCentrosCosto, btnSeleccion4, 1)
        End If
        ValidaChecadas(chkSucursales, chkFideicomisos, chkCentrosCosto, btnAceptar)
    End Sub

    ''' <summary>
    ''' The first letter of the caption decides the action. An empty list, or a caption starting
    ''' with "S", checks everything and turns every "S" into "Des" (for example "Seleccionar"
    ''' becomes "Deseleccionar"); otherwise it unchecks everything and turns "Des" back into "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim desmarq As String
        desmarq = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or desmarq = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Accept is enabled only when each of the three lists has at least one checked item; for
    ''' example, counts of 3, 0 and 2 disable it.
    ''' </summary>
    Private Sub ValidaChecadas(ByVal chkList1 As CheckedListBox, ByVal chkList2 As CheckedListBox, ByVal chkList3 As CheckedListBox, ByVal botonAceptar As Button)
        Dim checada1 As Integer = chkList1.CheckedItems.Count
        Dim checada2 As Integer = chkList2.CheckedItems.Count
        Dim checada3 As Integer = chkList3.CheckedItems.Count

        botonAceptar.Enabled = True
        If checada1 = 0 Or checada2 = 0 Or checada3 = 0 Then
            botonAceptar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Checks every item in order by index; an empty list is left untouched.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Toggles only the combos, date pickers, the branch toggle and Accept; the checked lists and
    ''' the other two toggle buttons are not affected.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbEstadoFin.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnAceptar.Enabled = Valor


    End Sub

    ''' <summary>
    ''' Leaving the trust list rebuilds the cost-center list from the trusts now checked, and every
    ''' cost center ends up checked again.
    ''' </summary>
    Private Sub chkFideicomisos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFideicomisos.LostFocus
        If lContinua Then
            FiltraCentroCostos()
        End If
    End Sub

    ''' <summary>
    ''' Leaving the branch or cost-center list re-evaluates whether Accept can be used.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus, chkCentrosCosto.LostFocus
        If lContinua Then
            ValidaChecadas(chkSucursales, chkFideicomisos, chkCentrosCosto, btnAceptar)
        End If
    End Sub

End Class
End Namespace
