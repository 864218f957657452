' Collects a month, a four-digit year and two sets of checked payroll concepts, then opens a
' report in a viewer dialog with those values as parameters. On load, the year and month default
' to today's date, and both checked lists are bound to the concept catalog, one filtered to type
' 'P' and one to type 'D', with every item checked. The accept handler validates the date and
' turns each list's checked values into an SQL IN fragment. It then passes everything to the
' report and disposes the viewer and report afterward. Keystrokes in the year box are limited by
' position so that only years from 1970 to 2099 can be typed.
#Region " Declaraciones "

Imports LORVAVEX.PROCNASA.DataAccess.DataHelper

Namespace ESPIRIT.REPNOM
Public Class NR110010
    Inherits System.Windows.Forms.Form
    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim mPREFILTRO As CTRL_PREFILTRO2

#End Region


#Region " Código del Formulario "

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim rpt As LORVAVEX.NR110010_R = Nothing
        Dim vr As CR_VISOR = Nothing
        Dim msg As String = ""
        ' Checked values A1 and B2 give " AND (E.CLAVE_CONCEPTO IN ('A1','B2'))". A list with
        ' nothing checked, or a disabled list, yields a single space, so the report gets no
        ' concept filter.
        Dim percepciones As String = armaCadenaSQL(Me.clbpercepciones, " AND (E.CLAVE_CONCEPTO")
        Dim deducciones As String = armaCadenaSQL(Me.clbdeducciones, " AND (E.CLAVE_CONCEPTO")

        Try
            If validaAno() Then
                Me.btnAceptar.Enabled = False
                Me.btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                rpt = New LORVAVEX.NR110010_R
                vr = New CR_VISOR
                vr.ReporteLogon(rpt)

                ' The combo index is zero-based, so January (index 0) is sent as month 1.
                rpt.SetParameterValue("@mes", Me.cmbMes.SelectedIndex + 1)
                rpt.SetParameterValue("@nombre_mes", Me.cmbMes.Text.Trim)
                rpt.SetParameterValue("@anio", Me.txtAno.Text)
                rpt.SetParameterValue("@percepciones", percepciones)
                rpt.SetParameterValue("@deducciones", deducciones)
                vr.crvVisor.ReportSource = rpt
                vr.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Finally also runs when validation fails, so the buttons are re-enabled even if they
            ' were never disabled.
            If Not vr Is Nothing Then vr.Dispose()
            If Not rpt Is Nothing Then
                rpt.Close()
                rpt.Dispose()
            End If
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Defaulting to the current month and year gives values that pass validaAno unchanged.
    ''' </summary>
    Private Sub NR110010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtAno.Text = Date.Now.Year
        Me.cmbMes.SelectedIndex = (Date.Now.Month - 1)

        Call SetCatalogosGenerales_()
        CheckCLB_(Me.clbpercepciones)
        CheckCLB_(Me.clbdeducciones)
    End Sub

    Private Sub NR110010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If


    End Sub

    Private Sub txtAno_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAno.KeyPress
        Dim conjunto As String
        ' The allowed digits depend on what is already typed. Empty allows 1 or 2, "1" allows 9,
        ' "2" allows 0, "19" allows 7 to 9, "20" and any three characters allow any digit. At four
        ' characters no case matches, conjunto stays Nothing, and InStr then finds nothing, so
        ' only backspace is accepted.
        Select Case Me.txtAno.Text.Length
            Case 0
                conjunto = "12"
            Case 1
                If Me.txtAno.Text = "1" Then
                    conjunto = "9"
                ElseIf Me.txtAno.Text = "2" Then
                    conjunto = "0"
                End If
            Case 2
                If Me.txtAno.Text = "19" Then
                    conjunto = "789"
                ElseIf Me.txtAno.Text.Length = 2 And Me.txtAno.Text = "20" Then
                    conjunto = "0123456789"
                End If
            Case 3
                conjunto = "1234567890"
        End Select

        Dim keyAscii As Short = Asc(e.KeyChar)
        keyAscii = SoloNumeros(keyAscii, CType(sender, TextBox).Text, conjunto)
        ' Setting Handled to True discards the keystroke.
        If keyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the key code to accept it or 0 to reject it. Backspace (8) is always accepted, and
    ''' any other character must appear in the allowed set.
    ''' </summary>
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short
        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If
        If InStr(ano, Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If
    End Function

    Public Function validaAno() As Boolean
        If Me.txtAno.Text.Length < 4 Then
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' And binds tighter than Or, so this rejects a future year, or the current year with a
            ' later month. For example, in March 2024, selecting April gives 4 > 3 with an equal
            ' year, so it is rejected.
            If CDbl(Me.txtAno.Text) > Date.Now.Year Or (cmbMes.SelectedIndex + 1) > Date.Now.Month And CDbl(Me.txtAno.Text) = Date.Now.Year Then
                MessageBox.Show("La fecha no puede ser posterior a la actual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            Return True
        End If
    End Function

    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        armaCadenaSQL = " "

        If clb.CheckedItems.Count > 0 And clb.Enabled Then
            armaCadenaSQL = campo & " IN ("
            Dim chIt As CheckedListBox.CheckedItemCollection = clb.CheckedItems
            Dim cont As Integer
            For cont = 0 To chIt.Count - 1
                ' The value is read by selecting each checked item and then reading SelectedValue,
                ' which is its CLAVE_CONCEPTO. This moves the list's selection as a side effect.
                clb.SelectedItem = chIt(cont)
                armaCadenaSQL = armaCadenaSQL & "'" & clb.SelectedValue.ToString.Trim & "',"
            Next

            ' Drops the trailing comma before the closing parentheses are added.
            armaCadenaSQL = Mid(armaCadenaSQL, 1, Len(armaCadenaSQL) - 1)
            armaCadenaSQL = armaCadenaSQL & "))"
        End If
    End Function

    ''' <summary>
    ''' The catalog is loaded twice so that each list binds to its own table. Binding a DataTable
    ''' goes through its DefaultView, so each RowFilter applies to one list only.
    ''' </summary>
    Private Function SetCatalogosGenerales_()
        Dim dt As DataTable = CLS_CATALOGOS.GetCatalogoConceptosCompleto()

        dt.DefaultView.RowFilter = "Tipo_Concepto = 'P'"

        Me.clbpercepciones.DataSource = dt
        Me.clbpercepciones.DisplayMember = "clave_nombre"
        Me.clbpercepciones.ValueMember = "CLAVE_CONCEPTO"

        dt = CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        dt.DefaultView.RowFilter = "Tipo_Concepto = 'D'"

        Me.clbdeducciones.DataSource = dt
        Me.clbdeducciones.DisplayMember = "clave_nombre"
        Me.clbdeducciones.ValueMember = "CLAVE_CONCEPTO"
    End Function

#End Region

#Region " Manejadores de Eventos "

    ''' <summary>
    ''' Both select buttons share this handler, and the opcion argument passed is always 0.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, btnSeleccionar2.Click
        If sender Is Me.btnSeleccionar1 Then
            selecdeselec(sender, clbpercepciones, Me.btnSeleccionar1, e, 0)
        ElseIf sender Is Me.btnSeleccionar2 Then
            selecdeselec(sender, clbdeducciones, Me.btnSeleccionar2, e, 0)
        End If
    End Sub

    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim tit As String = Mid(boton.Text, 1, 1)
        ' Toggles the list. When nothing is checked or the label starts with "S", every item is
        ' checked and the label becomes "Des…". Otherwise every item is unchecked and the label
        ' goes back.
        If clb.CheckedItems.Count = 0 Or tit = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim x As Integer
        For x = 0 To clb.Items.Count - 1
            ' Both calls set the same checked state for item x.
            clb.SetItemCheckState(x, CheckState.Checked)
            clb.SetItemChecked(x, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim x As Integer
        For x = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(x, CheckState.Unchecked)
            clb.SetItemChecked(x, False)
        Next
    End Sub

#End Region

End Class
End Namespace
