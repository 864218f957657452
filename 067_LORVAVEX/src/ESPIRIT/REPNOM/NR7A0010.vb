' Lets the user narrow a payroll report through a hosted prefilter control and then opens the
' report in a viewer dialog. Load creates the control, adds it to the panel, gives it the report
' field names and the grouping choices. The accept handler reads the period, payroll type, company
' key, grouping and filter from that control, logs the report on, applies the filter and
' parameters, and shows the viewer modally. The control only exists after Load has run.
Namespace ESPIRIT.REPNOM
Partial Public Class NR7A0010
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Created in Load; btnAceptar_Click reads everything from it.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2EMP_TN

    Private Sub NR7A0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbllenar As New Windows.Forms.ComboBox

        mPREFILTRO = New CTRL_PREFILTRO2EMP_TN
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)

        mPREFILTRO.CheckAllItems()
        ' Each string uses the report's brace field syntax on spAmarreDeNomina, so it must match a
        ' column that source exposes.
        mPREFILTRO.campoCia = "{spAmarreDeNomina;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{spAmarreDeNomina;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{spAmarreDeNomina;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{spAmarreDeNomina;1.CCOSTO}"
        mPREFILTRO.campoPuesto = "{spAmarreDeNomina;1.PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{spAmarreDeNomina;1.CLAVE_INTEGRACION}"
        mPREFILTRO.campoTipoNomina = "{spAmarreDeNomina;1.NOMINA}"

        ' This combo is never placed on the form; it only carries the grouping choices handed to
        ' the control below.
        With cmbllenar
            .Items.Add("Departamento")
            .Items.Add("Centro Costo")
            .Items.Add("Puesto")
            .Items.Add("Tipo Trabajador")
            .Items.Add("Sucursal")
            .Items.Add("General")
        End With

        mPREFILTRO.cmbOpciones = cmbllenar

    End Sub

    Private Sub NR7A0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward as Tab does.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim oNomina As LORVAVEX.NR7A0010_R = Nothing
        Dim vP7 As CR_VISOR = Nothing

        Try
            ' When validation fails nothing is built and only the warning is shown.
            If mPREFILTRO.validaListas() = True Then
                Dim tnominaEmpresa As String = CStr(mPREFILTRO.cmbTipoNomina.SelectedValue)
                Dim vQuincenaDeTrabajo As String = mPREFILTRO.campoPeriodo.Trim
                Dim vOperacion As String = mPREFILTRO.campoOperacion.Trim
                Dim cveEmpresa As String = mPREFILTRO.campoCveEmpresa.Trim
                Dim vFiltro As String = mPREFILTRO.Filtro

                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                oNomina = New LORVAVEX.NR7A0010_R
                vP7 = New CR_VISOR
                ' Logon runs before the selection formula and parameters are set on the report.
                vP7.ReporteLogon(oNomina)
                oNomina.RecordSelectionFormula = vFiltro


                oNomina.SetParameterValue("@PERIODO_ANTERIOR", vQuincenaDeTrabajo)
                oNomina.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbAgrupacion.Text.Trim)
                oNomina.SetParameterValue("@TIPONOMINA", tnominaEmpresa.Trim)
                oNomina.SetParameterValue("@CVEEMPRESA", cveEmpresa.Trim)
                vP7.crvVisor.ReportSource = oNomina
                ' ShowDialog blocks until the viewer closes, so the Finally block disposes the
                ' objects only after viewing ends.
                vP7.ShowDialog()
            Else
                MessageBox.Show("Seleccione informacion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Either object can still be Nothing if validation failed or a constructor threw.
            If (oNomina IsNot Nothing) Then
                oNomina.Dispose()
            End If

            If (vP7 IsNot Nothing) Then
                vP7.Dispose()
            End If

            ' Runs on every path, so the cursor and both buttons are always restored.
            Cursor.Current = System.Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

End Class
End Namespace
