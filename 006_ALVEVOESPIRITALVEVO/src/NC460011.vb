''' <summary>
''' Builds a table of calendar rows through CLS_CALENDARIOS from the four properties, shows it in a
''' read-only grid, and can save it or export it. On load the form paints itself, sets up the grid's
''' column styles and then starts two threads. One thread steps the progress bar once a second
''' through Invoke. The other generates the table and passes the binding, the bar fill and the panel
''' reordering back to the UI thread, then aborts the first thread. Set the properties before the
''' form loads, because the generating thread reads them as soon as it starts, and closing the form
''' aborts both threads.
''' </summary>
Public Class NC460011

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

#End Region

#Region "Variables"
    ''' <summary>
    ''' Filled on the calendar thread by GenerarCalendariosNomina and read on the UI thread by
    ''' DataBindToDataGrid, which runs only after this field is assigned.
    ''' </summary>
    Private dtCALENDARIOS As DataTable
    ''' <summary>
    ''' Created in Load before either thread starts. CreaCalendarios and btnAplicar_Click_1 both
    ''' copy the four property values into it before they call it.
    ''' </summary>
    Private mPERIODO As CLS_CALENDARIOS
    'Propiedades
    Private _tiponomina As Integer
    Private _fechainicial As DateTime
    Private _fechafinal As DateTime
    Private _dias As Integer
    'Timer
    Private timerDelegate As New System.Threading.TimerCallback(AddressOf TimerProgragessFake)
    Private tmr As System.Threading.Timer
    Private trdProgress As System.Threading.Thread
    'Task para crear calendarios
    Private trdCalendarios As System.Threading.Thread
    ''' <summary>
    ''' Cached delegate so that the worker thread can post the grid binding to the UI thread with
    ''' BeginInvoke.
    ''' </summary>
    Private CallDataBindToDataGrid As New System.Windows.Forms.MethodInvoker(AddressOf DataBindToDataGrid)
#End Region

#Region "Propiedades"
    Public Property tiponomina() As Integer
        Get
            Return _tiponomina
        End Get
        Set(ByVal Value As Integer)
            _tiponomina = Value
        End Set
    End Property

    Public Property fechainicial() As DateTime
        Get
            Return _fechainicial
        End Get
        Set(ByVal Value As DateTime)
            _fechainicial = Value
        End Set
    End Property

    Public Property fechafinal() As DateTime
        Get
            Return _fechafinal
        End Get
        Set(ByVal Value As DateTime)
            _fechafinal = Value
        End Set
    End Property

    Public Property dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal Value As Integer)
            _dias = Value
        End Set
    End Property
#End Region

#Region "Eventos de los Form's"
    Private Sub NC460011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPERIODO = New CLS_CALENDARIOS
        ' Show and DoEvents let the form paint before the threads start, and SetTableStyle_ runs
        ' first so the column styles are in place before any binding happens.
        Me.Show()
        System.Windows.Forms.Application.DoEvents()
        SetTableStyle_()

        trdProgress = New Threading.Thread(AddressOf ThreadTask)
        ' A foreground thread keeps the process alive while its endless loop runs. It ends only
        ' through the Abort in CreaCalendarios or in Closing.
        trdProgress.IsBackground = False
        trdProgress.Name = "FakeProgresss"
        trdProgress.Start()

        ' The background thread lets the process exit even if generation is still running when the
        ' form closes.
        trdCalendarios = New Threading.Thread(AddressOf CreaCalendarios)
        trdCalendarios.IsBackground = True
        trdCalendarios.Name = "Calendarios"
        trdCalendarios.Start()
    End Sub

    Private Sub NC510011_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Aborting both threads here stops the progress loop and any unfinished generation, so
        ' neither one calls Invoke on a form that is closing.
        If Not tmr Is Nothing Then tmr.Dispose()
        If Not trdProgress Is Nothing Then
            trdProgress.Abort()
        End If
        If Not trdCalendarios Is Nothing Then
            trdCalendarios.Abort()
        End If
    End Sub

#End Region

#Region "Eventos del DataGrid"

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cell As DataGridCell
        ' Whatever cell the user clicks, the current cell moves to column 0 of the same row and
        ' the whole row is selected, so the grid acts as a row picker. For example, a click on row
        ' 3, column 5 selects row 3.
        cell.RowNumber = dgDatos.CurrentRowIndex
        cell.ColumnNumber = 0
        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)
    End Sub
#End Region

#Region "Timer Simulador de progreso"
    Private Sub ThreadTask()
        Dim r As New Random
        Dim n As Integer
        Dim a As Integer
        ' The loop has no exit condition. It advances the bar one step each second until the
        ' thread is aborted.
        Do
            n = 1
            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf AvanzaProgreso))
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    Private Sub AvanzaProgreso()
        ' Once the bar passes Maximum, it drops back 30 steps, so it keeps moving without ever
        ' filling. For example, with Maximum 100 and Value 100, a becomes 101, is reset to 70, and
        ' the bar then cycles between 70 and 100.
        Dim a As Integer = proBar.Value + 1
        If a > proBar.Maximum Then a = proBar.Maximum - 30
        proBar.Value = a
    End Sub

    Private Sub LlenaProgreso()
        ' Shows a full bar once the real work is done, replacing the cycling value.
        proBar.Value = proBar.Maximum
    End Sub

    Private Sub TimerProgragessFake(ByVal State As Object)
        ' Adds one step per call and stops at Maximum.
        If proBar.Value < proBar.Maximum Then
            proBar.Value += 1
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
#End Region

#Region "Funciones Calendario"
    Private Sub CreaCalendarios()
        Try
            'Generar datos

            With mPERIODO
                ' These values are read from the fields at the moment the thread runs, so they
                ' must already be set when the form loads.
                .tipo_nomina = _tiponomina
                .FechaInicial = _fechainicial
                .FechaFinal = _fechafinal
                .Dias = _dias
            End With

            dtCALENDARIOS = mPERIODO.GenerarCalendariosNomina()
            ' Turning off AllowNew on the default view removes the grid's blank row for new
            ' entries.
            dtCALENDARIOS.DefaultView.AllowNew = False ' ya no permite agregar filas al grid.
            ' BeginInvoke does not wait, so the binding may run after the steps below. Aborting
            ' the progress thread before LlenaProgreso stops AvanzaProgreso from lowering the
            ' filled bar again.
            Me.BeginInvoke(CallDataBindToDataGrid)
            trdProgress.Abort()
            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf LlenaProgreso))
            System.Windows.Forms.Application.DoEvents()
            ' The short pause leaves the full bar visible before pnlTimer is moved behind the
            ' other controls.
            System.Threading.Thread.Sleep(300)
            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf pnlTimer.SendToBack))
        Catch eCal As Exception
            MessageBox.Show("CreaCalendarios : " & eCal.Message)
        End Try
    End Sub

    Public Sub DataBindToDataGrid()
        dgDatos.DataSource = dtCALENDARIOS
        ' An empty view is bound with no row selected, while a view with rows starts with its
        ' first row highlighted.
        If dtCALENDARIOS.DefaultView.Count > 0 Then dgDatos.Select(0)
    End Sub

    Private Sub SetTableStyle_()
        Dim txt_col As New DataGridTextBoxColumn()

        Try
            ' Each MappingName must match a column name in the table returned by
            ' GenerarCalendariosNomina. The columns appear in the order they are added here.
            With Me.tsCalendario
                'TexBoxColumn
                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "TIPO_NOMINA"
                txt_col.HeaderText = "TipoNom"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.Width = 80
                txt_col.NullText = ""
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "DESCRIPCION"
                txt_col.HeaderText = "Descripcion"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.Width = 150
                txt_col.NullText = ""
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "AÑO_NOMINA"
                txt_col.HeaderText = "AñoNom"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.Width = 100
                txt_col.NullText = ""
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "FI_PERIODOACTUAL"
                txt_col.HeaderText = "Fecha Inicio Periodo"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 100
                ' Both period date columns are shown as day/month/year, and NullText shows a null
                ' value as an empty cell.
                txt_col.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "FF_PERIODOACTUAL"
                txt_col.HeaderText = "Fecha Fin Periodo"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.Width = 100
                txt_col.NullText = ""
                txt_col.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "MES_NOM"
                txt_col.HeaderText = "MesNom"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 80
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "CVE_PERIODOACTUAL"
                txt_col.HeaderText = "CLAVE_PERIODO"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 80
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "TOTAL_P_MES"
                txt_col.HeaderText = "PeriodosxMes"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 80
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "FIN_PERIODO"
                txt_col.HeaderText = "FinDePeriodo"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 80
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "DIAS_PERIODO"
                txt_col.HeaderText = "DiasxPeriodo"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 80
                .GridColumnStyles.Add(txt_col)

                txt_col = New DataGridTextBoxColumn()
                txt_col.MappingName = "PROCESADO"
                txt_col.HeaderText = "Procesado"
                txt_col.Alignment = HorizontalAlignment.Center
                txt_col.NullText = ""
                txt_col.Width = 80
                .GridColumnStyles.Add(txt_col)

                '''' Formato de solo lectura
                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub btnAplicar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click
        Try
            ' Copies the properties again so that the save uses the current values, even if they
            ' changed after load.
            With mPERIODO
                .tipo_nomina = _tiponomina
                .FechaInicial = _fechainicial
                .FechaFinal = _fechafinal
                .Dias = _dias
            End With

            If mPERIODO.InsertCalendariosNomina() Then
                MessageBox.Show("Calendarios de Nomina Guardados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The button is disabled only when InsertCalendariosNomina returns True, which
                ' blocks a second save. A False result leaves it enabled so the user can try
                ' again.
                btnAplicar.Enabled = False
            End If
        Catch exInst As Exception
            MessageBox.Show("btnAplicar_Click : " & exInst.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Exports whatever dgDatos currently shows, so clicking this before binding finishes
        ' exports an unbound grid.
        ExportaDataGridToExcel(dgDatos)
    End Sub
#End Region


End Class
