' Windows Forms dialog that gathers a payroll period, a status and prefilter choices, then builds
' a report with three subreports and shows it in a viewer. On load a CTRL_PREFILTRO2 control is
' placed in a panel, given the report column names it filters on and the grouping options. The
' period box is checked against the distinct periods in dbTRABNOMI_HIST when it loses focus, and
' the accept button is enabled only when the period is found. F4 or a double-click opens a lookup
' list instead. lContinua is cleared around that lookup so a focus loss during it skips the check.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Funciones

Public Class NR9N0010
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Private mPREFILTRO As CTRL_PREFILTRO2
    ''' <summary>
    ''' Gate read by txtPeriodo_LostFocus: True runs the period check, False (only while Ayuda runs)
    ''' skips it.
    ''' </summary>
    Dim lContinua As Boolean = True

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim psRelacion As String = ""
        Try

            ' When validaListas is not True nothing is built and no message is shown here.
            If mPREFILTRO.validaListas = True Then

                ' Both buttons stay disabled while the report is built and shown; Finally
                ' re-enables them even when an exception was caught.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                Dim rpt As New NR9N0011_R
                Dim VisorReportes As New CR_VISOR
                VisorReportes.ReporteLogon(rpt)
                psRelacion = mPREFILTRO.Filtro
                ' The selection formula is built by the prefilter from the campo field names
                ' assigned in the Load handler.
                rpt.RecordSelectionFormula = psRelacion

                'Pasando parametros al subrreporte
                rpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                rpt.SetParameterValue("@Estatus", cmbTipo.Text.Trim)
                rpt.SetParameterValue("@PERIODO", txtPeriodo.Text.Trim)
                ' The same period value goes to the main report and then to each subreport by
                ' name, so all four read the same period.
                rpt.SetParameterValue("@PERIODO", txtPeriodo.Text.Trim, "sr_PERCEPCIONES")
                rpt.SetParameterValue("@PERIODO", txtPeriodo.Text.Trim, "sr_DEDUCCIONES")
                rpt.SetParameterValue("@PERIODO", txtPeriodo.Text.Trim, "sr_CONCEPTOS")

                'Percepciones
                rpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_percepciones")
                rpt.SetParameterValue("@Estatus", cmbTipo.Text.Trim, "sr_percepciones")
                'Deducciones
                rpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_deducciones")
                rpt.SetParameterValue("@Estatus", cmbTipo.Text.Trim, "sr_deducciones")
                'Conceptos Informativos
                rpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_conceptos")
                rpt.SetParameterValue("@Estatus", cmbTipo.Text.Trim, "sr_conceptos")

                VisorReportes.crvVisor.ReportSource = rpt
                ' ShowDialog blocks until the viewer closes, so the Finally cleanup runs only
                ' after the user leaves the report.
                VisorReportes.ShowDialog()

            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9J0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cboOpciones As New ComboBox

        ' Defaults the status to the first item, so @Estatus is never empty when the report is
        ' run.
        cmbTipo.SelectedIndex = 0
        'Busco lacia generica del proyeto
        dt = SqlHelper.ExecuteDatatable("SELECT txt61 from dbENC46", LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)

        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()

        ' Field references name columns of the report's data source; the prefilter uses them to
        ' write the selection formula, and the empty cost-centre field leaves that criterion out.
        mPREFILTRO.campoCia = "{sp_R_EgresosTrab_;1.Empresa}"
        mPREFILTRO.campoSuc = "{sp_R_EgresosTrab_;1.Sucursal}"
        mPREFILTRO.campoDepto = "{sp_R_EgresosTrab_;1.Depto}"
        mPREFILTRO.campoCentroCosto = ""
        mPREFILTRO.campoPuesto = "{sp_R_EgresosTrab_;1.Puesto}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_EgresosTrab_;1.Tipo Trabajador}"

        cboOpciones.Items.Add("Tipo Trabajador")
        cboOpciones.Items.Add("Sucursal")
        cboOpciones.Items.Add("Departamento")
        cboOpciones.Items.Add("Puesto")
        cboOpciones.Items.Add("Centro Costo")
        cboOpciones.Items.Add("General")

        ' The option chosen from this list is what btnAceptar_Click sends as @CampoAgrupacion.
        mPREFILTRO.cmbOpciones = cboOpciones
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()
    End Sub

    Private Sub NR9J0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then

        End If
    End Sub

    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus
        ' Select Case True picks the branch whose sender identity test matches, since one handler
        ' serves both controls.
        Select Case True
            Case sender Is pnlPrefiltro
                sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
            Case sender Is btnAceptar
                sbpMensaje.Text = ""
        End Select

    End Sub

#Region "Periodo"
    Private Sub txtPeriodo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPeriodo.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Ayuda()
            lContinua = True
        End If

    End Sub

    Private Sub txtPeriodo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.DoubleClick

        lContinua = False
        Ayuda()
        lContinua = True

    End Sub

    Private Sub txtPeriodo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.LostFocus

        ' After a lookup the flag is back to True, so the next focus loss checks whatever period
        ' the lookup wrote.
        If lContinua = True Then
            If txtPeriodo.Text <> String.Empty Then
                ' Single quotes are doubled so a quote typed in the box stays literal text;
                ' grouping returns at most one row, and zero rows means the period is unknown.
                Dim str As String = "SELECT CLAVE_PERIODO from dbTRABNOMI_HIST WHERE CLAVE_PERIODO='" & txtPeriodo.Text.Trim.Replace("'", "''") & "' GROUP BY CLAVE_PERIODO"
                dt = SqlHelper.ExecuteDatatable(str, LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then

                    MessageBox.Show("El Periodo no esta disponible para consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtPeriodo.Text = ""
                    txtPeriodo.Focus()
                    btnAceptar.Enabled = False
                Else
                    btnAceptar.Enabled = True
                End If
            Else
                ' An empty box leaves nothing to report on, so accept stays disabled.
                btnAceptar.Enabled = False
            End If

        End If
        sbpMensaje.Text = ""

    End Sub


    ''' <summary>
    ''' Backspace (8) and digit codes come back unchanged, any other key gives 0; for example '7'
    ''' (55) returns 55 and 'x' returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            Return Keyascii
        End If
        If InStr("1234567890", Chr(Keyascii)) = 0 Then

            Return 0

        Else
            SoloNumeros = Keyascii
        End If
    End Function

    Function Ayuda()
        Dim str As String = "SELECT CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO"
        dt = SqlHelper.ExecuteDatatable(str, LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)

        ' The lookup gets every distinct period plus the current text; a row is used only when one
        ' comes back, otherwise the box is left as it was.
        row = ayudaF4x_(dt, txtPeriodo.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")

        If Not row Is Nothing Then
            txtPeriodo.Text = row("CLAVE_PERIODO").TRIM
            txtPeriodo.Focus()
        End If


    End Function
#End Region

End Class
