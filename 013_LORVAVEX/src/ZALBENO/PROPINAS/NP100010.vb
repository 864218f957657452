' Collects the inputs for a calculation and passes them to an NP200010 dialog shown modally. On
' load, three checked list boxes are bound to catalog tables from CLS_CATALOGOS and every item is
' checked; only then is cargado set, so the absence-list change handler does nothing during setup.
' Checking or unchecking the "I" absence entry enables or disables the IMSS branch list. The
' calculate button first runs validaCampos, then armaCadenaSQL turns each list's checked values
' into an IN clause fragment, and these fragments, the dates and the amount are set on the dialog
' before it opens.
Namespace ZALBENO.PROPINAS
Public Class NP100010
    ''' <summary>
    ''' Stays False until Load has bound and checked all three lists, so
    ''' clbAusentismos_SelectedIndexChanged ignores events raised while they are filled.
    ''' </summary>
    Dim cargado As Boolean = False
    Private Sub NP100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        CheckCLB_(clbAusentismos)
        CheckCLB_(clbRamasIMSS)
        CheckCLB_(ClbSeptimo)
        cargado = True
    End Sub

    Private Sub NP100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub txtMonto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMonto.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' NumerosMonto returns 0 for a rejected key, and setting Handled to True then keeps that
        ' character out of the box.
        KeyAscii = NumerosMonto(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub btnCalculoPTU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculoPTU.Click
        Dim frm As NP200010 = Nothing
        Try
            If validaCampos() Then
                Dim strCadena As String
                Dim ramas As String
                Dim septimo As String
                ' Ausentismos and septimo both filter on D.cve147 but come from separate lists; a
                ' list that is disabled or has nothing checked yields a single space, so its
                ' filter adds nothing.
                strCadena = armaCadenaSQL(clbAusentismos, " AND (D.cve147")
                ramas = armaCadenaSQL(clbRamasIMSS, " AND (D.cve356")
                septimo = armaCadenaSQL(ClbSeptimo, " AND (D.cve147")

                ' <----- Inhabilito el Form
                Me.Enabled = False
                ' Whether construction or ShowDialog succeeds or throws, Finally re-enables this
                ' form and disposes the dialog if it was created.
                frm = New NP200010
                frm.SP_FechaI = dtpFechaI.Value
                frm.SP_FechaF = dtpFechaF.Value
                ' KeyPress filtering limits the text to digits and one dot; any conversion error
                ' from CDbl is caught and shown by the Catch below.
                frm.SP_MontoRepartir = CDbl(txtMonto.Text.Trim)
                frm.SP_Ausentismos = strCadena
                frm.SP_Septimo = septimo
                frm.SP_RamasIMSS = ramas
                frm.SP_TipoCalculo = CDbl(0)

                frm.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("btnCalculoPTU_Click : " & ex.Message)
        Finally
            ' <----- Habilito el Form
            Me.Enabled = True
            If Not frm Is Nothing Then frm.Dispose()
        End Try


    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it without running a calculation.
        Me.Dispose(True)
    End Sub

    Private Sub btns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSeleccionar1.Click, _
                                                                              btnSeleccionar2.Click, _
                                                                              btnSeptimo.Click
        ' Only the absence list passes opcion 1, so its IMSS enable and disable logic runs again
        ' after a bulk check or uncheck.
        If sender Is btnSeleccionar1 Then
            selecdeselec(sender, clbAusentismos, btnSeleccionar1, e, 1)
        ElseIf sender Is btnSeleccionar2 Then
            selecdeselec(sender, clbRamasIMSS, btnSeleccionar2, e, 0)
        ElseIf sender Is btnSeptimo Then
            selecdeselec(sender, ClbSeptimo, btnSeptimo, e, 0)

        End If
    End Sub

    Private Sub clbAusentismos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clbAusentismos.SelectedIndexChanged
        If cargado Then
            ' SelectedValue is the CLAVE_AUSENTISMO of the highlighted row; the branch list stays
            ' enabled only while that row is checked, and unchecking it also clears every branch
            ' check.
            If clbAusentismos.SelectedValue.ToString.Trim = "I" Then 'Incapacidad
                If clbAusentismos.CheckedIndices.Contains(clbAusentismos.SelectedIndex) Then 'INCAPACIDAD CHECKEADO
                    Label5.Enabled = True
                    clbRamasIMSS.Enabled = True
                    btnSeleccionar2.Enabled = True
                Else 'DESMARCADO EL CHECK DE INCAPS
                    Label5.Enabled = False
                    clbRamasIMSS.Enabled = False
                    btnSeleccionar2.Enabled = False
                    UnCheckCLB_(clbRamasIMSS)
                End If
            End If
            ' After the "I" rule, two overrides apply: with every absence checked the branch list
            ' is enabled whatever row is highlighted, and with none checked it is disabled and
            ' cleared.
            If clbAusentismos.CheckedItems.Count = clbAusentismos.Items.Count Then
                Label5.Enabled = True
                clbRamasIMSS.Enabled = True
                btnSeleccionar2.Enabled = True
            End If
            'Cuando todos estan sin check
            If clbAusentismos.CheckedItems.Count = 0 Then
                Label5.Enabled = False
                clbRamasIMSS.Enabled = False
                btnSeleccionar2.Enabled = False
                UnCheckCLB_(clbRamasIMSS)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds each list's DataSource before setting DisplayMember and ValueMember; ClbSeptimo gets
    ''' its own table from a second catalog call rather than sharing clbAusentismos's.
    ''' </summary>
    Private Function SetCatalogosGenerales_()
        ' Catalogo de TipoAusentismos
        Dim TblAusentimos As DataTable = CLS_CATALOGOS.GetCatalogoTipoAusentismos()
        ' Seteamos el Objeto
        clbAusentismos.DataSource = TblAusentimos
        clbAusentismos.DisplayMember = "CLAVE_DESCRIPCION"
        clbAusentismos.ValueMember = "CLAVE_AUSENTISMO"
        ' Catalogo de RAMAS IMSS
        Dim TblRamasIMSS As DataTable = CLS_CATALOGOS.GetCatalogoRamaImss()
        ' Seteamos el Objeto
        clbRamasIMSS.DataSource = TblRamasIMSS
        clbRamasIMSS.DisplayMember = "descripcion"
        clbRamasIMSS.ValueMember = "CLAVE_RAMA"

        Dim tblSeptimo As DataTable = CLS_CATALOGOS.GetCatalogoTipoAusentismos()
        ClbSeptimo.DataSource = tblSeptimo
        ClbSeptimo.DisplayMember = "CLAVE_DESCRIPCION"
        ClbSeptimo.ValueMember = "CLAVE_AUSENTISMO"


    End Function

    ''' <summary>
    ''' Example: checked values "A" and "F" with campo " AND (D.cve147" build " AND (D.cve147 IN
    ''' ('A','F',", then the trailing comma is cut and "))" added, giving " AND (D.cve147 IN
    ''' ('A','F'))".
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cadena As String = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled Then
            cadena = campo & " IN ("
            Dim cic As Int32
            With clb.CheckedItems
                For cic = 0 To .Count - 1
                    ' Selecting each checked item is how its ValueMember value is read; on
                    ' clbAusentismos this moves the highlighted row and raises its
                    ' SelectedIndexChanged handler each time, leaving the last checked item
                    ' selected.
                    clb.SelectedItem = .Item(cic)
                    cadena = cadena & "'" & clb.SelectedValue.ToString.Trim & "',"
                Next
            End With
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena = cadena & "))"
        End If
        Return cadena
    End Function

    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As EventArgs, ByVal opcion As Int32)
        ' The button's first letter records the state: "S" means the next press checks all, and
        ' Replace turns "Seleccionar" into "Deseleccionar" and back.
        Dim stat As String = Mid(boton.Text, 1, 1)
        ' An empty list is always fully checked, even when the caption starts with "Des".
        If clb.CheckedItems.Count = 0 Or stat = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            clbAusentismos_SelectedIndexChanged(sender, e)
        End If
    End Sub

    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim cic As Int32
        For cic = 0 To clb.Items.Count - 1
            ' Sets the check on every index from 0 to Count-1; an empty list leaves the loop
            ' without running.
            clb.SetItemCheckState(cic, CheckState.Checked)
            clb.SetItemChecked(cic, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim cic As Int32
        For cic = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(cic, CheckState.Unchecked)
            clb.SetItemChecked(cic, False)
        Next
    End Sub
    ''' <summary>
    ''' Backspace (8) and any character found in anio are returned unchanged; every other key
    ''' returns 0.
    ''' </summary>
    Public Function NumerosAnios(ByVal KeyAscii As Short, ByVal texto As String, ByVal anio As String) As Short
        'permite el ingreso solo de numeros
        If KeyAscii = 8 Then
            'BACKSPACE 
            NumerosAnios = KeyAscii
            Exit Function
        End If
        If InStr(anio, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
            NumerosAnios = KeyAscii
            Exit Function
        End If
        NumerosAnios = KeyAscii
    End Function
    ''' <summary>
    ''' Example: with texto "12.5", a digit passes, a second "." returns 0 because texto already has
    ''' a dot, and a letter returns 0.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            'BACKSPACE 
            NumerosMonto = Keyascii
            Exit Function
        End If
        'Permite el ingreso de digitos y el punto decimal

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            NumerosMonto = 0
        Else
            NumerosMonto = Keyascii
        End If

        Select Case Keyascii
            Case Asc(".")
                If InStr(texto, ".") = 0 Then
                    ' El punto no existe se permite
                    NumerosMonto = Keyascii
                End If
        End Select
    End Function
    Public Function validaCampos() As Boolean
        ' The branch list is enabled only when the "I" absence is checked or all absences are
        ' checked; in that case at least one branch must be chosen.
        If clbRamasIMSS.Enabled And clbRamasIMSS.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar al menos un Tipo de Incapacidad", _
               "Presione el botón para continuar", MessageBoxButtons.OK, _
               MessageBoxIcon.Warning)
            Return False
        End If
        ' Only an empty box is rejected; the text is trimmed before CDbl converts it.
        If txtMonto.Text = String.Empty Then
            txtMonto.Focus()
            MessageBox.Show("Se necesita capturar el Monto a Repartir", _
                "Presione el botón para continuar", MessageBoxButtons.OK, _
                MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Sub BtnABCPropinas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnABCPropinas.Click
        Dim frm As ABCPROPINAS = Nothing
        Try
            ' <----- Inhabilito el Form
            Me.Enabled = False
            ' Opens ABCPROPINAS modally with the same disable, re-enable and dispose steps as the
            ' calculate button.
            frm = New ABCPROPINAS
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("BtnABCPropinas_Click : " & ex.Message)
        Finally
            ' <----- Habilito el Form
            Me.Enabled = True
            If Not frm Is Nothing Then frm.Dispose()
        End Try
    End Sub
End Class
End Namespace
