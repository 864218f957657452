' A Windows form that gathers a prefilter selection, an ordering choice and a date range, then
' builds a Crystal report from them and shows it in a viewer. Load creates the embedded prefilter
' control and configures it with the report's field references and grouping options. Accept checks
' the prefilter lists and the date range, then copies the prefilter's selection formula and chosen
' options into the report. Because the prefilter is created only in Load, Accept depends on Load
' having run first.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Imports DllPrinevio.Seguridad
Imports lorvavex.ClassReportesRH
Imports CrystalDecisions.ReportSource

Namespace ESPIRIT.REPRH
Public Class NR610010 : Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in Load. Accept reads Filtro, cmbOpcionSeleccionada and cmbNivelSeleccionado from
    ''' it.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim mREPORTE As LORVAVEX.NR610010_R
        Dim mFiltro As String = ""
        Dim mVISOR As CR_VISOR

        Try
            If mPREFILTRO.validaListas = True Then
                If validaFechas() Then
                    ' Both buttons are disabled while the report is built and viewed. The Finally
                    ' block re-enables them even if validation later fails or an exception is
                    ' thrown.
                    Me.btnAceptar.Enabled = False
                    Me.btnCancelar.Enabled = False
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    mREPORTE = New LORVAVEX.NR610010_R()
                    mVISOR = New CR_VISOR()
                    mVISOR.ReporteLogon(mREPORTE)
                    'organizando el filtro**************************************
                    mFiltro = mPREFILTRO.Filtro
                    mREPORTE.RecordSelectionFormula = mFiltro

                    ' Index 0 sends "Numerico" and any other index sends "Alfabetico". Load
                    ' selects index 0, so numeric order is the default.
                    If cmbTipoOrden.SelectedIndex = 0 Then
                        mREPORTE.SetParameterValue("@Ordenamiento", "Numerico")
                    Else
                        mREPORTE.SetParameterValue("@Ordenamiento", "Alfabetico")
                    End If

                    mREPORTE.SetParameterValue("@CampoAgrupacion", Me.mPREFILTRO.cmbOpcionSeleccionada)
                    mREPORTE.SetParameterValue("@CampoSucursal", Me.mPREFILTRO.cmbNivelSeleccionado)

                    mREPORTE.SetParameterValue("@fecha_i", dtpFechaInicial.Value)
                    mREPORTE.SetParameterValue("@fecha_f", dtpFechaFinal.Value)

                    mVISOR.crvVisor.ReportSource = mREPORTE
                    ' ShowDialog blocks until the viewer closes. The disposal in Finally therefore
                    ' happens only after the user has finished with the report.
                    mVISOR.ShowDialog()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
            ' Either object is still Nothing if validation fails or an exception occurs before it
            ' is created, so each one is checked before disposal.
            If mVISOR IsNot Nothing Then mVISOR.Dispose()
            If mREPORTE IsNot Nothing Then
                mREPORTE.Close()
                mREPORTE.Dispose()
            End If
        End Try
    End Sub

    Private Sub NR610010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim obl As New ComboBox

        cmbTipoOrden.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2()
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)

        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True

        ' Each value uses Crystal field syntax, {procedure;1.column}, naming a column of the same
        ' result set.
        mPREFILTRO.campoCia = "{sp_R_ReporteEscolaridad_;1.CLAVE_EMPRESA}"
        mPREFILTRO.campoSuc = "{sp_R_ReporteEscolaridad_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_R_ReporteEscolaridad_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_R_ReporteEscolaridad_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_R_ReporteEscolaridad_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_ReporteEscolaridad_;1.CLAVE_FACTOR}"
        ' The value 4 matches the position of "Sucursal" in the options below, counting
        ' Departamento 0, Centro Costo 1, Puesto 2, Tipo Trabajador 3, Sucursal 4. Reordering the
        ' list would break this match.
        mPREFILTRO.indiceSucursal = 4
        obl.Items.Add("Departamento")
        obl.Items.Add("Centro Costo")
        obl.Items.Add("Puesto")
        obl.Items.Add("Tipo Trabajador")
        obl.Items.Add("Sucursal")
        obl.Items.Add("General")
        obl.Items.Add("Escolaridad")
        ' obl is never shown on the form. It serves only as a holder for the option items passed
        ' to the prefilter.
        mPREFILTRO.cmbOpciones = obl
    End Sub

    Private Sub NR610010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter moves focus to the next control, as Tab would. Other keys are ignored.
                ProcessTabKey(True)
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Shows a status-bar hint for the focused control. Focusing the Accept button clears the hint.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, _
    dtpFechaFinal.GotFocus, dtpFechaInicial.GotFocus, btnAceptar.GotFocus, cmbTipoOrden.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbTipoOrden Then
            sbpMensaje.Text = "Seleccione el tipo de Orden"
        ElseIf sender Is dtpFechaInicial Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"
        ElseIf sender Is dtpFechaFinal Then
            sbpMensaje.Text = "Seleccione la Fecha Final"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Public Function validaFechas() As Boolean
        ' Equal dates pass. Only a final date strictly earlier than the initial one fails, for
        ' example initial 10th and final 9th. In that case the final date is reset to the current
        ' time, a warning is shown and False is returned.
        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaFinal.Focus()
            dtpFechaFinal.Value = DateTime.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
