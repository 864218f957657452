' Builds and shows a Crystal Reports listing from a form that hosts a prefilter control. On load,
' the form sets each combo box to its first entry and embeds the prefilter. It also maps the
' prefilter's filter fields to columns of the report's data source and gives it the grouping
' choices. On accept, the prefilter's selection formula is extended with the worker-status choice.
' The order, grouping, salary, branch and date range then go to the report as parameters, and the
' report opens modally in a viewer.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports ConsoftPresentation.CTRL.extractor
Imports ConsoftPresentation.CTRL
Public Class NR9V0010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in Load, so the accept handler relies on Load having run first.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Filtro As String = ""
        Dim rpt As NR9V0010_R = Nothing
        Dim vista As CR_VISOR = Nothing
        Try
            ' Nothing is built unless the prefilter's lists validate, but the Finally block still
            ' re-enables the buttons and resets the cursor.
            If mPREFILTRO.validaListas Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                rpt = New NR9V0010_R()
                vista = New CR_VISOR
                ' The viewer logs the report on before the formula and parameters are set on it.
                vista.ReporteLogon(rpt)
                Filtro = mPREFILTRO.Filtro
                ' Index 0 keeps only rows with ACTIVO = 'SI' and index 1 only 'NO'. Any other
                ' index adds no condition, so both kinds of rows remain.
                If cmbtrab.SelectedIndex = 0 Then
                    Filtro = Filtro & " AND {sp_RPT_ListadoSindicato_;1.ACTIVO} = 'SI'"
                ElseIf cmbtrab.SelectedIndex = 1 Then
                    Filtro = Filtro & " AND {sp_RPT_ListadoSindicato_;1.ACTIVO} = 'NO'"
                End If

                rpt.RecordSelectionFormula = Filtro

                ' Each index maps to a fixed text value the report expects; an index above 2
                ' leaves @Orden unset.
                If cmbTipoOrden.SelectedIndex = 0 Then
                    rpt.SetParameterValue("@Orden", "Numerico")
                ElseIf cmbTipoOrden.SelectedIndex = 1 Then
                    rpt.SetParameterValue("@Orden", "Alfabetico")
                ElseIf cmbTipoOrden.SelectedIndex = 2 Then
                    rpt.SetParameterValue("@Orden", "Jerarquico")
                End If

                rpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)

                rpt.SetParameterValue("@Sueldo", cmbSueldo.Text.Trim)

                rpt.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)


                rpt.SetParameterValue("@fecha_i", dtpFechaInicial.Value)


                rpt.SetParameterValue("@fecha_f", dtpFechaFinal.Value)

                vista.crvVisor.ReportSource = rpt
                ' ShowDialog blocks until the viewer closes, so the Finally cleanup runs only
                ' after viewing ends.
                vista.ShowDialog()

            End If


        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If vista IsNot Nothing Then
                vista.Dispose()
            End If
            If rpt IsNot Nothing Then
                ' The report document is closed before it is disposed.
                rpt.Close()
                rpt.Dispose()
            End If
        End Try

    End Sub

    Private Sub NR9V0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbOpcion As New ComboBox

        ' Defaults to the first entry of each list, so the first click already has a status, an
        ' order and a salary choice.
        Me.cmbtrab.SelectedIndex = 0
        Me.cmbTipoOrden.SelectedIndex = 0
        Me.cmbSueldo.SelectedIndex = 0

        mPREFILTRO = New CTRL_PREFILTRO2
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()

        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True

        ' These are the field references the prefilter uses when it builds its selection formula.
        mPREFILTRO.campoCia = "{sp_RPT_ListadoSindicato_;1.CLAVE_EMPRESA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ListadoSindicato_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ListadoSindicato_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_ListadoSindicato_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ListadoSindicato_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ListadoSindicato_;1.CLAVE_FACTOR}"
        ' 4 is the zero-based position of "Sucursal" in the option list built below.
        mPREFILTRO.indiceSucursal = 4
        cmbOpcion.Items.Add("Departamento")
        cmbOpcion.Items.Add("Centro Costo")
        cmbOpcion.Items.Add("Puesto")
        cmbOpcion.Items.Add("Tipo Trabajador")
        cmbOpcion.Items.Add("Sucursal")
        cmbOpcion.Items.Add("General")
        mPREFILTRO.cmbOpciones = cmbOpcion
    End Sub

    Private Sub NR9V0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then

        End If
    End Sub

    ''' <summary>
    ''' One handler serves several controls; the sender decides the status-bar hint, and the accept
    ''' button clears it.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, cmbSueldo.GotFocus, cmbTipoOrden.GotFocus, pnlPrefiltro.GotFocus, cmbtrab.GotFocus
        If sender Is Me.pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"

        ElseIf sender Is Me.cmbtrab Then
            sbpMensaje.Text = "Seleccione los trabajadores que desea consultar"

        ElseIf sender Is Me.cmbTipoOrden Then
            sbpMensaje.Text = "Seleccione el tipo de Orden"


        ElseIf sender Is Me.cmbSueldo Then
            sbpMensaje.Text = "Seleccione si desea mostrar el Sueldo"

        ElseIf sender Is Me.btnAceptar Then
            sbpMensaje.Text = ""


        End If
    End Sub

End Class
