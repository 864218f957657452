' Builds and shows a Crystal report of settlement concepts from filter choices made on a Windows
' form. On load, the form fills a checked list of concepts from a catalog and embeds a prefilter
' control, giving it the report field names it uses to build its own filter. On Accept, the code
' checks the prefilter lists, then that at least one concept is checked, then the date order. It
' then joins the prefilter's selection formula with an "in" clause over the checked concept keys
' and passes grouping, branch level, date range and status as report parameters. The Finally block
' releases the report and viewer and re-enables the buttons.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Namespace ESPIRIT.REPNOM
Public Class NR9Z0010

#Region "INICIO VARIABLES"
    Dim da As PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim mPREFILTRO As CTRL_PREFILTRO2
    Dim lSeleccionado As Boolean = False
#End Region

    ''' <summary>
    ''' If any validation fails, rpt and frm are never assigned and stay Nothing, so Finally only
    ''' restores the cursor and buttons.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim rpt As NR9Z0010_R
        Dim frm As CR_VISOR
        Dim cadena As String = ""
        Dim lcTipoFiniquito As String

        Try
            If mPREFILTRO.validaListas Then
                If validaCampos_() Then
                    If Me.validaFechas Then
                        ' The buttons are disabled so the report cannot be started twice while it
                        ' loads; Finally turns them back on.
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False

                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                        rpt = New NR9Z0010_R
                        frm = New CR_VISOR
                        frm.ReporteLogon(rpt)

                        ' The result has the form "<prefilter formula> And {...CLAVE_CONCEPTO} in
                        ' ['101','205']", so both the prefilter and the concept choice limit the
                        ' rows.
                        cadena = mPREFILTRO.Filtro
                        cadena += " And "
                        cadena += armaCadenaSQL("{sp_R_ReporteDeConceptosFiniquitos_;1.CLAVE_CONCEPTO}", Me.clbMovimientos)

                        ' Combo index 0 sends status "1" and any other index sends "0".
                        If cmbTipoFiniquito.SelectedIndex = 0 Then
                            lcTipoFiniquito = "1"
                        Else
                            lcTipoFiniquito = "0"
                        End If

                        rpt.RecordSelectionFormula = cadena
                        rpt.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                        rpt.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                        ' Only the date part is sent, so the time of day held by the pickers does
                        ' not affect the range.
                        rpt.SetParameterValue("@fecha_i", dtpFechaInicial.Value.Date)
                        rpt.SetParameterValue("@fecha_f", dtpFechaFinal.Value.Date)
                        rpt.SetParameterValue("@estatus", lcTipoFiniquito)

                        frm.crvVisor.ReportSource = rpt
                        ' ShowDialog blocks until the viewer closes, so the disposal in Finally
                        ' happens only after the user is done with the report.
                        frm.ShowDialog()

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            If frm IsNot Nothing Then
                frm.Dispose()
            End If
            If rpt IsNot Nothing Then
                rpt.Close()
                rpt.Dispose()
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try
    End Sub

    Private Sub NR9Z0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ctrlOpciones As New ComboBox

        cmbTipoFiniquito.SelectedIndex = 0

        ' The concept list is bound before the prefilter is built, so armaCadenaSQL later finds
        ' ValueMember already set to CLAVE_CONCEPTO.
        SetListaConceptos_()

        mPREFILTRO = New CTRL_PREFILTRO2
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True
        ' These formula field names tell the prefilter which report columns to use when it builds
        ' Filtro.
        mPREFILTRO.campoCia = "{sp_R_ReporteDeConceptosFiniquitos_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_R_ReporteDeConceptosFiniquitos_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_R_ReporteDeConceptosFiniquitos_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = ""
        mPREFILTRO.campoPuesto = "{sp_R_ReporteDeConceptosFiniquitos_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_ReporteDeConceptosFiniquitos_;1.tipo_factor}"

        ' Index 2 matches "Sucursal", the third entry added to the options list below.
        mPREFILTRO.indiceSucursal = 2

        ctrlOpciones.Items.Add("Departamento")
        ctrlOpciones.Items.Add("Puesto")
        ctrlOpciones.Items.Add("Sucursal")
        ctrlOpciones.Items.Add("General")

        mPREFILTRO.cmbOpciones = ctrlOpciones
    End Sub

    Private Sub NR9Z0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control in tab order, as Tab does.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim i As Integer

        ' The flag records the button's last action, not the list's real check states, so each
        ' click flips between checking all items and clearing all items.
        lSeleccionado = Not lSeleccionado
        For i = 0 To clbMovimientos.Items.Count - 1
            clbMovimientos.SetItemChecked(i, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todos los Movimientos"
        Else
            btnSeleccionar.Text = "Selecionar Todos los Movimientos"
        End If

    End Sub

    ''' <summary>
    ''' One shared handler shows a hint in the status bar for whichever control got focus.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbTipoFiniquito.GotFocus, dtpFechaInicial.GotFocus, dtpFechaFinal.GotFocus, clbMovimientos.GotFocus, btnSeleccionar.GotFocus, btnAceptar.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbTipoFiniquito Then
            sbpMensaje.Text = "Seleccione el Estatus del Finiquito a Consultar"
        ElseIf sender Is dtpFechaInicial Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"
        ElseIf sender Is dtpFechaFinal Then
            sbpMensaje.Text = "Seleccione la Fecha Final"
        ElseIf sender Is clbMovimientos Then
            sbpMensaje.Text = "Seleccione uno o varios Movimientos"
        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todos los Movimientos"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

#Region "Metodos NR9Z0010"

    Private Sub SetListaConceptos_()
        Try
            Dim dt As DataTable
            dt = CLS_CATALOGOS.GetCatalogoConceptos
            Me.clbMovimientos.DataSource = dt
            Me.clbMovimientos.DisplayMember = "clave_nombre"
            Me.clbMovimientos.ValueMember = "CLAVE_CONCEPTO"

        Catch ex As Exception
            MessageBox.Show("GetConceptos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This check also keeps armaCadenaSQL from building an empty "in" list.
    ''' </summary>
    Private Function validaCampos_() As Boolean
        If Me.clbMovimientos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            MessageBox.Show("Seleccione Movimiento(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    Public Function validaFechas() As Boolean
        ' The comparison includes the time of day; on failure the end date is reset to now and
        ' gets focus.
        If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then
            Me.dtpFechaFinal.Focus()
            Me.dtpFechaFinal.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return (False)
        Else
            Return (True)
        End If

    End Function

    ''' <summary>
    ''' For each checked item, the item is made the selected item so that SelectedValue yields its
    ''' ValueMember value. The value is then trimmed, quoted and followed by a comma. Mid removes
    ''' the trailing comma before "]" is added, so the values "101 " and "205" become "campo in
    ''' ['101','205']". This changes the list box's current selection as a side effect.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal clb As CheckedListBox) As String
        Dim cadena As String
        Dim itemCC As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim i As Integer

        cadena = campo + " in ["
        itemCC = clb.CheckedItems
        For i = 0 To itemCC.Count - 1
            clb.SelectedItem = itemCC.Item(i)
            cadena += "'" & clb.SelectedValue.ToString.Trim & "',"
        Next
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena += "]"
        Return cadena
    End Function
#End Region

End Class
End Namespace
