' Lets the user narrow an employee report with an embedded prefilter control and a worker-status
' combo, then shows the report in a viewer dialog. Load creates the prefilter, maps its filter
' fields to dbENC77 columns and supplies its grouping options. The accept handler builds the
' Crystal record selection formula from the prefilter's Filtro plus a status condition and passes
' both grouping and status as report parameters. Load has to run before accept, because the
' prefilter field is only assigned there.
Imports CrystalDecisions.CrystalReports.Engine
Imports PresentationFrmWk
Imports LORVAVEX.PROCNASA.DataAccess

Public Class NR8Q0011
    Inherits System.Windows.Forms.Form
    Dim da As DataHelper
    Dim dt As DataTable
    Dim [row] As DataRow

    ''' <summary>
    ''' Remains Nothing until Load runs, so any use before then throws inside the accept handler's
    ''' Try.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim strSeleccionRec As String = ""
        Try
            'RECURSOS HUMANOS
            If mPREFILTRO.validaListas Then
                ' Buttons stay disabled while the report builds and the viewer is open. Finally
                ' re-enables them even when an error occurs.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                Dim FormNR8Q0011_R As New NR8Q0011_R
                Dim VisualizadorRec As New CR_VISOR
                VisualizadorRec.ReporteLogon(FormNR8Q0011_R)
                strSeleccionRec = mPREFILTRO.Filtro
                ' Index 0 appends 'SI' and index 1 appends 'NO'; any other index adds no status
                ' condition. For example, index 1 with Filtro "F" gives "F AND {dbENC77.cve343} =
                ' 'NO'".
                If cmbtrab.SelectedIndex = 0 Then
                    strSeleccionRec = strSeleccionRec & " AND {dbENC77.cve343} = 'SI'"
                ElseIf cmbtrab.SelectedIndex = 1 Then
                    strSeleccionRec = strSeleccionRec & " AND {dbENC77.cve343} = 'NO'"
                End If
                FormNR8Q0011_R.RecordSelectionFormula = strSeleccionRec
                FormNR8Q0011_R.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                FormNR8Q0011_R.SetParameterValue("@Estatus", cmbtrab.Text)
                VisualizadorRec.crvVisor.ReportSource = FormNR8Q0011_R
                ' ShowDialog blocks until the viewer closes, so the report is only closed and
                ' disposed after the user finishes viewing it.
                VisualizadorRec.ShowDialog()
                VisualizadorRec.Dispose()
                FormNR8Q0011_R.Close()
                FormNR8Q0011_R.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR8Q0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmBoxOpcionesPrefiltro As New ComboBox
        ' Preselecting index 0 makes the default run append the 'SI' condition.
        cmbtrab.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        'Asegura que los nombres de los campos den referencia a la forma

        mPREFILTRO.campoCia = "{dbENC77.cve340}"
        mPREFILTRO.campoSuc = "{dbENC77.cve111}"
        mPREFILTRO.campoDepto = "{dbENC77.cve109}"
        mPREFILTRO.campoCentroCosto = "{dbENC77.cve342}"
        mPREFILTRO.campoPuesto = "{dbENC77.cve110}"
        mPREFILTRO.campoTipoTrabajador = "{dbENC77.cve329}"
        cmBoxOpcionesPrefiltro.Items.Add("Departamento")
        cmBoxOpcionesPrefiltro.Items.Add("Centro Costo")
        cmBoxOpcionesPrefiltro.Items.Add("Puesto")
        cmBoxOpcionesPrefiltro.Items.Add("Tipo Trabajador")

        'Llena combo de opciones (Departamento, Centro Costo, etc)
        mPREFILTRO.cmbOpciones = cmBoxOpcionesPrefiltro

    End Sub

    Private Sub NR8Q0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same as pressing Tab.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbtrab.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbtrab Then
            sbpMensaje.Text = "Seleccione los trabajadores que desea consultar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

End Class
