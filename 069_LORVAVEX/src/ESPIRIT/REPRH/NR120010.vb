' Builds and shows a filtered report from a form that hosts a prefilter control. Load creates and
' configures that control: the report field references it uses, the grouping options it offers,
' and the hidden worker selection. It must run before the accept button is used, because the click
' handler reads the control's filter, grouping and branch choices. The handler combines those
' choices with the active/inactive choice and the date pickers. It then sends them to the report
' as a selection formula and parameters, and shows the report in a modal viewer.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.REPRH
Public Class NR120010

    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private da As DataHelper
    Private dt As DataTable
    ''' <summary>
    ''' Created only in Load, so it is Nothing until the form has loaded.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2

    ''' <summary>
    ''' Nothing happens unless the prefilter's lists validate. The Finally block re-enables both
    ''' buttons and restores the cursor on every path, including failure and validation refusal.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim oRpt As NR120010_R
		Dim oVisor As CR_VISOR
		Dim cadenaSQl As String = ""

		Try
			If mPREFILTRO.validaListas() Then
				btnAceptar.Enabled = False
				btnCancelar.Enabled = False
				Cursor.Current = Cursors.WaitCursor
				oRpt = New NR120010_R
				oVisor = New CR_VISOR


				oVisor.ReporteLogon(oRpt)

				'Creando cadena SQL
				cadenaSQl = mPREFILTRO.Filtro

				' Only indexes 0 and 1 narrow the formula. Any other index, such as the default 2,
				' adds no condition, so both active and inactive rows stay in.
				If cmbtrab.SelectedIndex = 0 Then    'Activos
					cadenaSQl = cadenaSQl & " AND {sp_RPT_ReporteAusentismos_COLUMNAS_;1.ACTIVO} = 'SI'"
				ElseIf cmbtrab.SelectedIndex = 1 Then  'Inactivos
					cadenaSQl = cadenaSQl & " AND {sp_RPT_ReporteAusentismos_COLUMNAS_;1.ACTIVO} = 'NO'"
				End If

				'Se envia la cadena SQL al reporte
				oRpt.RecordSelectionFormula = cadenaSQl

				'Se envia el campo de agrupacion y la opcion elegida para generar el reporte
				oRpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
				'Se envia si es reporte detallado o consolidado
				oRpt.SetParameterValue("@Detalle", cmbTipoRpt.Text.Trim)

				'Se manda el campo sucursal
				oRpt.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)

				'*** SE MANDAN LAS FECHAS PARA EL PLEANTEAMIENTO DEL REPORTE ****
				oRpt.SetParameterValue("@fecha_i", dtpfechai.Text)
				' The dates are sent as the pickers' displayed text, so their format follows each
				' picker's display format.
				oRpt.SetParameterValue("@fecha_f", dtpfechaf.Text)

				oVisor.crvVisor.ReportSource = oRpt
				' This call blocks until the viewer closes, and only then does the Finally block
				' dispose the viewer and the report.
				oVisor.ShowDialog()
			End If
		Catch ex As Exception
			MessageBox.Show("btnAceptar_Click : " & ex.Message)

		Finally
			' Both checks are needed because the objects stay Nothing when validation fails or
			' construction throws.
			If oVisor IsNot Nothing Then oVisor.Dispose()
			If oRpt IsNot Nothing Then oRpt.Dispose()
			Cursor.Current = Cursors.Default
			btnAceptar.Enabled = True
			btnCancelar.Enabled = True
		End Try

    End Sub


    Private Sub NR120010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim cmb As New ComboBox

		cmbTipoRpt.SelectedIndex = 0  'Consolidado como default
		cmbtrab.SelectedIndex = 2  ' Ambos

		mPREFILTRO = New CTRL_PREFILTRO2
		pnlPrefiltro.Controls.Add(mPREFILTRO)

		mPREFILTRO.CheckAllItems()

		mPREFILTRO.Panel3.Visible = True
		mPREFILTRO.Label3.Visible = True
		mPREFILTRO.cmbNivel.Visible = True

		'Se sobre escribe la propiedad de PREFILTRO para armar la sentencia sql
		mPREFILTRO.campoCia = "{sp_RPT_ReporteAusentismos_COLUMNAS_;1.CLAVE_COMPANIA}"
		mPREFILTRO.campoSuc = "{sp_RPT_ReporteAusentismos_COLUMNAS_;1.CLAVE_SUCURSAL}"
		mPREFILTRO.campoDepto = "{sp_RPT_ReporteAusentismos_COLUMNAS_;1.CLAVE_DEPTO}"
		mPREFILTRO.campoCentroCosto = "{sp_RPT_ReporteAusentismos_COLUMNAS_;1.CLAVE_CENTRO}"
		mPREFILTRO.campoPuesto = "{sp_RPT_ReporteAusentismos_COLUMNAS_;1.CLAVE_PUESTO}"
		mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ReporteAusentismos_COLUMNAS_;1.CLAVE_FACTOR}"

		'Se le adicionan los criterios: Centro de Costo, Departamento, Puesto, Tipo Trabajador
		cmb.Items.Add("Departamento")
		cmb.Items.Add("Centro Costo")
		cmb.Items.Add("Puesto")
		cmb.Items.Add("Tipo Trabajador")
		' This temporary combo box only carries the four grouping captions into the prefilter
		' control.
		mPREFILTRO.cmbOpciones = cmb

		'Se deshabilita la seleccion de trabajadores
		mPREFILTRO.Label7.Visible = False
		mPREFILTRO.btnSeleccion3.Visible = False
		mPREFILTRO.chklTrabajadores.Enabled = False

		mPREFILTRO.setCoordenadaspnlAgrupacion()

	End Sub

    Private Sub NR120010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward in tab order, as Tab does.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four controls and picks a status-bar hint by comparing the sender. Focus
    ''' on the accept button clears the hint.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, cmbtrab.GotFocus, pnlPrefiltro.GotFocus, cmbTipoRpt.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbTipoRpt Then
            sbpMensaje.Text = "Seleccione el tipo de Reporte que desea Consultar"
        ElseIf sender Is cmbtrab Then
            sbpMensaje.Text = "Seleccione el tipo de trabajador que desea consultar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' When nothing is checked or the list is disabled, this returns a single space. Otherwise it
    ''' builds an IN list from the checked items' values.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim I As Integer
        Dim strFiltro As String = " "

        If (clb.CheckedItems.Count > 0) And clb.Enabled Then
            strFiltro = campo & " IN ("
            With clb.CheckedItems
                For I = 0 To .Count() - 1
                    ' Selecting each checked item makes SelectedValue report that item's value.
                    ' This changes the list's current selection as a side effect.
                    clb.SelectedItem = .Item(I)
                    strFiltro = strFiltro & "'" & clb.SelectedValue.ToString.Trim & "',"
                Next
            End With

            ' This drops the trailing comma left by the last item.
            strFiltro = Mid(strFiltro, 1, Len(strFiltro) - 1)
            strFiltro = strFiltro & "))"
        End If

        Return strFiltro

    End Function


End Class
End Namespace
