' Collects the settings for a desacumule run and hands them to NC570020. The form's event handlers
' record a run type (Nomina, Aguinaldo or Finiquitos), a scope (General or Individual) and the
' Mensual, Bimestral and Anual flags in private string fields. The radio handlers show or hide the
' period, year, employee key and application-date inputs. They also set each other's Checked
' state, which raises the other handlers in turn. Three KeyPress handlers share SoloNumeros to
' filter typed characters. The accept button validates the inputs in a fixed order, copies them
' onto a new NC570020, shows it modally and then disposes it.
Imports LORVAVEX.ZALBENO.CALCULO.MOD_FUNCIONES

Namespace ZALBENO.CALCULO
Public Class NC570010
    ''' <summary>
    ''' Holds "Nomina", "Aguinaldo" or "Finiquitos" once a type button becomes checked, and stays
    ''' Nothing before that.
    ''' </summary>
    Private Tipo_Desacumule As String
    ''' <summary>
    ''' Mensual, Bimestral and Anual hold "Y" or "N" as written by their checkbox handlers and are
    ''' passed to NC570020 as they stand.
    ''' </summary>
    Private Mensual As String
    Private Bimestral As String
    Private Anual As String
    ''' <summary>
    ''' Holds "General" or "Individual", written by the scope handlers.
    ''' </summary>
    Private Tipo_Nomina As String

    Private Sub rbAguinaldo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAguinaldo.CheckedChanged
        If rbAguinaldo.Checked Then
            rbNomina.Checked = False
            rbFiniquitos.Checked = False
            Tipo_Desacumule = "Aguinaldo"
            rbGeneral.Enabled = True
            ' Checking rbGeneral raises its handler, which clears the period and year text and
            ' sets Tipo_Nomina. If rbGeneral was already checked, no event fires and the text is
            ' kept.
            rbGeneral.Checked = True
            Label5.Visible = True
            txtPeriodo.Visible = True
            Label7.Visible = True
            txtAnio.Visible = True
            rbIndividual.Checked = False
            Label4.Visible = False
            txtClave.Visible = False
            Label8.Visible = False
            dtpAplicacion.Visible = False
        End If
    End Sub

    Private Sub rbNomina_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNomina.CheckedChanged
        If rbNomina.Checked = True Then
            rbFiniquitos.Checked = False
            rbAguinaldo.Checked = False
            rbGeneral.Enabled = True
            ' As in the Aguinaldo case, this raises rbGeneral_CheckedChanged only when General was
            ' not already checked.
            rbGeneral.Checked = True
            Label5.Visible = True
            txtPeriodo.Visible = True
            Label7.Visible = True
            txtAnio.Visible = True
            rbIndividual.Checked = False
            Label4.Visible = False
            txtClave.Visible = False
            Label8.Visible = False
            dtpAplicacion.Visible = False
            Tipo_Desacumule = "Nomina"
        End If
    End Sub

    Private Sub rbFiniquitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFiniquitos.CheckedChanged
        If rbFiniquitos.Checked Then
            rbNomina.Checked = False
            rbAguinaldo.Checked = False
            Label5.Visible = False
            txtPeriodo.Visible = False
            Label7.Visible = False
            txtAnio.Visible = False
            ' Unchecking and disabling General keeps a Finiquitos run individual. Checking
            ' rbIndividual then raises its handler, which empties txtClave and sets Tipo_Nomina to
            ' "Individual".
            rbGeneral.Checked = False
            rbGeneral.Enabled = False
            rbIndividual.Checked = True
            Label4.Visible = True
            txtClave.Visible = True
            Label8.Visible = True
            dtpAplicacion.Visible = True
            Tipo_Desacumule = "Finiquitos"
        End If
    End Sub

    Private Sub rbGeneral_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbGeneral.CheckedChanged
        If rbGeneral.Checked Then
            rbIndividual.Checked = False
            Label4.Visible = False
            txtClave.Visible = False
            Label8.Visible = False
            dtpAplicacion.Visible = False
            ' The period and year boxes are emptied every time General becomes checked, so values
            ' typed under another mode are not carried over.
            txtPeriodo.Text = ""
            Label5.Visible = True
            txtPeriodo.Visible = True
            txtAnio.Text = ""
            Label7.Visible = True
            txtAnio.Visible = True
            Tipo_Nomina = "General"
        End If
    End Sub

    Private Sub rbIndividual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbIndividual.CheckedChanged
        If rbIndividual.Checked Then
            rbGeneral.Checked = False
            ' The key box is cleared on every switch to Individual. The period and year inputs are
            ' left as they were.
            txtClave.Text = ""
            Label4.Visible = True
            txtClave.Visible = True
            Tipo_Nomina = "Individual"
        End If
    End Sub

    Private Sub cbMensual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbMensual.CheckedChanged
        ' Only "Y" or "N" is ever stored, so btnAceptar_Click can compare against "N".
        If cbMensual.Checked Then Mensual = "Y" Else Mensual = "N"
    End Sub

    Private Sub cbBimestral_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBimestral.CheckedChanged
        If cbBimestral.Checked Then Bimestral = "Y" Else Bimestral = "N"
    End Sub

    Private Sub cbAnual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAnual.CheckedChanged
        If cbAnual.Checked Then Anual = "Y" Else Anual = "N"
    End Sub

    ''' <summary>
    ''' SoloNumeros returning 0 sets Handled, so the character never reaches the text box.
    ''' </summary>
    Private Sub txtPeriodo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPeriodo.KeyPress
        Dim val As Short
        val = Microsoft.VisualBasic.Asc(e.KeyChar)
        val = Me.SoloNumeros(val, DirectCast(sender, System.Windows.Forms.TextBox).Text)
        If val = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code to accept a key or 0 to reject it. Backspace (8) and digits pass as
    ''' they are. For example, '5' (53) is found in the digit string and returns 53, while 'a'
    ''' returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890", Microsoft.VisualBasic.Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
            ' A decimal point (46) is accepted only if texto has no '.' yet. For example, '.'
            ' typed into "12" returns 46, but typed into "1.2" it stays 0.
            Select Case Keyascii
                Case 46
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Same filter as the period box, applied to the employee key.
    ''' </summary>
    Private Sub txtClave_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClave.KeyPress
        Dim val As Short
        val = Microsoft.VisualBasic.Asc(e.KeyChar)
        val = Me.SoloNumeros(val, DirectCast(sender, System.Windows.Forms.TextBox).Text)
        If val = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it without a separate Close call.
        Me.Dispose(True)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Des As NC570020

        ' Blocks only when each of the three fields holds "N", which a checkbox handler writes
        ' when its box is cleared.
        If Mensual = "N" And Bimestral = "N" And Anual = "N" Then
            MessageBox.Show("Debe seleccionar al menos uno de Mensual, Bimestral y Anual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cbMensual.Focus()
            Exit Sub
        End If

        ' Finiquitos hides the period and year, so their checks are skipped for it. A type still
        ' Nothing differs from "Finiquitos", so the checks run.
        If Tipo_Desacumule <> "Finiquitos" Then
            If Me.txtPeriodo.Text = "" Then
                MessageBox.Show("Debe capturar el Período que se va a desacumular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtPeriodo.Focus()
                Exit Sub
            ElseIf Not EsPeriodoCerrado_(txtPeriodo.Text) Then
                MessageBox.Show("El periodo está abierto por lo que no puede desacumularlo", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtPeriodo.Focus()
                Exit Sub
            End If
        End If

        If Tipo_Desacumule <> "Finiquitos" Then
            If Me.txtAnio.Text = "" Then
                MessageBox.Show("Debe capturar el Año que se va a desacumular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtAnio.Focus()
                Exit Sub
            End If
        End If
        ' The key is required only for the individual scope, which Finiquitos always forces.
        If rbIndividual.Checked Then
            If Me.txtClave.Text = "" Then
                MessageBox.Show("Debe capturar la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtClave.Focus()
                Exit Sub
            End If
        End If
        ' This is an advisory only. Execution continues on to open the dialog.
        If (Tipo_Desacumule <> "Nomina" Or Tipo_Desacumule <> "Aguinaldo") And rbIndividual.Checked Then
            MessageBox.Show("Si desacumula individualmente no podrá realizar un acumulado individual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Try
            Des = New NC570020
            Des.Tipo_desacumule = Tipo_Desacumule
            Des.Des_Mensual = Mensual
            Des.Des_Bimestral = Bimestral
            Des.Des_Anual = Anual
            Des.Tipo_Nomina = Tipo_Nomina
            ' The application date is passed in every mode, even when its picker is hidden.
            Des.FechaAplicacion = Me.dtpAplicacion.Value
            ' Period, year and key are assigned only when non-empty, so NC570020 keeps its own
            ' values otherwise. Only the year is trimmed.
            If Me.txtPeriodo.Text <> String.Empty Then Des.Periodo = Me.txtPeriodo.Text
            If Me.txtAnio.Text <> String.Empty Then Des.Anio = Me.txtAnio.Text.Trim
            If Me.txtClave.Text <> String.Empty Then Des.Clave = Me.txtClave.Text
            Des.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAyuda_Click : " & ex.Message)
        Finally
            ' Des stays Nothing if construction throws, and this check stops Finally from calling
            ' Dispose on Nothing.
            If Not Des Is Nothing Then
                Des.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same filter as the period box, applied to the year.
    ''' </summary>
    Private Sub txtAnio_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnio.KeyPress
        Dim val As Short
        val = Microsoft.VisualBasic.Asc(e.KeyChar)
        val = Me.SoloNumeros(val, DirectCast(sender, System.Windows.Forms.TextBox).Text)
        If val = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
End Class
End Namespace
