' A results window computes a period's payroll contribution settlement on a background thread and
' shows it in a read-only grid. While the work runs, a second thread keeps a progress bar moving,
' and a panel covers the grid. The caller sets the dates, grouping and employer registration
' through the properties before the form loads, but the calculation only receives the two dates.
' Load creates mIMSS and styles the grid, then starts both threads. The calculation thread stores
' its table in dtLIQUIDACION and marshals binding and UI updates back through BeginInvoke. The
' print button builds year and two-month period parameters for a report shown in CR_VISOR.
Namespace ZALBENO.IMSS
Public Class NC540010
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "
    ''' <summary>
    ''' Created in the Load handler, not in the constructor, so it stays Nothing until the form
    ''' loads; CalculaLiquidacion depends on that order.
    ''' </summary>
    Private mIMSS As CLS_IMSS

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Written by the calculation thread before it queues DataBindToDataGrid, then read on the UI
    ''' thread when the grid is bound.
    ''' </summary>
    Private dtLIQUIDACION As System.Data.DataTable
    Private _fecha_inicio As Date
    Private _fecha_final As Date
    Private _anio As Integer
    Private _bimestre As Integer
    Private _Agrupacion As String
    Private _RegistroPatronal As String
    Dim timerDelegate As New System.Threading.TimerCallback(AddressOf TimerProgragessFake)
    Private tmr As System.Threading.Timer
    ''' <summary>
    ''' Runs ThreadTask's endless loop as a foreground thread, so it must be aborted, either by
    ''' CalculaLiquidacion or by the Closing handler.
    ''' </summary>
    Private trdProgress As System.Threading.Thread
    Private trdCalculo As System.Threading.Thread

    ''' <summary>
    ''' Lets the calculation thread hand the grid binding to the UI thread, since controls belong to
    ''' the thread that created them.
    ''' </summary>
    Dim CallDataBindToDataGrid As New System.Windows.Forms.MethodInvoker(AddressOf DataBindToDataGrid)

    ''' <summary>
    ''' Used with BeginInvoke so worker threads can pass a bar value to SetProgressValue on the UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub SetProgressDelegate(ByVal valor As Integer)

    ''' <summary>
    ''' The date properties feed the calculation. Anio and Bimestre are overwritten by the print
    ''' handler from the start date. Agrupacion and RegistroPatronal go to the report parameters
    ''' unchanged.
    ''' </summary>
    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio = Value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return _fecha_final
        End Get
        Set(ByVal Value As Date)
            _fecha_final = Value
        End Set
    End Property

    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property

    Public Property Bimestre() As Integer
        Get
            Return _bimestre
        End Get
        Set(ByVal Value As Integer)
            _bimestre = Value
        End Set
    End Property

    Public Property Agrupacion() As String
        Get
            Return _Agrupacion
        End Get
        Set(ByVal Value As String)
            _Agrupacion = Value
        End Set
    End Property

    Public Property RegistroPatronal() As String
        Get
            Return _RegistroPatronal
        End Get
        Set(ByVal Value As String)
            _RegistroPatronal = Value
        End Set
    End Property

    Private Sub NC540010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Showing the form and pumping messages first paints the window before the styling and
        ' thread start-up run.
        Me.Show()

        Application.DoEvents()

        ' Must come before trdCalculo starts, because CalculaLiquidacion uses mIMSS straight away.
        mIMSS = New CLS_IMSS

        ' Column styles are added before any data is bound, so the grid uses them as soon as
        ' DataSource is set.
        Me.SetTableStyle_()

        trdProgress = New System.Threading.Thread(AddressOf Me.ThreadTask)
        trdProgress.IsBackground = False
        trdProgress.Name = "FakeProgress"
        trdProgress.Start()

        trdCalculo = New System.Threading.Thread(AddressOf Me.CalculaLiquidacion)
        ' As a background thread, the calculation cannot keep the process alive after the form's
        ' foreground threads end.
        trdCalculo.IsBackground = True
        trdCalculo.Name = "CalculoLiquidacion"
        trdCalculo.Start()
    End Sub

    Private Sub NC540010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub NC540010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Aborting trdCalculo raises ThreadAbortException inside CalculaLiquidacion, where the
        ' first Catch absorbs it so no error box appears while closing.
        If Not tmr Is Nothing Then
            tmr.Dispose()
        End If

        If Not trdProgress Is Nothing Then
            trdProgress.Abort()
        End If

        If Not trdCalculo Is Nothing Then
            trdCalculo.Abort()
        End If
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Moves the current cell back to column 0 and selects the whole row, so clicks anywhere
        ' behave as row selection.
        Dim myCurrentCell As DataGridCell

        myCurrentCell.RowNumber = dgDatos.CurrentRowIndex
        myCurrentCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCurrentCell
        dgDatos.Select(myCurrentCell.RowNumber)
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Adds 1 each second and wraps back when past Maximum. With Maximum 100 and value 100,
    ''' newValue is 101, which becomes 70, so the bar cycles between 70 and 100. It reflects no real
    ''' progress and stops only when aborted.
    ''' </summary>
    Private Sub ThreadTask()
        Dim intIncrement As Integer = 1
        Dim randomItem As Random = New System.Random()
        Dim intIndex As Integer
        Dim newValue As Integer

        While 1
            intIndex = intIncrement
            newValue = proBar.Value + intIndex
            If newValue > proBar.Maximum Then
                newValue = proBar.Maximum - 30
            End If

            ' BeginInvoke queues the update on the UI thread and returns at once, so the loop does
            ' not wait for the repaint.
            Me.BeginInvoke(New SetProgressDelegate(AddressOf SetProgressValue), newValue)
            Application.DoEvents()
            Threading.Thread.Sleep(1000)
        End While
    End Sub

    Private Sub SetProgressValue(ByVal valor As Integer)
        proBar.Value = valor
    End Sub

    Private Sub TimerProgragessFake(ByVal State As Object)
        If proBar.Value < proBar.Maximum Then
            proBar.Value += 1
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Runs on trdCalculo. After the table arrives, it queues the binding, stops the looping thread
    ''' and fills the bar. It then waits 300 ms so the full bar is visible before the covering panel
    ''' is sent behind the grid.
    ''' </summary>
    Private Sub CalculaLiquidacion()
        Try
            With mIMSS
                .FechaInicial = _fecha_inicio
                .FechaFinal = _fecha_final
            End With

            dtLIQUIDACION = mIMSS.CalculoTrabajadoresAcreditados
            ' Stops the grid from offering a blank new row, since the results are only for
            ' display.
            dtLIQUIDACION.DefaultView.AllowNew = False

            Me.BeginInvoke(CallDataBindToDataGrid)

            ' Aborting before queuing the full value stops the looping thread from pushing the bar
            ' back down afterwards.
            trdProgress.Abort()
            Me.BeginInvoke(New SetProgressDelegate(AddressOf SetProgressValue), proBar.Maximum)
            Application.DoEvents()
            Threading.Thread.Sleep(300)
            Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf pnlTimer.SendToBack))
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
            ' On a calculation failure, the progress thread still stops and the panel is sent
            ' back, so the form is not left showing the busy state. The message names the failing
            ' call.
            trdProgress.Abort()
            Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf pnlTimer.SendToBack))
            MessageBox.Show("CalculoTrabajadoresAcreditados : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through CallDataBindToDataGrid. An empty result is bound but leaves no
    ''' row selected.
    ''' </summary>
    Public Sub DataBindToDataGrid()
        dgDatos.DataSource = dtLIQUIDACION

        If dtLIQUIDACION.DefaultView.Count > 0 Then
            dgDatos.Select(0)
        End If
    End Sub

    Private Sub SetTableStyle_()
        'Declare varaibles
        Dim boolColStyle As New DataGridTextBoxColumn
        Try
            'Estilo de tabla DataGrid

            Dim tsCatalogo As DataGridTableStyle
            ' Relies on a table style already present at index 0. If none exists, the error is
            ' caught below and shown with the method's name.
            tsCatalogo = dgDatos.TableStyles(0)

            'Define cada columna del table style
            'Columna Clave
            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                ' Each MappingName must match a column name of the table from
                ' CalculoTrabajadoresAcreditados; a style with no matching column shows nothing.
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 50
                .NullText = ""
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "nombre_completo"
                .HeaderText = "Nombre"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 304
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "afiliacion"
                .HeaderText = "Afiliación"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
                .Width = 90
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "fecha_movimiento"
                .HeaderText = "Fecha"
                .Alignment = HorizontalAlignment.Center
                .Width = 70
                .NullText = ""
                ' The format applies when the column holds date values, giving day/month/year
                ' display.
                .Format = "dd/MM/yyyy"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "dias_vigente"
                .HeaderText = "Dias"
                .Alignment = HorizontalAlignment.Right
                ' The numeric columns show "0" instead of blank for null values, so gaps read as
                ' zero amounts.
                .NullText = "0"
                .Width = 40
                .Format = "#0"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "salario_integrado"
                .HeaderText = "SDI"
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 50
                .Format = "#0.00"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "dias_incapacidad"
                .HeaderText = "Inc."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 40
                .Format = "#0"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "dias_ausentismo"
                .HeaderText = "Aus."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 40
                .Format = "#0"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "retiro_Patron"
                .HeaderText = "Ret.Pat."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 50
                .Format = "#0.00"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "cesentia_VejezPatron"
                .HeaderText = "CyV Pat."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 50
                .Format = "#0.00"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "cesentia_VejezObrero"
                .HeaderText = "CyV Obr."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 50
                .Format = "#0.00"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            boolColStyle = New DataGridTextBoxColumn
            With boolColStyle
                .MappingName = "aportacion_InfonavitPatron"
                .HeaderText = "A.Info. Pat."
                .Alignment = HorizontalAlignment.Right
                .NullText = "0"
                .Width = 50
                .Format = "#0.00"
            End With
            tsCatalogo.GridColumnStyles.Add(boolColStyle)

            ' Makes the whole grid read-only and hides row headers, matching the row-selection
            ' handler above.
            tsCatalogo.ReadOnly = True
            tsCatalogo.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Try
            Cursor.Current = Cursors.WaitCursor

            ' The year and period come only from the start date; the end date plays no part in the
            ' report parameters.
            _anio = _fecha_inicio.Year

            ' Months pair into six periods. For example, a start date in April (month 4) gives
            ' bimestre 2, and November (month 11) gives 6.
            If _fecha_inicio.Month = 1 Or _fecha_inicio.Month = 2 Then
                _bimestre = 1
            End If

            If _fecha_inicio.Month = 3 Or _fecha_inicio.Month = 4 Then
                _bimestre = 2
            End If

            If _fecha_inicio.Month = 5 Or _fecha_inicio.Month = 6 Then
                _bimestre = 3
            End If

            If _fecha_inicio.Month = 7 Or _fecha_inicio.Month = 8 Then
                _bimestre = 4
            End If

            If _fecha_inicio.Month = 9 Or _fecha_inicio.Month = 10 Then
                _bimestre = 5
            End If

            If _fecha_inicio.Month = 11 Or _fecha_inicio.Month = 12 Then
                _bimestre = 6
            End If

            ' Each parameter name set below must exist in RPT_LIQUIDABIM, or SetParameterValue
            ' throws and the catch shows the error.
            Dim rptReporte As New RPT_LIQUIDABIM

            rptReporte.SetParameterValue("@fecha_inicial", _fecha_inicio)
            rptReporte.SetParameterValue("@anio", _anio)
            rptReporte.SetParameterValue("@bimestre", _bimestre)
            rptReporte.SetParameterValue("@CampoAgrupacion", _Agrupacion)
            rptReporte.SetParameterValue("@regpat", _RegistroPatronal)

            ' The cursor is reset before the modal viewer opens, and Finally resets it again if
            ' any earlier step throws.
            Cursor.Current = Cursors.Default
            Dim f As New CR_VISOR

            ' ReporteLogon is called on the report before it becomes the viewer's source and the
            ' dialog is shown.
            Call f.ReporteLogon(rptReporte)
            f.crvVisor.ReportSource = rptReporte
            f.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("ReporteLiquidacionBimestral : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
    End Sub

End Class
End Namespace
