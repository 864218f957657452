' Collects the filters for a year-end bonus calculation and passes them to the NA200010 dialog. On
' load, the company list for the logged-in user is bound. Each company choice then reloads the
' payroll types, branches, worker types, absence types, IMSS branches and years for that company.
' When the calculation starts, each checked list becomes an SQL IN fragment. Those fragments go to
' NA200010 with the company key, year and cut-off flag. The IMSS branch list is usable only while
' the absence with value "I" is checked or every absence is checked.
Namespace ESPIRIT.AGUINALDO
Public Class NA100010

#Region "Variables"
    Private lSeleccionado As Boolean = True
    ''' <summary>
    ''' Stays False until Load finishes, so the absence handler does not toggle the IMSS controls
    ''' while the lists are being bound.
    ''' </summary>
    Private cargado As Boolean = False
    Private dtCOMPANIAS As DataTable
    Private dtTIPOSNOMINA As DataTable
    ''' <summary>
    ''' Company key read from cmbEmpresa.SelectedValue by FiltraporEmpresa; used for every company
    ''' catalog and passed to NA200010 as CveEmpresa.
    ''' </summary>
    Private FiltroEmpresa As String
    Private dtTIPOTRABAJADOR As DataTable
    Private dtAUSENTISMOS As DataTable
    Private dtRAMASIMSS As DataTable
    Private dtEJERCICIOS As DataTable
    ''' <summary>
    ''' Set only after the first catalog load, so binding cmbEmpresa does not fire a second
    ''' FiltraporEmpresa through its change handler.
    ''' </summary>
    Private lcontinua As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

#End Region

#Region " Eventos de la Forma "

    Private Sub NA100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' FiltraporEmpresa is called explicitly inside this, before both flags turn True.
        Call SetCatalogosGenerales_()
        lcontinua = True
        cargado = True
    End Sub


#End Region

#Region "NA100010_KeyDown"
    Private Sub NA100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like Tab, moving focus to the next control.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If

    End Sub
#End Region


#Region "Eventos de Botones"

    Private Sub btnCalculoAguinaldo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculoAguinaldo.Click
        Dim l_frm_aguinaldos As NA200010

        Try
            ' Only blocks when the IMSS list is enabled with nothing checked.
            If validaCampos() Then

                Dim lSP_TipoTrab_kardex As String
                Dim lSP_TipoTrab_aguin As String
                Dim lSP_Ausentismos As String
                Dim lSP_RamasIMSS As String
                Dim lSP_TipoNomina As String
                Dim lSP_Sucursales_aguin As String
                ' Worker types feed two fragments with different column prefixes, one per query.
                ' With values A and B checked, " AND (cve329" becomes " AND (cve329 IN
                ' ('A','B'))". An empty or disabled list yields a single space, so no filter is
                ' added for it.
                lSP_TipoTrab_kardex = Me.armaCadenaSQL(clbTipoTrabajador, " AND (cve329")
                lSP_TipoTrab_aguin = Me.armaCadenaSQL(clbTipoTrabajador, " WHERE (CLAVE_FACTOR")
                lSP_Ausentismos = Me.armaCadenaSQL(clbAusentismos, " AND (D.cve147")
                lSP_RamasIMSS = Me.armaCadenaSQL(clbRamasIMSS, " AND (D.cve356")
                lSP_TipoNomina = Trim(CType(cmbNomina.SelectedValue, String))
                lSP_Sucursales_aguin = Me.armaCadenaSQL(chkLSucursal, " AND (t.cve111")

                ' The Finally block re-enables this form and disposes the dialog, even when
                ' building or showing it throws.
                Me.Enabled = False
                l_frm_aguinaldos = New NA200010
                l_frm_aguinaldos.SP_TipoTrabajador_kardex = lSP_TipoTrab_kardex
                l_frm_aguinaldos.SP_TipoTrabajador_aguinaldo = lSP_TipoTrab_aguin
                l_frm_aguinaldos.SP_Ausentismos = lSP_Ausentismos
                l_frm_aguinaldos.SP_RamasIMSS = lSP_RamasIMSS
                l_frm_aguinaldos.SP_TipoNomina_aguinaldo = lSP_TipoNomina
                l_frm_aguinaldos.SP_Sucursales_aguinaldo = lSP_Sucursales_aguin
                l_frm_aguinaldos.Label4.Text = cmbEmpresa.Text.Trim
                l_frm_aguinaldos.CveEmpresa = FiltroEmpresa.Trim
                l_frm_aguinaldos.Ejercicio = cmbEjercicio.Text.Trim
                ' The flag travels as the text "SI" or "NO", not as a Boolean.
                l_frm_aguinaldos.AplicaCorte = IIf(chkAplicaCorte.Checked, "SI", "NO")
                l_frm_aguinaldos.ShowDialog()

            End If


        Catch ex As Exception
            MessageBox.Show("btnCalculoAguinaldo_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If l_frm_aguinaldos IsNot Nothing Then
                l_frm_aguinaldos.Dispose()
            End If

        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Dispose(True)
    End Sub


    ''' <summary>
    ''' Only the absences button passes opcion 1, so the IMSS controls are re-evaluated after a bulk
    ''' check or uncheck.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, btnSeleccionar2.Click, btnSeleccionar3.Click, btnSeleccionar4.Click
        If sender Is btnSeleccionar1 Then
            Call selecdeselec(sender, clbTipoTrabajador, btnSeleccionar1, e, 0)
        ElseIf sender Is btnSeleccionar2 Then
            Call selecdeselec(sender, clbAusentismos, btnSeleccionar2, e, 1)
        ElseIf sender Is btnSeleccionar3 Then
            Call selecdeselec(sender, clbRamasIMSS, btnSeleccionar3, e, 0)
        ElseIf sender Is btnSeleccionar4 Then
            Call selecdeselec(sender, chkLSucursal, btnSeleccionar4, e, 0)
        End If
    End Sub


    ''' <summary>
    ''' Also runs on mouse and key release, so toggling a check re-evaluates the IMSS controls. The
    ''' later rules override the first: all checked enables them, none checked disables and clears
    ''' them. With an empty list both counts are zero, so the net result is disabled.
    ''' </summary>
    Private Sub clbAusentismos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles clbAusentismos.SelectedIndexChanged, clbAusentismos.MouseUp, clbAusentismos.KeyUp
        If cargado Then

            If clbAusentismos.SelectedValue IsNot Nothing AndAlso clbAusentismos.SelectedValue.ToString.Trim = "I" Then
                If clbAusentismos.CheckedIndices.Contains(clbAusentismos.SelectedIndex) Then
                    Label5.Enabled = True
                    clbRamasIMSS.Enabled = True
                    btnSeleccionar3.Enabled = True
                Else
                    Label5.Enabled = False
                    clbRamasIMSS.Enabled = False
                    btnSeleccionar3.Enabled = False
                    Call UnCheckCLB_(clbRamasIMSS)
                End If

            End If

            If clbAusentismos.CheckedItems.Count = clbAusentismos.Items.Count Then
                Label5.Enabled = True
                clbRamasIMSS.Enabled = True
                btnSeleccionar3.Enabled = True
            End If

            If clbAusentismos.CheckedItems.Count = 0 Then
                Label5.Enabled = False
                clbRamasIMSS.Enabled = False
                btnSeleccionar3.Enabled = False
                Call UnCheckCLB_(clbRamasIMSS)
            End If

        End If
    End Sub

#End Region

#Region "Métodos y Funciones de Seguridad"

    Private Function SetCatalogosGenerales_()

        ' Companies visible to the login user; with none, every input is disabled by
        ' HabilitaDesa(False).
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting the first row gives FiltraporEmpresa a SelectedValue to read.
            cmbEmpresa.SelectedIndex = 0
            Call HabilitaDesa(True)
            Call FiltraporEmpresa()
        Else
            Call HabilitaDesa(False)
        End If

    End Function

    ''' <summary>
    ''' Returns campo + " IN ('v1','v2',...))" for the checked values, or " " when nothing is
    ''' checked or the list is disabled. The extra closing parenthesis matches the one opened inside
    ''' campo.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String

        Dim filtro As String
        Dim i As Integer

        filtro = " "

        If clb.CheckedItems.Count > 0 And clb.Enabled Then

            filtro = campo & " IN ("

            For i = 0 To clb.CheckedItems.Count - 1

                ' Selecting each checked item makes SelectedValue return its ValueMember. This
                ' leaves the selection on the last checked item.
                clb.SelectedItem = clb.CheckedItems(i)
                ' Single quotes inside a value are doubled so the literal stays one SQL string.
                filtro = filtro & "'" & clb.SelectedValue.ToString.Trim.Replace("'", "''") & "',"


            Next

            ' Drops the trailing comma after the last value.
            filtro = Mid(filtro, 1, Len(filtro) - 1)

            filtro = filtro & "))"

        End If

        Return filtro

    End Function

    ''' <summary>
    ''' Checks every item in the list.
    ''' </summary>
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)

        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next

    End Sub

    ''' <summary>
    ''' Unchecks every item; used when the IMSS list is disabled so no stale choices reach the
    ''' filters.
    ''' </summary>
    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)

        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next

    End Sub

    ''' <summary>
    ''' Toggles a whole list, using the button caption as state. If the caption starts with "S", or
    ''' nothing is checked, all items are checked and "S" becomes "Des". Otherwise all are unchecked
    ''' and "Des" becomes "S". So a caption "Seleccionar" turns into "Deseleccionar" and back, since
    ''' Replace matches only an uppercase S.
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim str As String
        str = Mid(boton.Text, 1, 1)

        If clb.CheckedItems.Count = 0 Or str = "S" Then
            Call CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

        If opcion = 1 Then
            Call clbAusentismos_SelectedIndexChanged(sender, e)
        End If

    End Sub

    Public Function validaCampos() As Boolean

        If clbRamasIMSS.Enabled And clbRamasIMSS.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar al menos un Tipo de Incapacidad", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

#End Region

    ''' <summary>
    ''' Rebinds every catalog for the selected company. Worker types and branches start fully
    ''' checked. Absences and IMSS branches start unchecked, and the IMSS catalog does not depend on
    ''' the company.
    ''' </summary>
    Private Sub FiltraporEmpresa()


        'Obtener Tipos de Nomina
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        'Sucursales
        chkLSucursal.DataSource = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        chkLSucursal.DisplayMember = "nombre_sucursal"
        chkLSucursal.ValueMember = "CLAVE_SUCURSAL"

        'Obtener Tipos de Trabajador
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        clbTipoTrabajador.DataSource = dtTIPOTRABAJADOR
        clbTipoTrabajador.DisplayMember = "nombre_factor"
        clbTipoTrabajador.ValueMember = "CLAVE_FACTOR"

        'Obtener Tipo de Ausentismos
        dtAUSENTISMOS = CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa(FiltroEmpresa.Trim)
        clbAusentismos.DataSource = dtAUSENTISMOS
        clbAusentismos.DisplayMember = "CLAVE_DESCRIPCION"
        clbAusentismos.ValueMember = "CLAVE_AUSENTISMO"

        'Obtener Ramas IMSS
        dtRAMASIMSS = CLS_CATALOGOS.GetCatalogoRamaImss()
        clbRamasIMSS.DataSource = dtRAMASIMSS
        clbRamasIMSS.DisplayMember = "descripcion"
        clbRamasIMSS.ValueMember = "CLAVE_RAMA"

        'Obtener Ejercicios a Acumular
        dtEJERCICIOS = CLS_AGUINALDO.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        cmbEjercicio.SelectedIndex = 0

        Call CheckCLB_(clbTipoTrabajador)
        Call CheckCLB_(chkLSucursal)


    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load has done the first fill.
        If lcontinua Then Call FiltraporEmpresa()
    End Sub

    ''' <summary>
    ''' Enables or disables the combos, the select buttons, the calculate button and the cut-off
    ''' check together. The checked lists themselves are not touched here.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbEjercicio.Enabled = Valor
        btnSeleccionar1.Enabled = Valor
        btnSeleccionar2.Enabled = Valor
        btnSeleccionar3.Enabled = Valor
        btnSeleccionar4.Enabled = Valor
        btnCalculoAguinaldo.Enabled = Valor
        chkAplicaCorte.Enabled = Valor
    End Sub

End Class
End Namespace
