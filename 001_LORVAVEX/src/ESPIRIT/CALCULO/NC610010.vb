' Captures the parameters for the annual adjustment and hands them to the NC620010 form. On load,
' the companies the logged-in user may see are bound to cmbEmpresas, and each company selection
' reloads that company's payroll types and catalogs through FiltraDatos. KeyPress handlers filter
' keystrokes so the year, days and income boxes accept only digits, backspace and, for the income,
' one decimal point. btnAjuste runs validaCampos, copies the captured values into properties of
' NC620010 and shows it modally, keeping this form disabled until it closes. Helpers for checked
' list boxes build an SQL IN clause and toggle all items between checked and unchecked.
Imports LORVAVEX.ESPIRIT
Namespace ESPIRIT.CALCULO
Public Class NC610010
    Dim _tiponomina As String
    Dim _CveEmpresa As String
    ''' <summary>
    ''' Catalog tables reloaded by FiltraDatos each time the company changes; dtEMPRESAS holds the
    ''' companies bound to cmbEmpresas.
    ''' </summary>
    Dim dtAUSENTISMOS As DataTable
    Dim dtRAMASIMSS As DataTable
    Dim dtEMPRESAS As DataTable

    Dim lSeleccionado As Boolean = True
    Dim cargado As Boolean = False
    ''' <summary>
    ''' Stays False until the catalogs are loaded in Load, so SelectedIndexChanged events raised
    ''' while cmbEmpresas is being bound do not call FiltraDatos a second time.
    ''' </summary>
    Dim lcontinua As Boolean = False

    Private Sub NC610010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'primero cargamos los catalogos generales al formulario
        SetCatalogosGenerales_()
        lcontinua = True
        ' cargamos valor por default para el Año
        txtAnio.Text = Date.Now.Year
        'cargamos valores por default a los combos
        cmbDevolverISPT.SelectedIndex = 0
        cmbPrevision.SelectedIndex = 0
        cmbAplicaCred.SelectedIndex = 0
        cargado = True

    End Sub
    Private Sub NC610010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like Tab, moving focus to the next control in tab order.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub txtAnio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnio.KeyPress

        Dim Validos As String


        ' The allowed digits depend on how many characters are already typed, so only years
        ' 1970-1999 and 2000-2099 can be entered. When the text is full or unexpected, Validos
        ' stays Nothing, InStr returns 0 and every key except backspace is rejected.
        Select Case txtAnio.Text.Length
            Case 0
                Validos = "12"
            Case 1
                If txtAnio.Text = "1" Then
                    Validos = "9"
                ElseIf txtAnio.Text = "2" Then
                    Validos = "0"
                End If
            Case 2
                If txtAnio.Text = "19" Then
                    Validos = "789"
                Else
                    If txtAnio.Text.Length = 2 And txtAnio.Text = "20" Then
                        Validos = "1234567890"
                    End If
                End If
            Case 3
                Validos = "1234567890"
        End Select

        ' Example: with "19" typed, Validos is "789", so pressing 8 returns its code and is kept,
        ' while pressing 5 returns 0 and e.Handled discards it.
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = NumerosAnios(Keyascii, CType(sender, TextBox).Text, Validos)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub


    Private Sub btnAjuste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAjuste.Click
        'levantamos el siguiente formulario para capturar la fecha de pago
        Dim f As NC620010 = Nothing
        Try
            If validaCampos() Then

                ' Disabled while the modal dialog runs; Finally re-enables it even when a
                ' conversion or the dialog throws.
                Me.Enabled = False

                f = New NC620010

                'pasamos los valores que debe considerar el ajuste anual
                f.Anio = CInt(txtAnio.Text.Trim)
                f.DiasMayor = CInt(txtDiasMayor.Text.Trim)
                f.IngresoMayor = CDbl(txtIngresoMayor.Text.Trim)
                f.DevolverISPT = cmbDevolverISPT.Text.Trim
                f.AplicaCred = cmbAplicaCred.Text.Trim
                f.CveEmpresa = _CveEmpresa.Trim
                ' SelectedValue is the CLAVE_NOMINA column bound in FiltraDatos.
                f.SP_TipoNomina_CALCULO = CStr(cmbNomina.SelectedValue)
                f.Label6.Text = cmbEmpresas.Text.Trim 'se envia al otro formulario el nombre de la compania para validar si existe y tomar posteriormente la descripcion
                f.Prevision = cmbPrevision.Text.Trim
                ' Sent as the text "SI" or "NO" rather than a Boolean.
                f.NominaActual = IIf(chkNominaActual.Checked, "SI", "NO")
                f.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("btnAjuste_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not f Is Nothing Then
                f.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDiasMayor.KeyPress, txtIngresoMayor.KeyPress

        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If sender Is txtIngresoMayor Then
            ' Only the income box passes True, letting one decimal point through; the days box
            ' accepts whole numbers only.
            Keyascii = NumerosMonto(Keyascii, CType(sender, TextBox).Text, True)
        Else
            Keyascii = NumerosMonto(Keyascii, CType(sender, TextBox).Text, False)
        End If
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    Private Function SetCatalogosGenerales_()
        'cargamos las empresas
        dtEMPRESAS = CType(CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim), DataTable)

        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresas.DataSource = dtEMPRESAS
            cmbEmpresas.DisplayMember = "nombre_compania"
            cmbEmpresas.ValueMember = "CLAVE_COMPANIA"
            ' Setting SelectedIndex raises SelectedIndexChanged, but lcontinua is still False
            ' during Load, so FiltraDatos is called explicitly on the next lines instead.
            cmbEmpresas.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraDatos()

        Else
            ' With no companies every input and the adjustment button stay disabled and
            ' FiltraDatos never runs, so _CveEmpresa is left unset.
            HabilitaDesa(False)
        End If
        ' Declared as a Function but always returns Nothing; Load calls it only for its side
        ' effects.
        Return Nothing
    End Function
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresas.Enabled = Valor
        cmbNomina.Enabled = Valor
        txtAnio.Enabled = Valor
        txtDiasMayor.Enabled = Valor
        cmbPrevision.Enabled = Valor
        txtIngresoMayor.Enabled = Valor
        cmbDevolverISPT.Enabled = Valor
        cmbAplicaCred.Enabled = Valor
        btnAjuste.Enabled = Valor
        chkNominaActual.Enabled = Valor
    End Sub
    Private Sub FiltraDatos()
        'cuando cambia de empresa debemos tener en cuenta para filtrar los datos de la nomina y el departamento, de lo contrario se hace mas pesado los calculos que transportamos
        _CveEmpresa = CStr(cmbEmpresas.SelectedValue)
        'ahora cargamos las nominas por empresa
        cmbNomina.DataSource = CType(CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, _CveEmpresa.Trim), DataTable)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' A company with no payroll types leaves cmbNomina empty, so its SelectedValue is Nothing
        ' when the adjustment is launched.
        If cmbNomina.Items.Count > 0 Then cmbNomina.SelectedIndex = 0

        dtAUSENTISMOS = CType(CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa(_CveEmpresa.Trim), DataTable)

        ' The IMSS branch catalog takes no company key and is reloaded on every company change.
        dtRAMASIMSS = CType(CLS_CATALOGOS.GetCatalogoRamaImss(), DataTable)
    End Sub
    ''' <summary>
    ''' Builds a filter on campo from the values of the checked items. Example: campo "X" with
    ''' values A and B checked gives "X IN ('A','B'" after Mid strips the trailing comma, then the
    ''' closing characters are appended. If nothing is checked or the list is disabled, a single
    ''' space is returned.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim sql As String = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled Then
            sql = campo & " IN ("
            Dim lisUsuario As CheckedListBox.CheckedItemCollection = clb.CheckedItems
            Dim i As Integer
            For i = 0 To lisUsuario.Count - 1
                ' Selecting each checked item is how its ValueMember value is read through
                ' SelectedValue; the list's selection ends on the last checked item.
                clb.SelectedItem = lisUsuario(i)
                sql &= "'" & clb.SelectedValue.ToString.Trim & "',"
            Next
            sql = Mid(sql, 1, Len(sql) - 1)
            sql &= "))"
        End If
        Return sql
    End Function
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next
    End Sub
    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The first letter of the button caption decides the action.
        Dim proceso As String = Mid(boton.Text, 1, 1)

        ' Example: caption "Seleccionar" starts with S, so all items get checked and the caption
        ' becomes "Deseleccionar"; the next click unchecks all and restores "Seleccionar". With
        ' nothing checked, every item is checked regardless of the caption.
        If clb.CheckedItems.Count = 0 Or proceso = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")

        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Public Function validaCampos() As Boolean

        ' Fields are checked in screen order; the first failure focuses that box, shows a message
        ' and returns False, so btnAjuste does not open the dialog.
        If txtAnio.Text = String.Empty Then
            txtAnio.Focus()
            MessageBox.Show("Necesita capturar el año a Calcular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' Only the length is checked here; which digits may be typed is enforced by
            ' txtAnio_KeyPress.
            If txtAnio.Text.Length < 4 Then
                txtAnio.Focus()
                MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        If txtDiasMayor.Text = String.Empty Then
            txtDiasMayor.Focus()
            MessageBox.Show("Se necesita capturar el Mínimo de Días a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If txtIngresoMayor.Text = String.Empty Then
            txtIngresoMayor.Focus()
            MessageBox.Show("Se necesita capturar el Ingreso Mayor a considerar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True

    End Function

    Public Function NumerosAnios(ByVal KeyAscii As Short, ByVal texto As String, ByVal anio As String) As Short
        ' Backspace (8) always passes. Any other key is kept only if it appears in anio; returning
        ' 0 tells the caller to discard it.
        If KeyAscii = 8 Then
            Return KeyAscii
        Else
            If InStr(anio, Chr(KeyAscii)) = 0 Then
                Return 0
            Else
                Return KeyAscii
            End If
        End If
    End Function

    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String, ByVal Punto As Boolean) As Short

        ' Backspace passes; digits return their own code and anything else 0.
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If

            ' With Punto set, a period (46) is accepted only if texto has none yet: "12" plus "."
            ' is kept, "12.5" plus "." is rejected.
            If Punto = True Then
                Select Case Keyascii
                    Case 46
                        If InStr(texto, ".") = 0 Then
                            NumerosMonto = Keyascii
                        End If
                End Select
            End If
        End If
    End Function

    Private Sub cmbEmpresas_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresas.SelectedIndexChanged
        ' Ignored until Load finishes the initial catalog load.
        If Me.lcontinua Then
            FiltraDatos()
        End If
    End Sub


End Class
End Namespace
