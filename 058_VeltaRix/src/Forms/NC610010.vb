' Sets up yearly or monthly adjustment runs for a company and a payroll type, then opens a
' separate dialog to run them. On load, the form fills the company list for the logged-in user and
' then the payroll types for the chosen company. Each time the company changes, it reloads those
' payroll types. The Operation combo decides the path: index 0 runs the yearly adjustment and
' enables its extra fields, and any other index runs the monthly one. Both paths check the inputs,
' copy the values onto a new modal form, then re-enable and dispose of it.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace Forms
Public Class NC610010
    ''' <summary>
    ''' Business-layer object that serves every catalog lookup on this form: companies, payroll
    ''' types, absence types and IMSS branches.
    ''' </summary>
    Dim Calculo As New GarreVel.BusinessLayer.CLS_CalculoBAL
    Dim _tiponomina As String
    Dim _CveEmpresa As String
    Dim dtAUSENTISMOS As DataTable
    Dim dtRAMASIMSS As DataTable
    Dim dtEMPRESAS As DataTable
    Dim lSeleccionado As Boolean = True
    Dim cargado As Boolean = False
    ''' <summary>
    ''' Stays False until the catalogs are first loaded, so the SelectedIndexChanged raised by
    ''' binding cmbEmpresas does not reload payroll types a second time.
    ''' </summary>
    Dim lcontinua As Boolean = False

    Private Sub NC610010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Catalogs must load before lcontinua is set, because SetCatalogosGenerales_ already calls
        ' FiltraDatos itself.
        Call SetCatalogosGenerales_()
        lcontinua = True
        Me.txtAnio.Text = Date.Now.Year
        Me.cmbDevolverISPT.SelectedIndex = 0
        Me.cmbPrevision.SelectedIndex = 0
        Me.cmbAplicaCred.SelectedIndex = 0
        ' Index 0 selects the yearly run, which leaves the yearly-only fields enabled.
        Me.cmbOperacion.SelectedIndex = 0
        cargado = True
    End Sub

    Private Sub NC610010_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Lets Enter move focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub


    Private Sub btnAjuste_Click(sender As Object, e As EventArgs) Handles btnAjuste.Click
        If cmbOperacion.SelectedIndex = 0 Then
            Call Ajuste_Anual()
        Else
            Call Ajuste_Mensual()
        End If
    End Sub

    Private Sub Ajuste_Anual()
        Dim frm As NC620010 = Nothing
        Try
            ' The form stays disabled while the modal dialog is open. The Finally block re-enables
            ' it and disposes of the dialog, even when validation fails (frm is still Nothing) or
            ' an exception is thrown.
            If validaCampos() Then
                Me.Enabled = False
                frm = New NC620010()
                frm.Anio = txtAnio.Text.Trim()
                frm.DiasMayor = txtDiasMayor.Text.Trim()
                frm.IngresoMayor = txtIngresoMayor.Text.Trim()
                frm.DevolverISPT = cmbDevolverISPT.Text.Trim
                frm.AplicaCred = cmbAplicaCred.Text.Trim
                frm.CveEmpresa = _CveEmpresa.Trim
                frm.SP_TipoNomina_CALCULO = cmbNomina.SelectedValue
                frm.Label1.Text = "AJUSTE ANUAL  " + txtAnio.Text.Trim
                frm.Label6.Text = cmbEmpresas.Text.Trim
                frm.Prevision = cmbPrevision.Text.Trim
                ' The dialog receives the checkbox state as the text "SI" or "NO", not as a
                ' Boolean.
                frm.NominaActual = IIf(chkNominaActual.Checked, "SI", "NO")
                frm.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAjuste_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If frm IsNot Nothing Then frm.Dispose()
        End Try

    End Sub

    Private Sub Ajuste_Mensual()
        Dim frm As NC620012 = Nothing
        Try
            If validaCampos() Then
                Me.Enabled = False
                frm = New NC620012()
                frm.Anio = txtAnio.Text.Trim()
                ' The combo index itself is passed as the month, so the order of items in
                ' cmbOperacion matters: index 0 is taken by the yearly run.
                frm.Mes = cmbOperacion.SelectedIndex
                frm.CveEmpresa = _CveEmpresa.Trim
                frm.SP_TipoNomina_CALCULO = cmbNomina.SelectedValue
                ' Mid skips the first six characters of the upper-cased operation text and keeps
                ' up to 30 characters, starting at character 7.
                frm.Label1.Text = "AJUSTE MENSUAL " + Mid(cmbOperacion.Text.ToUpper, 7, 30) + " " + txtAnio.Text.Trim
                frm.Label6.Text = cmbEmpresas.Text.Trim
                frm.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("Ajuste_Mensual : " & ex.Message)
        Finally
            Me.Enabled = True
            If frm IsNot Nothing Then frm.Dispose()
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub txts_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDiasMayor.KeyPress, txtIngresoMayor.KeyPress, txtAnio.KeyPress
        ' Only the income box accepts a decimal point. The days and year boxes accept digits and
        ' backspace only. A return value of 0 means the key is rejected.
        Dim k As Short = Asc(e.KeyChar)
        If sender Is txtIngresoMayor Then
            k = NumerosMonto(k, CType(sender, TextBox).Text, True)
        Else
            k = NumerosMonto(k, CType(sender, TextBox).Text, False)
        End If
        If k = 0 Then e.Handled = True : Return
        e.Handled = False
    End Sub

#Region "Variables_Locales"

    Private Function SetCatalogosGenerales_()
        'Obtiene el Catalogo de Empresas
        Dim Login As String = gUsuario.Login.Trim
        ' If no companies come back, every input and the Adjust button are disabled, so no run can
        ' start.
        dtEMPRESAS = Calculo.GetCatalogoCompaniasPfl(Login)
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            Me.cmbEmpresas.DataSource = dtEMPRESAS
            Me.cmbEmpresas.DisplayMember = "nombre_compania"
            Me.cmbEmpresas.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresas.SelectedIndex = 0
            HabilitaDesa(True)
            Call FiltraDatos()
        Else
            HabilitaDesa(False)
        End If

    End Function

    Private Sub HabilitaDesa(Valor As Boolean)
        Me.cmbEmpresas.Enabled = Valor
        Me.cmbNomina.Enabled = Valor
        Me.txtAnio.Enabled = Valor
        Me.txtDiasMayor.Enabled = Valor
        Me.cmbPrevision.Enabled = Valor
        Me.txtIngresoMayor.Enabled = Valor
        Me.cmbDevolverISPT.Enabled = Valor
        Me.cmbAplicaCred.Enabled = Valor
        Me.btnAjuste.Enabled = Valor
        Me.chkNominaActual.Enabled = Valor
    End Sub

    Private Sub FiltraDatos()
        ' The company key is read from SelectedValue, which is bound to CLAVE_COMPANIA. Both run
        ' paths pass it on trimmed.
        _CveEmpresa = cmbEmpresas.SelectedValue
        Me.cmbNomina.DataSource = Calculo.GetCatalogoTiposNominaPfl(gUsuario.Login.Trim, Me._CveEmpresa.Trim)
        Me.cmbNomina.DisplayMember = "descripcion"
        Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' The first payroll type is selected only when the catalog returned rows, which avoids
        ' setting an index on an empty list.
        If Me.cmbNomina.Items.Count > 0 Then Me.cmbNomina.SelectedIndex = 0
        dtAUSENTISMOS = Calculo.GetCatalogoTipoAusentismosEmpresa(_CveEmpresa.Trim)
        dtRAMASIMSS = Calculo.GetCatalogoRamaImss
    End Sub

    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cadena As String = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            cadena = campo + " IN ("
            For i As Integer = 0 To clb.CheckedItems.Count - 1
                ' Each checked item is made the selected item so that SelectedValue returns its
                ' bound value. For example, checked values 01 and 02 give "campo IN ('01','02'"
                ' before the trailing comma is removed and the closing parentheses are added.
                clb.SelectedItem = clb.CheckedItems.Item(i)
                cadena = cadena + "'" + clb.SelectedValue.ToString().Trim + "',"
            Next
            ' Removes the comma left after the last quoted value.
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena = cadena + "))"
        End If
        Return cadena
    End Function

    Private Sub CheckCLB_(clb As CheckedListBox)
        For n As Integer = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(n, CheckState.Checked)
            clb.SetItemChecked(n, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(clb As CheckedListBox)
        For n As Integer = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(n, CheckState.Unchecked)
            clb.SetItemChecked(n, False)
        Next
    End Sub

    Private Sub selecdeselec(ByVal sender As Object, clb As CheckedListBox, boton As Button, ByVal e As System.EventArgs, opcion As Integer)
        Dim jj As String = Mid(boton.Text, 1, 1)
        ' The button's first letter is read as its state. When nothing is checked, or the text
        ' starts with "S", every item is checked and the label is switched to its "Des" form.
        ' Otherwise every item is unchecked and the label is switched back.
        If clb.CheckedItems.Count = 0 Or jj = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Days and income are only checked for being non-empty. These checks run for the yearly run only.
    ''' </summary>
    Function validaCampos() As Boolean

        '''''''' EJERCICIO
        If txtAnio.Text = String.Empty Then
            txtAnio.Focus()
            MessageBox.Show("Necesita capturar el año a Calcular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' A year is only checked for having at least four characters. The key filter has already
        ' limited it to digits.
        If txtAnio.Text.Length < 4 Then
            txtAnio.Focus()
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If


        '''''' DÍAS
        If cmbOperacion.SelectedIndex = 0 AndAlso txtDiasMayor.Text = String.Empty Then
            txtDiasMayor.Focus()
            MessageBox.Show("Se necesita capturar el Mínimo de Días a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If


        '''''''' INGRESOS
        If cmbOperacion.SelectedIndex = 0 AndAlso txtIngresoMayor.Text = String.Empty Then
            txtIngresoMayor.Focus()
            MessageBox.Show("Se necesita capturar el Ingreso Mayor a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    Function NumerosAnios(ByVal KeyAscii As Short, ByVal texto As String, ByVal anio As String) As Short
        ' Backspace (8) always passes. Any other key passes only if its character appears in the
        ' anio string, and otherwise 0 is returned.
        If KeyAscii = 8 Then
            NumerosAnios = KeyAscii : Exit Function
        End If
        If InStr(anio, Chr(KeyAscii)) = 0 Then NumerosAnios = 0 : Exit Function
        NumerosAnios = KeyAscii
    End Function

    Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String, ByVal Punto As Boolean) As Short
        If Keyascii = 8 Then
            NumerosMonto = Keyascii : Exit Function
        Else
            ' Digits pass and everything else returns 0. The return value is never set explicitly
            ' for a rejected key, so it is left at its default of 0.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If
            If Punto Then
                Select Case Keyascii
                    Case 46
                        ' A period (46) is accepted only when Punto is True and the text has no
                        ' period yet. For example, text "12.5" with another "." returns 0.
                        If InStr(texto, ".") = 0 Then NumerosMonto = Keyascii : Exit Function
                End Select
            End If
        End If

    End Function

#End Region

    Private Sub cmbEmpresas_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresas.SelectedIndexChanged
        ' Skipped during the initial load, when SetCatalogosGenerales_ already runs FiltraDatos.
        If lcontinua = True Then
            Call FiltraDatos()
        End If
    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ' The yearly run's extra inputs and their labels are enabled only for index 0, matching
        ' the yearly-only checks in validaCampos.
        If cmbOperacion.SelectedIndex = 0 Then
            Me.Label4.Enabled = True
            Me.txtDiasMayor.Enabled = True
            Me.Label3.Enabled = True
            Me.cmbPrevision.Enabled = True
            Me.Label6.Enabled = True
            Me.txtIngresoMayor.Enabled = True
            Me.Label2.Enabled = True
            Me.cmbDevolverISPT.Enabled = True
            Me.Label7.Enabled = True
            Me.cmbAplicaCred.Enabled = True
            Me.chkNominaActual.Enabled = True
        Else
            Me.Label4.Enabled = False
            Me.txtDiasMayor.Enabled = False
            Me.Label3.Enabled = False
            Me.cmbPrevision.Enabled = False
            Me.Label6.Enabled = False
            Me.txtIngresoMayor.Enabled = False
            Me.Label2.Enabled = False
            Me.cmbDevolverISPT.Enabled = False
            Me.Label7.Enabled = False
            Me.cmbAplicaCred.Enabled = False
            Me.chkNominaActual.Enabled = False
        End If
    End Sub
End Class
End Namespace
