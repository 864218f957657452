' Runs a report listing: the form collects filter and ordering choices, then shows a report in a
' modal viewer. Load creates the prefilter control, maps its filters to the report's
' stored-procedure fields and supplies the grouping options. Accept then takes the prefilter's
' selection formula, adds a worker-status condition and sets the report parameters. It shows the
' viewer and always disposes the viewer and report afterwards. Load must run before Accept,
' because the prefilter object only exists after Load.
Imports ConsoftLogic.SharedClass
Imports ConsoftCore.Tipografia
Imports ConsoftCore.ConexionBD
Imports ConsoftPresentation.nomina


Namespace ESPIRIT.REPNOM
Public Class NR9V1010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Created in Load, so it is Nothing until the form has loaded.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim mREPORTE As LORVAVEX.NR9V1010_R = Nothing
        Dim mVISOR As CR_VISOR = Nothing
        Dim mFORMULA As String = ""

        Try
            ' If validation fails, nothing is built and the buttons are never disabled.
            If mPREFILTRO.validaListas Then

                ' The buttons are disabled while the report runs, and Finally re-enables them even
                ' after an exception.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                mREPORTE = New LORVAVEX.NR9V1010_R
                mVISOR = New CR_VISOR
                ' The report is handed to the viewer's logon routine before any formula or
                ' parameter is set on it.
                mVISOR.ReporteLogon(mREPORTE)
                mFORMULA = mPREFILTRO.Filtro

                'Filtra el tipo de Trabajador
                If cmbtrab.SelectedIndex = 0 Then 'Activos
                    ' For example, a prefilter formula F becomes "F AND
                    ' {sp_RPT_ListadoSindicato_;1.ACTIVO} = 'SI'". Any index other than 0 or 1
                    ' adds no status condition.
                    mFORMULA = mFORMULA & " AND {sp_RPT_ListadoSindicato_;1.ACTIVO} = 'SI'"
                ElseIf cmbtrab.SelectedIndex = 1 Then 'Inactivos
                    mFORMULA = mFORMULA & " AND {sp_RPT_ListadoSindicato_;1.ACTIVO} = 'NO'"
                End If

                'Forzar a que el generador de codigo SQL aplique el prefiltro
                mREPORTE.RecordSelectionFormula = mFORMULA

                ' The parameter values are passed as unaccented text.
                If cmbTipoOrden.SelectedIndex = 0 Then 'Numérico
                    mREPORTE.SetParameterValue("@Orden", "Numerico")
                ElseIf cmbTipoOrden.SelectedIndex = 1 Then 'Alfabético
                    mREPORTE.SetParameterValue("@Orden", "Alfabetico")
                ElseIf cmbTipoOrden.SelectedIndex = 2 Then 'Jerárquico
                    mREPORTE.SetParameterValue("@Orden", "Jerarquico")
                End If

                ' The grouping field and branch level come from the prefilter's current
                ' selections. The salary option is passed as the combo's trimmed text.
                mREPORTE.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                mREPORTE.SetParameterValue("@Sueldo", cmbSueldo.Text.Trim)
                mREPORTE.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                mREPORTE.SetParameterValue("@fecha_i", Me.dtpFechaInicial.Value)
                mREPORTE.SetParameterValue("@fecha_f", Me.dtpFechaFinal.Value)

                mVISOR.crvVisor.ReportSource = mREPORTE
                ' ShowDialog blocks until the viewer closes, so Finally releases the report only
                ' after the user is done.
                mVISOR.ShowDialog()

            End If

        Catch ex As Exception
            ' The handler's name is prefixed to the message so the source of the error is visible.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            If mVISOR IsNot Nothing Then
                mVISOR.Dispose()
            End If
            ' The report is closed before it is disposed.
            If mREPORTE IsNot Nothing Then
                mREPORTE.Close()
                mREPORTE.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9V1010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This combo is never shown; it only carries the grouping option items into the prefilter.
        Dim lista As New ComboBox

        'proporciona valores iniciales a las listas de seleccion
        cmbtrab.SelectedIndex = 0
        cmbTipoOrden.SelectedIndex = 0
        cmbSueldo.SelectedIndex = 0

        ' The control is added to the panel so it is displayed, then all items are checked and the
        ' level selector is made visible.
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True

        'asocia el campo de la tabla al campo de control
        mPREFILTRO.campoCia = "{sp_RPT_ListadoSindicato_;1.CLAVE_EMPRESA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ListadoSindicato_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ListadoSindicato_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_ListadoSindicato_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ListadoSindicato_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ListadoSindicato_;1.CLAVE_FACTOR}"

        ' 4 is the zero-based position of "Sucursal" in the option list built below.
        mPREFILTRO.indiceSucursal = 4

        lista.Items.Add("Departamento")
        lista.Items.Add("Centro Costo")
        lista.Items.Add("Puesto")
        lista.Items.Add("Tipo Trabajador")
        lista.Items.Add("Sucursal")
        lista.Items.Add("General")

        mPREFILTRO.cmbOpciones = lista

    End Sub

    Private Sub NR9V1010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Pressing Enter moves focus to the next control, as Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus, cmbtrab.GotFocus, cmbTipoOrden.GotFocus, cmbSueldo.GotFocus
        ' Each listed control shows its own hint in the status bar. Focus on Accept clears the
        ' hint.
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbtrab Then
            sbpMensaje.Text = "Seleccione los trabajadores que desea consultar"
        ElseIf sender Is cmbTipoOrden Then
            sbpMensaje.Text = "Seleccione el tipo de Orden"
        ElseIf sender Is cmbSueldo Then
            sbpMensaje.Text = "Seleccione si desea mostrar el Sueldo"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub
End Class
End Namespace
