' Lets the user choose a policy type, month, year and output interface, then writes an accounting
' policy file into a chosen folder through CLS_CONTABILIDAD. Load sets the default selections and
' fills the company and branch lists from the catalogs. btnArchivo_Click checks the input and asks
' for a folder. It then turns the month and year into a date range and shows the progress panel
' while it calls a generator picked by the interface index. Afterwards it hides the panel and
' re-enables the buttons, whether the call succeeds or fails.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA.Funciones

Namespace ZALBENO.CONTABILIDAD
Public Class NI910010
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private mPERIODO As CLS_PERIODO

    Private Sub NI910010_Load( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles MyBase.Load
        ' The progress panel stays behind the other panels until a generation starts.
        pnlProceso.SendToBack()
        cmbPoliza.SelectedIndex = 0
        cmbMes.SelectedIndex = 0
        ' Index 1 is the monthly text-file branch in btnArchivo_Click, so that branch runs unless
        ' the user picks another interface.
        cmbInterfase.SelectedIndex = 1

        pnlNomina.Enabled = True
        pnlNomina.BringToFront()

        txtAnio.Text = DateTime.Now.Year.ToString
        SetCatalogosGenerales()
    End Sub

    Private Sub NI910010_KeyDown( ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs ) Handles Me.KeyDown
    End Sub

    Private Sub NI910010_Closing( ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs ) Handles MyBase.Closing
    End Sub

    Private Sub btnReporte_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles btnReporte.Click
    End Sub

    Private Sub btnArchivo_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles btnArchivo.Click
        Dim cRutaSalida As String
        Dim iAnio As Integer
        Dim iMes As Integer
        Dim cCompania As String
        Dim dFechaInicio As DateTime
        Dim dFechaFinal As DateTime
        Dim cPeriodo As String
        Dim cTipoPoliza As String

        Try
            If validaDatos() Then
                Dim mCON As New CLS_CONTABILIDAD

                sfdFile.FileName = "ENL_OK.DBF"
                If folbDialog.ShowDialog() = DialogResult.OK Then
                    ' The folder dialog, not sfdFile, supplies the output location, and mod_path_
                    ' adjusts the selected path before it is passed to the generators.
                    cRutaSalida = mod_path_(folbDialog.SelectedPath)
                    iAnio = Val(txtAnio.Text)
                    cTipoPoliza = cmbPoliza.Text.Trim

                    If cmbPoliza.SelectedIndex = 0 Then
                        ' The month index is zero-based, so index 1 gives month 2.
                        iMes = cmbMes.SelectedIndex + 1
                        cPeriodo = LCase(cmbMes.Text.Trim)
                        dFechaInicio = CDate(CStr(iAnio) & "-" & CStr(iMes) & "-" & "1")
                        ' DaysInMonth supplies the last day: year 2024 with month 2 gives
                        ' "2024-2-1" through "2024-2-29".
                        dFechaFinal = CDate(CStr(iAnio) & "-" & CStr(iMes) & "-" & CStr(DateTime.DaysInMonth(iAnio, iMes)))
                    End If

                    pnlProceso.BringToFront()
                    btnReporte.Enabled = False
                    btnArchivo.Enabled = False
                    If cmbPoliza.SelectedIndex = 0 Then
                        ' Only the first policy type reaches a generator, and the interface index
                        ' chooses between the DBF output and the monthly text output.
                        Select Case cmbInterfase.SelectedIndex
                            Case 0
                                mCON.GeneraPolizaToSinfNominaDbf(cCompania, dFechaInicio, dFechaFinal, cRutaSalida)
                            Case 1
                                Dim bChkPolNomina As Boolean = chkPolizaNomina.Checked
                                Dim bChkPolNominaPro As Boolean = chkPolizaNominaPro.Checked
                                ' Both checkbox states are passed through, and validaDatos has
                                ' already required at least one of them.
                                mCON.GeneraPolizaNominaToTxtMensual(cPeriodo, dFechaInicio, dFechaFinal, cRutaSalida, bChkPolNomina, bChkPolNominaPro)
                        End Select

                    End If

                    pnlProceso.SendToBack()
                    btnReporte.Enabled = True
                    btnArchivo.Enabled = True
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If
        Catch ex As Exception
            ' Undoes the busy state set before generation so the form can be used again after an
            ' error.
            pnlProceso.SendToBack()
            btnReporte.Enabled = True
            btnArchivo.Enabled = True
            MessageBox.Show("btnArchivo_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click( ByVal sender As System.Object, ByVal e As System.EventArgs ) Handles btnCancelar.Click
        ' Disposing the form closes it without any confirmation.
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        Dim dtCompania As DataTable

        Try
            ' The DisplayMember and ValueMember names must match the columns of the tables
            ' returned by the catalogs, or binding fails and the error is shown by the catch.
            cmbCompania.DataSource = CLS_CATALOGOS.GetCatalogoCompanias()
            cmbCompania.DisplayMember = "nombre_compania"
            cmbCompania.ValueMember = "CLAVE_COMPANIA"

            cmbSucursal.DataSource = CLS_CATALOGOS.GetCatalogoSucursales()
            cmbSucursal.DisplayMember = "nombre_sucursal"
            cmbSucursal.ValueMember = "CLAVE_SUCURSAL"

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    Private Sub Panel1_Paint( ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs ) Handles Panel1.Paint

    End Sub

    Private Sub cmbPoliza_SelectedIndexChanged( ByVal sender As Object, ByVal e As System.EventArgs ) Handles cmbPoliza.SelectedIndexChanged
    End Sub

    Private Function validaDatos() As Boolean
        validaDatos = True

        ' The checkbox rule applies only to the first policy type, and any other selection passes
        ' unchecked.
        If cmbPoliza.SelectedIndex = 0 Then
            If Not chkPolizaNomina.Checked And Not chkPolizaNominaPro.Checked Then
                MessageBox.Show("Indique poliza a generar", "Presione le botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub txtAnio_LostFocus( ByVal sender As Object, ByVal e As System.EventArgs ) Handles txtAnio.LostFocus
        If txtAnio.Text.Trim = String.Empty Then
            MessageBox.Show("Indique año a consultar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAnio.Focus()

        ElseIf Val(txtAnio.Text) < 1979 Then
            MessageBox.Show("Año a consultar no valido [>1979].", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAnio.Focus()
        End If

    End Sub
End Class
End Namespace
