' Form that lets the user pick a course and organizational filters, then opens the NC240010_R
' report in a viewer window. On load, the course combo is filled with the mandatory courses from
' the CLS_CAPACITACION catalog, and the prefilter control is set up with the report's field
' references and grouping options. The report button then reads the selection formula and chosen
' levels from that control and passes them, with the order and the course ID, to the report.
Imports LORVAVEX.ESPIRIT.CAPACITACION

Namespace ESPIRIT.CAPACITACION
Public Class NC240010
    Inherits System.Windows.Forms.Form

#Region " Codigo generado por el Diseñador de Windows Forms "

    Public Sub New()
        InitializeComponent()
    End Sub

    'Control de Catalogos
    Private mCAPACITACION As CLS_CAPACITACION

    'Los Controles
    Private mPREFILTRO As CTRL_PREFILTRO2

    'Los DataSets
    Private dtCURSOS As DataTable

#End Region

    Private Sub NC240010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must exist before SetCatalogoCursos runs, because that method reads the catalog through
        ' it.
        mCAPACITACION = New CLS_CAPACITACION

        Dim aTipoCampo As New ComboBox

        ' Index 0 sends "Numerico" as the report order; any other index sends "Alfabetico".
        cmbTipoOrden.SelectedIndex = 0
        SetCatalogoCursos()

        '************************************** Inicialización de componentes de Prefiltro
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True
        ' Each field is a Crystal formula reference to a report column, so the control's Filtro
        ' can be used directly as the record selection formula.
        mPREFILTRO.campoCia = "{sp_CPT_ReporteTrabajadoresSinCursoObligatorio_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_CPT_ReporteTrabajadoresSinCursoObligatorio_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_CPT_ReporteTrabajadoresSinCursoObligatorio_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_CPT_ReporteTrabajadoresSinCursoObligatorio_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_CPT_ReporteTrabajadoresSinCursoObligatorio_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_CPT_ReporteTrabajadoresSinCursoObligatorio_;1.CLAVE_FACTOR}"
        ' Index 4 matches "Sucursal", the fifth item added below (Departamento 0, Centro Costo 1,
        ' Puesto 2, Tipo Trabajador 3, Sucursal 4).
        mPREFILTRO.indiceSucursal = 4
        aTipoCampo.Items.Add("Departamento")
        aTipoCampo.Items.Add("Centro Costo")
        aTipoCampo.Items.Add("Puesto")
        aTipoCampo.Items.Add("Tipo Trabajador")
        aTipoCampo.Items.Add("Sucursal")
        aTipoCampo.Items.Add("General")
        ' The combo is only a container for the option list; it is never placed on the form.
        mPREFILTRO.cmbOpciones = aTipoCampo

    End Sub

    Private Sub NC240010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter moves focus to the next control, as Tab would.
                ProcessTabKey(True)
        End Select
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click

        Dim aFiltro As String
        aFiltro = ""
        Try
            ' When validation fails nothing is shown, but the Finally block still restores the
            ' cursor and buttons.
            If mPREFILTRO.validaListas() Then
                btnReporte.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                Dim aReporte As NC240010_R
                aReporte = New NC240010_R
                Dim aVisor As New CR_VISOR

                aVisor.ReporteLogon(aReporte)
                aFiltro = mPREFILTRO.Filtro

                aReporte.RecordSelectionFormula = aFiltro

                'Orden
                If cmbTipoOrden.SelectedIndex = 0 Then
                    aReporte.SetParameterValue("@Orden", "Numerico")
                Else
                    aReporte.SetParameterValue("@Orden", "Alfabetico")
                End If
                aReporte.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                aReporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                ' SelectedValue comes from the ID column of the chosen course.
                aReporte.SetParameterValue("@ID_PROGRA", cmbCursos.SelectedValue)
                aVisor.crvVisor.ReportSource = aReporte
                aVisor.ShowDialog()
                ' ShowDialog blocks, so the viewer and report are released only after the user
                ' closes the viewer.
                aVisor.Dispose()
                aReporte.Close()
                aReporte.Dispose()
            End If
        Catch Ex As Exception
            MessageBox.Show("btnReporte_Click : " & Ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form also closes it.
        Me.Dispose(True)
    End Sub

    Sub SetCatalogoCursos()
        dtCURSOS = mCAPACITACION.GetCatalogoProgramacion()
        ' The combo binds through the table's DefaultView, so only rows whose obligatorio is 'SI'
        ' are listed.
        dtCURSOS.DefaultView.RowFilter = "obligatorio = 'SI'"
        If dtCURSOS.DefaultView.Count > 0 Then

            cmbCursos.DataSource = dtCURSOS
            cmbCursos.DisplayMember = "clave_descripcion"
            cmbCursos.ValueMember = "ID"
            btnReporte.Enabled = True
            pnlReporte.Enabled = True
            cmbCursos.SelectedIndex = 0
        Else
            btnReporte.Enabled = False
            pnlReporte.Enabled = False
        End If
    End Sub
End Class
End Namespace
