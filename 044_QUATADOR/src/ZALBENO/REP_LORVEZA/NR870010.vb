' Lets the user pick filters and then opens the PreNomina Crystal report in a viewer dialog. On
' load it puts a prefilter control into a panel, tells it which report field each filter category
' uses and gives it a list of grouping options. Clicking accept builds the record selection
' formula from the prefilter's filter plus the two combo choices, then passes the chosen grouping
' to the main report and to three named subreports. Enter moves focus like Tab, and the status
' text changes when the panel or the accept button gets focus.
Imports CrystalDecisions.CrystalReports.Engine
Imports Espirit.Visual


Namespace ZALBENO.REP_LORVEZA

    Partial Public Class NR870010

        Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
        Private dt As DataTable
        Private row As DataRow
        ''' <summary>
        ''' Created in the Load handler, so btnAceptar_Click depends on Load having run first.
        ''' </summary>
        Private mPREFILTRO As CTRL_PREFILTRO2

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

            Dim oRep As PreNomina
            Dim strFormula As String = ""
            Dim objVisor As CR_VISOR
            Dim sC As String = Nothing
            ' The Finally block re-enables both buttons and resets the cursor even when validation
            ' fails or the report throws.
            Try
                If mPREFILTRO.validaListas Then
                    '--- Verificando todos los prefiltros


                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor

                    oRep = New PreNomina
                    objVisor = New CR_VISOR
                    objVisor.ReporteLogon(oRep)

                    strFormula = mPREFILTRO.Filtro

                    ' Index 0 keeps records with an empty status and sends "A". Index 1 keeps
                    ' status 'C' and sends "C". Index 2 adds no status condition and sends "T".
                    ' Any other index leaves sC as Nothing.
                    If cmbtipo.SelectedIndex = 0 Then
                        sC = "A"
                        ' The appended clauses start with AND, so they need Filtro to already hold
                        ' a complete condition.
                        strFormula += " AND {NVPRENOMINA_TRABAJADORES.estatus} = ''"
                    ElseIf cmbtipo.SelectedIndex = 1 Then
                        sC = "C"
                        strFormula += " AND {NVPRENOMINA_TRABAJADORES.estatus} = 'C'"
                    ElseIf cmbtipo.SelectedIndex = 2 Then
                        sC = "T"
                    End If

                    ' Index 0 keeps rows where cve343 is 'SI' and index 1 keeps rows where it is
                    ' 'NO'. Any other index adds no condition.
                    If cmbTrabajadores.SelectedIndex = 0 Then
                        strFormula += " AND {dbENC77.cve343}= 'SI'"
                    ElseIf cmbTrabajadores.SelectedIndex = 1 Then
                        strFormula += " AND {dbENC77.cve343}= 'NO'"
                    End If

                    oRep.RecordSelectionFormula = strFormula
                    oRep.SetParameterValue("@FILTRO_CANCELADO", sC)
                    ' The same grouping value goes to the main report and to each of the three
                    ' subreports, so all four group by the same field.
                    oRep.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                    oRep.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "srPRECEPCIONESGRUPO")
                    oRep.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "srDEDUCCIONESGRUPO")
                    oRep.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "srFORMULASGRUPO")
                    objVisor.crvVisor.ReportSource = oRep

                    objVisor.ShowDialog()
                End If
            Catch ex As Exception
                ' Errors are shown with the method name and are not rethrown.
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            Finally
                Cursor.Current = Cursors.Default
                btnAceptar.Enabled = True
                btnCancelar.Enabled = True
            End Try
        End Sub

        Private Sub NR870010_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
            Dim cmbAgrupaciones As ComboBox = New ComboBox

            ' Both combos start on their first option, so an immediate accept keeps records with
            ' an empty status and cve343 = 'SI'.
            cmbtipo.SelectedIndex = 0
            cmbTrabajadores.SelectedIndex = 0

            mPREFILTRO = New CTRL_PREFILTRO2
            pnlPrefiltro.Controls.Add(mPREFILTRO)
            mPREFILTRO.CheckAllItems()
            ' Each category field is a Crystal formula field reference of the form {table.field},
            ' which fits the selection formula syntax.
            mPREFILTRO.campoCia = "{dbENC77.cve340}"
            mPREFILTRO.campoSuc = "{dbENC77.cve111}"
            mPREFILTRO.campoDepto = "{dbENC77.cve109}"
            mPREFILTRO.campoCentroCosto = "{dbENC1.cve1}"
            mPREFILTRO.campoPuesto = "{dbENC5.cve10}"
            mPREFILTRO.campoTipoTrabajador = "{dbENC4.cve6}"
            ' The order of these items sets the indexes behind cmbOpcionSeleccionada, which the
            ' click handler passes as @CampoAgrupacion.
            cmbAgrupaciones.Items.Add("Departamento")
            cmbAgrupaciones.Items.Add("Centro Costo")
            cmbAgrupaciones.Items.Add("Puesto")
            cmbAgrupaciones.Items.Add("Tipo Trabajador")
            mPREFILTRO.cmbOpciones = cmbAgrupaciones

            mPREFILTRO.Label7.Visible = False
            mPREFILTRO.btnSeleccion3.Visible = False
            mPREFILTRO.chklTrabajadores.Enabled = False
            mPREFILTRO.setCoordenadaspnlAgrupacion()
        End Sub

        Private Sub NR870010_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            If e.KeyCode = Keys.Return Then
                SendKeys.Send("{TAB}")
            End If
        End Sub


        Private Sub Campos_GotFocus(sender As Object, e As System.EventArgs) Handles btnAceptar.GotFocus, pnlPrefiltro.GotFocus
            If sender Is pnlPrefiltro Then
                sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
            ElseIf sender Is btnAceptar Then
                sbpMensaje.Text = ""
            End If

        End Sub
    End Class

End Namespace
