' Builds a report of the employees chosen through an embedded prefilter control, a date range and
' a checked list of employees, and shows it in a Crystal Reports viewer. On load the prefilter is
' created with its department controls disabled. Any change to the prefilter selection or to
' either date reloads the employee list from the catalog. Accepting runs the prefilter, date and
' employee checks in that order, turns the checked employees into a record selection formula,
' passes both dates as report parameters and shows the report modally.
Imports CrystalDecisions.CrystalReports.Engine

Public Class NR980010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in the Load handler, where its clb_SelectedIndexChanged event is wired by AddHandler
    ''' rather than by a Handles clause.
    ''' </summary>
    Private WithEvents mPREFILTRO As CTRL_PREFILTRO
    ''' <summary>
    ''' Table bound to lstEmpleados; it is cleared and rebound whenever the company or branch key is
    ''' missing.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Toggle state of the select-all button; it is reset to False each time the list is reloaded.
    ''' </summary>
    Dim lSeleccionado As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim sqlStr As String = ""
        Try
            ' Each check shows its own message and stops here on failure, and the Finally block
            ' still restores the buttons and cursor.
            If (mPREFILTRO.validaListas()) Then
                If validaFechas() Then
                    If (validaCampos_()) Then
                        Dim rptVisor As CR_VISOR
                        Dim path As String = Application.StartupPath & "\reportes\"

                        ' Both buttons are disabled while the report loads; the Finally block
                        ' re-enables them even if loading throws.
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        Cursor.Current = Cursors.WaitCursor

                        Dim rptDoc As New ReportDocument

                        'Documento a Cargar
                        rptDoc.Load((path + "NR980012_R.rpt"), CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                        ' armaCadenaSQL ends with " And ", and the next step trims those five
                        ' characters; checked keys 7 and 12 give
                        ' "{sp_R_Etiquetas_;1.CLAVE_TRABAJADOR} in ['7','12']".
                        sqlStr = armaCadenaSQL("{sp_R_Etiquetas_;1.CLAVE_TRABAJADOR}", Me.lstEmpleados)

                        'Eliminar ultimo " And "
                        sqlStr = Mid(sqlStr, 1, Len(sqlStr) - 5)

                        rptDoc.RecordSelectionFormula = sqlStr
                        rptDoc.SetParameterValue("@FECHA_I", dtpFechaIni.Value)
                        rptDoc.SetParameterValue("@FECHA_F", dtpFechaFin.Value)

                        'Crear el reporte y enviar datos
                        rptVisor = New CR_VISOR
                        ' The viewer applies its logon to the document before it is attached as
                        ' the report source.
                        rptVisor.ReporteLogon(rptDoc)
                        rptVisor.crvVisor.ReportSource = rptDoc
                        ' ShowDialog blocks until the viewer is closed, and only then are the
                        ' viewer and the document disposed.
                        rptVisor.ShowDialog()
                        rptVisor.Dispose()
                        rptDoc.Close()
                        rptDoc.Dispose()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    Private Sub NR980010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.mPREFILTRO = New CTRL_PREFILTRO
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        mPREFILTRO.campoCia = ""
        mPREFILTRO.campoSuc = ""
        mPREFILTRO.campoDepto = ""
        ' A prefilter selection change reuses the date handler, so it also reloads the employee
        ' list.
        AddHandler mPREFILTRO.clb_SelectedIndexChanged, AddressOf Campos_TextChanged
        infoLstEmpleados()
        Me.dtpFechaFin.Value = Today
        Me.dtpFechaIni.Value = Today
    End Sub

    Private Sub NR980010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab would.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim i As Integer

        ' The same button both checks and unchecks every item, flipping the state on each click.
        lSeleccionado = Not lSeleccionado

        'Seleccionar/Quitar todos de la lista
        For i = 0 To Me.lstEmpleados.Items.Count - 1
            Me.lstEmpleados.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado Then
            Me.btnSeleccionar.Text = "Deselecionar Todos los Empleados"
        Else
            Me.btnSeleccionar.Text = "Selecionar Todos los Empleados"
        End If
    End Sub
    ''' <summary>
    ''' A single focus handler writes a hint for the focused control into the status bar panel.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, _
                                                btnAceptar.GotFocus, btnSeleccionar.GotFocus, dtpFechaIni.GotFocus, dtpFechaFin.GotFocus, _
                                                lstEmpleados.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"


        ElseIf sender Is Me.dtpFechaIni Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"

        ElseIf sender Is Me.dtpFechaFin Then
            sbpMensaje.Text = "Seleccione la Fecha Final"

        ElseIf sender Is Me.lstEmpleados Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is Me.btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is Me.btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub
    Private Sub Campos_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaFin.TextChanged, dtpFechaIni.TextChanged
        infoLstEmpleados()
    End Sub
    ''' <summary>
    ''' The catalog is queried only when both the company key and the branch key from the prefilter
    ''' are non-empty; otherwise the list is emptied. Either way, the check state and the button
    ''' text are reset.
    ''' </summary>
    Function infoLstEmpleados()
        Dim cia As String
        Dim suc As String

        cia = mPREFILTRO.clbClaves("Compania")
        If cia <> String.Empty Then
            suc = mPREFILTRO.clbClaves("Sucursal")

            If suc <> String.Empty Then
                dt = CLS_CATALOGOS.GetCatalogoTrabajadoresConAltasEntreFechas(cia, suc, dtpFechaIni.Value, dtpFechaFin.Value)
                Me.lstEmpleados.DataSource = dt
                Me.lstEmpleados.DisplayMember = "nombre_completo"
                ' CLAVE_TRABAJADOR is the value that armaCadenaSQL reads through SelectedValue.
                Me.lstEmpleados.ValueMember = "CLAVE_TRABAJADOR"
            Else
                dt.Clear()
                Me.lstEmpleados.DataSource = dt
            End If
        Else
            dt.Clear()
            Me.lstEmpleados.DataSource = dt
        End If
        Me.lSeleccionado = False
        Me.btnSeleccionar.Text = "Seleccionar Todos los Empleados"
    End Function
    Private Function validaCampos_() As Boolean
        ' At least one employee must be checked; this also guarantees that armaCadenaSQL has items
        ' to join.
        If Me.lstEmpleados.CheckedItems.Count <= 0 Then
            Me.btnSeleccionar.Focus()
            MessageBox.Show("Seleccione los Empleados a Consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            validaCampos_ = False
        Else
            validaCampos_ = True
        End If
    End Function

    ' Validar Fechas
    Public Function validaFechas() As Boolean
        ' Equal dates pass. An end date before the start date is reset to the current time before
        ' the warning is shown.
        If Me.dtpFechaFin.Value < Me.dtpFechaIni.Value Then
            Me.dtpFechaFin.Focus()
            Me.dtpFechaFin.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            validaFechas = False
        Else
            validaFechas = True
        End If
    End Function

    ' funcion para armar el String de la Fórmula del Pedazo del SQL de la parte de Arriba del Query.
    Public Function armaCadenaSQL(ByVal campo As String, ByVal clb As CheckedListBox) As String
        Dim j As Integer
        Dim ListaSel As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        Dim cadena_sql As String

        cadena_sql = campo & " in ["

        ListaSel = clb.CheckedItems
        For j = 0 To ListaSel.Count - 1
            ' Each checked item is selected in turn so that SelectedValue returns its key. As a
            ' side effect, the list is left with the last checked item selected.
            clb.SelectedItem = ListaSel.Item(j)
            cadena_sql = cadena_sql & "'" & clb.SelectedValue.ToString.Trim & "',"
        Next j
        ' Drops the trailing comma after the last key, and the line after it closes the list and
        ' appends " And ".
        cadena_sql = Mid(cadena_sql, 1, Len(cadena_sql) - 1)
        cadena_sql = cadena_sql & "] And "

        Return cadena_sql
    End Function

End Class
