' Collects the parameters for an adjustment run (company, year, minimum days, income threshold,
' prevision, ISPT return, credit and projection days) and opens NC620011 as a modal dialog with
' them. On load it reads the operation mode, loads the year and company lists from CLS_CATALOGOS,
' and then sets the default values. Each later company change reloads the per-company absence
' catalog and the IMSS branch catalog through FiltraDatos, but only once lcontinua is set. Key
' handlers filter the characters typed into the numeric boxes.
Namespace ESPIRIT.CALCULO
Public Class NC610011
    Private _tiponomina, _CveEmpresa As String
    Private dtAUSENTISMOS, dtRAMASIMSS, dtEMPRESAS As DataTable
    Private lSeleccionado As Boolean = True
    Private cargado As Boolean = False
    ''' <summary>
    ''' Gate for cmbEmpresas_SelectedIndexChanged: while False, a selection change updates
    ''' chkAgrupar but does not reload catalogs.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private dtEJERCICIOS As Data.DataTable
    ''' <summary>
    ''' True when CLS_PARAMETROS reports the mode is on; it decides whether the operation combo is
    ''' shown and which index it holds.
    ''' </summary>
    Private OPERACION As Boolean

    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Order matters: ValidaEsNorberia must set cmbOperacion first, because SetCatalogosGenerales_
    ''' loads the year list using its SelectedIndex. lcontinua stays False until the catalogs are
    ''' bound, so selection changes raised while binding cmbEmpresas do not call FiltraDatos;
    ''' SetCatalogosGenerales_ calls it once itself.
    ''' </summary>
    Private Sub NC610011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lsVersion As String
        lsVersion = My.Application.Info.Copyright.ToString.Trim
        Dim versionSistema As String = "19.12.03.1115"

        'CONTROLANDO EL NOMBRE DE LA PANTALLA
        sbpMensaje.Text = versionSistema.Trim

        ' CONTROLANDO EL TIPO DE OPERACION
        Call ValidaEsNorberia()

        Call SetCatalogosGenerales_()

        lcontinua = True
        ' Defaults are set after the catalogs are bound; the projection starts at 30 days.
        cmbDevolverISPT.SelectedIndex = 0
        cmbPrevision.SelectedIndex = 0
        cmbAplicaCred.SelectedIndex = 0
        txtProyeccion.Text = "30"

        cargado = True
    End Sub

    Private Sub NC610011_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward as Tab would, so users can step through the fields with
            ' Enter.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAjuste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAjuste.Click
        Dim frmAjuste As NC620011
        Try
            ' Only the days and income boxes are checked for emptiness. A failing CInt or CDbl on
            ' another field throws, and the exception is shown by the Catch below.
            If validaCampos() Then
                ' The form stays disabled while the dialog is open; Finally re-enables it and
                ' disposes the dialog even after an error.
                Me.Enabled = False
                frmAjuste = New NC620011
                frmAjuste.CveEmpresa = _CveEmpresa.Trim
                frmAjuste.Anio = CInt(cmbAnio.Text.Trim)
                frmAjuste.DiasMayor = CInt(txtDiasMayor.Text.Trim)
                frmAjuste.Prevision = cmbPrevision.Text.Trim
                frmAjuste.IngresoMayor = CDbl(txtIngresoMayor.Text.Trim)
                frmAjuste.DevolverISPT = cmbDevolverISPT.Text.Trim
                frmAjuste.AplicaCred = cmbAplicaCred.Text.Trim
                frmAjuste.DiasProyecta = CInt(txtProyeccion.Text.Trim)
                frmAjuste.Label6.Text = cmbEmpresas.Text.Trim
                ' The dialog receives the grouping choice as the text "SI" or "NO", not as a
                ' Boolean.
                frmAjuste.Agrupar = CStr(IIf(chkAgrupar.Checked, "SI", "NO"))
                ' Passes the raw index (0 = Norberia, 1 = Normal), not the text.
                frmAjuste.Operacion = cmbOperacion.SelectedIndex
                frmAjuste.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAjuste_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not frmAjuste Is Nothing Then
                frmAjuste.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub txts_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtIngresoMayor.KeyPress, txtDiasMayor.KeyPress
        Dim resultado As Short
        resultado = CShort(Asc(e.KeyChar))

        ' Only the income box accepts a decimal point; the days box accepts digits only.
        If sender Is txtIngresoMayor Then
            resultado = NumerosMonto(resultado, CType(sender, TextBox).Text, True)
        Else

            resultado = NumerosMonto(resultado, CType(sender, TextBox).Text, False)
        End If

        ' A zero from the filter means the key is rejected; setting Handled stops the character
        ' from reaching the box.
        If resultado = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Function SetCatalogosGenerales_()
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosNorberia(cmbOperacion.SelectedIndex)
        ' With no years, the combo is cleared and disabled. HabilitaDesa below then sets
        ' cmbAnio.Enabled again from the company result.
        If Not dtEJERCICIOS Is Nothing AndAlso dtEJERCICIOS.Rows.Count > 0 Then
            cmbAnio.DataSource = dtEJERCICIOS
            cmbAnio.DisplayMember = "ANIO"
            cmbAnio.ValueMember = "ANIO"
            cmbAnio.Enabled = True
        Else
            cmbAnio.DataSource = Nothing
            cmbAnio.Enabled = False
        End If

        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasAll_Pfl_(gUSUARIO.Login.Trim)
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresas.DataSource = dtEMPRESAS
            cmbEmpresas.DisplayMember = "descripcion_compania"
            cmbEmpresas.ValueMember = "CLAVE_COMPANIA"
            ' Setting the index raises SelectedIndexChanged, which sets chkAgrupar. Because
            ' lcontinua is still False, FiltraDatos is called explicitly below.
            cmbEmpresas.SelectedIndex = 0

            Call HabilitaDesa(True)
            Call FiltraDatos()
        Else
            ' With no companies, every input and the adjustment button stay disabled, so no run
            ' can start.
            Call HabilitaDesa(False)
        End If
    End Function

    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresas.Enabled = Valor
        cmbAnio.Enabled = Valor
        txtDiasMayor.Enabled = Valor
        cmbPrevision.Enabled = Valor
        txtIngresoMayor.Enabled = Valor
        cmbDevolverISPT.Enabled = Valor
        cmbAplicaCred.Enabled = Valor

        btnAjuste.Enabled = Valor
    End Sub

    Private Sub FiltraDatos()
        ' The key comes from the CLAVE_COMPANIA value column, and btnAjuste_Click passes it on as
        ' CveEmpresa.
        _CveEmpresa = CStr(cmbEmpresas.SelectedValue)
        dtAUSENTISMOS = CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa(_CveEmpresa.Trim)
        dtRAMASIMSS = CLS_CATALOGOS.GetCatalogoRamaImss()
    End Sub

    ''' <summary>
    ''' Builds an IN filter from the checked items, or returns a single space when nothing is
    ''' checked or the list is disabled. Each checked item is made the selection so its
    ''' SelectedValue can be read, which leaves the last one selected. Example: campo "X" with
    ''' checked values 01 and 02 gives "X IN ('01','02'," and, after the last character is dropped
    ''' and "))" appended, "X IN ('01','02'))".
    ''' </summary>
    Private Function armaCadenaSQL(clb As CheckedListBox, campo As String) As String
        Dim result As String = " "
        Dim i As Integer
        If clb.CheckedItems.Count > 0 And clb.Enabled Then
            result = campo & " IN ("
            With clb.CheckedItems
                For i = 0 To .Count - 1
                    clb.SelectedItem = .Item(i)
                    result = result & "'" & clb.SelectedValue.ToString.Trim & "',"
                Next
            End With
            result = Mid(result, 1, Len(result) - 1)
            result = result & "))"
        End If
        Return result
    End Function

    Private Sub CheckCLB_(clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Toggles every item in one pass. If nothing is checked or the button text starts with "S",
    ''' all items are checked and "S" becomes "Des", so "Seleccionar" becomes "Deseleccionar".
    ''' Otherwise all items are unchecked and the replacement runs in reverse.
    ''' </summary>
    Private Sub selecdeselec(sender As Object, clb As CheckedListBox, boton As Button, e As EventArgs, opcion As Integer)
        Dim caracter As String = Mid(boton.Text, 1, 1)
        If clb.CheckedItems.Count = 0 Or caracter = "S" Then
            Call CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Public Function validaCampos() As Boolean
        If txtDiasMayor.Text = String.Empty Then
            txtDiasMayor.Focus()
            MessageBox.Show("Se necesita capturar el Mínimo de Días a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf txtIngresoMayor.Text = String.Empty Then
            txtIngresoMayor.Focus()
            MessageBox.Show("Se necesita capturar el Ingreso Mayor a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    Function NumerosMonto(Keyascii As Short, texto As String, Punto As Boolean) As Short
        ' Key code 8 is Backspace, which always passes so the user can delete characters.
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If
            ' When decimals are allowed, '.' (46) is accepted only if the text has no point yet.
            ' Example: typing '.' into "12.5" returns 0 and the key is rejected.
            If Punto Then
                Select Case Keyascii
                    Case 46
                        If InStr(texto, ".") = 0 Then
                            NumerosMonto = Keyascii
                        End If
                End Select
            End If
        End If
    End Function

    Private Sub cmbEmpresas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresas.SelectedIndexChanged
        ' The grouping box is shown and checked only for the first company in the list; any other
        ' company hides and clears it.
        chkAgrupar.Visible = CBool(IIf(cmbEmpresas.SelectedIndex = 0, True, False))
        chkAgrupar.Checked = CBool(IIf(cmbEmpresas.SelectedIndex > 0, False, True))
        If lcontinua = True Then
            Call FiltraDatos()
        End If
    End Sub

    Private Sub txtProyeccion_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtProyeccion.KeyPress
        Dim resultado As Short
        resultado = CShort(Asc(e.KeyChar))
        resultado = SoloNumeros(resultado, CType(sender, TextBox).Text)
        If resultado = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Same filter as NumerosMonto but with no decimal point: only digits and Backspace pass.
    ''' </summary>
    Public Function SoloNumeros(Keyascii As Short, texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
        End If
    End Function

    Private Sub txtProyeccion_LostFocus(sender As Object, e As EventArgs) Handles txtProyeccion.LostFocus
        ' An empty projection becomes "0" so the CInt in btnAjuste_Click has a number to convert.
        If txtProyeccion.Text.Trim = String.Empty Then
            txtProyeccion.Text = "0"
        End If
    End Sub

    Private Sub ValidaEsNorberia()
        ' OPERACION must be set before the combo index below, since that index follows from it.
        OPERACION = CLS_PARAMETROS.GetEsNorberia()
        Label39.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        ' cmbOperacion items are {"Norberia", "Normal"}, so index 0 means Norberia and 1 means Normal;
        ' when the parameter is off the combo is hidden but still holds 1.
        cmbOperacion.SelectedIndex = CInt(IIf(OPERACION, 0, 1))
    End Sub
End Class
End Namespace
