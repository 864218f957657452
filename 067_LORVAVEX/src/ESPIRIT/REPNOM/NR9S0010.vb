' Windows form that collects filter choices for a loan-balance report, turns them into Crystal
' Reports parameters and a selection formula, and shows the result in a modal viewer. On load it
' builds a shared prefilter control, tells it which report fields to filter on, and fills a
' checked list of loan concepts, all checked. When the user accepts, the checked concepts,
' personnel type and status choices are packed into parameters and the report opens. The prefilter
' must be created in Load before the accept button can use it.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports LORVAVEX.Datos

Namespace ESPIRIT.REPNOM

Public Class NR9S0010

    ''' <summary>
    ''' Prefilter control that validates the lists and builds the record selection formula and
    ''' grouping choice.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2EMP
    Dim dtCONCEPTOS As DataTable
    ''' <summary>
    ''' Last state applied by Marcar; starting False makes the call at load check every concept.
    ''' </summary>
    Dim lSeleccionado As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Inicio"
    Private Sub NR9S0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cboOpciones As New ComboBox
        cmbTipoRpt.SelectedIndex = 0
        cmbEstatus.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2EMP
        mPREFILTRO.cmbPersonal.SelectedIndex = 0
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()

        '*** Campos para formulas del reporte 
        mPREFILTRO.campoCia = "{sp_RPT_ReportedeSaldos2_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ReportedeSaldos2_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ReportedeSaldos2_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_ReportedeSaldos2_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ReportedeSaldos2_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ReportedeSaldos2_;1.CLAVE_FACTOR}"

        '*** Agrega orden de reportes que se requieran utilizando el prefiltro
        cboOpciones.Items.Add("Departamento")
        cboOpciones.Items.Add("Centro Costo")
        cboOpciones.Items.Add("Puesto")
        cboOpciones.Items.Add("Tipo Trabajador")
        cboOpciones.Items.Add("Sucursal")
        cboOpciones.Items.Add("General")
        mPREFILTRO.cmbOpciones = cboOpciones

        '*** Llenar lista de conceptos 
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosPrestamosTabla()
        chkConceptos.DataSource = dtCONCEPTOS
        chkConceptos.DisplayMember = "descripcion"
        chkConceptos.ValueMember = "CLAVE_CONCEPTO"
        Marcar()
    End Sub

#End Region

#Region "Botones"
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim lcSTATUS As String = ""
        Dim lcCIA As String = ""
        Dim lcCONCEPTOS As String = ""
        Dim lcPERSONAL As String = ""


        Try
            If mPREFILTRO.validaListas Then

                ' Buttons stay disabled while the report is prepared; Finally turns them back on
                ' even if an exception occurs.
                Me.btnAceptar.Enabled = False
                Me.btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                lcCIA = mPREFILTRO.campoCveEmpresa.Trim()

                Dim mReporte As New LORVAVEX.NR9S0011_R
                Dim Visor As New CR_VISOR

                Visor.ReporteLogon(mReporte)

                '*** Se arma la cadena de conceptos
                lcCONCEPTOS = armaCadenaSQL("CLAVE_CONCEPTO", "(", ")")

                ' Indices 0 and 1 add a condition on T.cve343; any other index leaves lcPERSONAL
                ' empty, so no personnel condition is added.
                Select Case mPREFILTRO.cmbPersonal.SelectedIndex
                    Case 0 '*** Personal   
                        lcPERSONAL = " and (T.cve343 = 'SI')"
                    Case 1 '*** Practicantes
                        lcPERSONAL = " and (T.cve343 = 'NO')"
                    Case 3 '*** Todos
                        lcPERSONAL = ""
                End Select

                ' @conceptos therefore carries an SQL fragment, e.g. "CLAVE_CONCEPTO in ('A1') and
                ' (T.cve343 = 'SI')".
                lcCONCEPTOS = lcCONCEPTOS & lcPERSONAL

                ' The status index maps to a one-letter code sent as @estado, with index 3 giving
                ' "T".
                Select Case cmbEstatus.SelectedIndex
                    Case 0 : lcSTATUS = "A"
                    Case 1 : lcSTATUS = "I"
                    Case 2 : lcSTATUS = "S"
                    Case 3 : lcSTATUS = "T" '*** Todos
                End Select

                mReporte.RecordSelectionFormula = mPREFILTRO.Filtro
                mReporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                mReporte.SetParameterValue("@Tipo", cmbTipoRpt.Text.Trim)
                mReporte.SetParameterValue("@estado", lcSTATUS)
                mReporte.SetParameterValue("@conceptos", lcCONCEPTOS.Trim)
                mReporte.SetParameterValue("@CVEEMPRESA", lcCIA.Trim)
                Visor.crvVisor.ReportSource = mReporte
                ' ShowDialog blocks until the viewer closes, so the viewer and report are released
                ' only after the user finishes viewing.
                Visor.ShowDialog()
                Visor.Dispose()
                mReporte.Close()
                mReporte.Dispose()
            End If


        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub
#End Region

#Region " Teclas Rapidas "
    Private Sub NR9S0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, as Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

#End Region

#Region "Mensajes del Status Bar"
    ''' <summary>
    ''' One handler serves four controls and picks the status-bar hint by comparing sender.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbEstatus.GotFocus, btnAceptar.GotFocus, cmbTipoRpt.GotFocus
        If sender Is pnlPrefiltro Then sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        If sender Is cmbTipoRpt Then sbpMensaje.Text = "Seleccione el tipo de Reporte a Consultar"
        If sender Is cmbEstatus Then sbpMensaje.Text = "Seleccione el Estatus de los Saldos"
        If sender Is btnAceptar Then sbpMensaje.Text = ""
    End Sub
#End Region

    Private Sub btnConceptos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConceptos.Click
        Marcar()
    End Sub

    ''' <summary>
    ''' Flips lSeleccionado and applies it to every item, so each call alternates between checking
    ''' all and clearing all; the button caption shows the next action.
    ''' </summary>
    Private Sub Marcar()
        Dim x As Integer
        lSeleccionado = Not lSeleccionado
        For x = 0 To chkConceptos.Items.Count - 1
            chkConceptos.SetItemChecked(x, lSeleccionado)
        Next
        If lSeleccionado Then
            btnConceptos.Text = "Deselecionar Todos"
        Else
            btnConceptos.Text = "Selecionar Todos"
        End If

    End Sub

    ''' <summary>
    ''' Builds "campo in charini'v1','v2'charfin" from the checked items, doubling single quotes
    ''' inside each value. Each checked item is made the selected item so SelectedValue returns its
    ''' ValueMember, which changes the list's selection as a side effect.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim llenarCadena As String = campo & " in " & charini
        Dim x As Integer
        Dim colForm As CheckedListBox.CheckedItemCollection = chkConceptos.CheckedItems
        For x = 0 To colForm.Count - 1
            chkConceptos.SelectedItem = colForm.Item(x)
            llenarCadena &= "'" & chkConceptos.SelectedValue.ToString().Trim().Replace("'", "''") & "',"
        Next
        ' Drops the last character, which is the trailing comma after the final value.
        llenarCadena = Mid(llenarCadena, 1, Len(llenarCadena) - 1)
        llenarCadena &= charfin
        Return llenarCadena
    End Function

End Class
End Namespace
