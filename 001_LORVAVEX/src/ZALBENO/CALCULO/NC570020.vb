' Previews and then applies a desacumulación for one kind of run ("Nomina", "Aguinaldo" or
' "Finiquitos"), chosen through string properties. On load the form builds grid columns for that
' kind and starts two threads: a foreground thread that nudges a progress bar once a second, and a
' background thread that asks CLS_CALCULO for the rows involved. The worker stores the result in a
' DataTable field, posts the grid binding to the UI thread, stops the progress thread and fills
' the bar. The desacumulación itself runs only from the button. It first asks for confirmation and
' backs up the accumulated totals, then calls the CLS_CALCULO method that matches the kind and the
' General/Individual scope.
Namespace ZALBENO.CALCULO
''' <summary>
''' Every property must be set before the form is shown, because the Load handler and the worker
''' thread read the backing fields at once and nothing rereads them later.
''' </summary>
Public Class NC570020
    Inherits System.Windows.Forms.Form

#Region "Propiedades del los parámetros a utilizar"

    ''' <summary>
    ''' Filled on the calculation thread and read on the UI thread by DataBindToDataGrid. The
    ''' binding is posted only after this assignment, so the UI sees the finished table; the field
    ''' stays Nothing when no query branch matched.
    ''' </summary>
    Dim dtDesacumulaNomina As DataTable
    Dim dtDesacumulaFiniquitos As DataTable
    ''' <summary>
    ''' Matched against the exact strings "Nomina", "Aguinaldo" and "Finiquitos". Any other value
    ''' leaves the grid without added columns and skips every query, and a confirmed button click
    ''' then runs only the backup.
    ''' </summary>
    Private _Tipo_desacumule As String
    Public Property Tipo_desacumule() As String
        Get
            Return _Tipo_desacumule
        End Get
        Set(ByVal value As String)
            _Tipo_desacumule = value
        End Set
    End Property
    ''' <summary>
    ''' Des_Mensual, Des_Bimestral and Des_Anual are passed unchanged to the CLS_CALCULO
    ''' desacumulación calls; this form never reads them itself.
    ''' </summary>
    Private _Des_Mensual As String
    Public Property Des_Mensual() As String
        Get
            Return _Des_Mensual
        End Get
        Set(ByVal value As String)
            _Des_Mensual = value
        End Set
    End Property
    Private _Des_Bimestral As String
    Public Property Des_Bimestral() As String
        Get
            Return _Des_Bimestral
        End Get
        Set(ByVal value As String)
            _Des_Bimestral = value
        End Set
    End Property
    Private _Des_Anual As String
    Public Property Des_Anual() As String
        Get
            Return _Des_Anual
        End Get
        Set(ByVal value As String)
            _Des_Anual = value
        End Set
    End Property
    ''' <summary>
    ''' With Anio, selects the nómina and aguinaldo rows, and is always the scope of the
    ''' accumulated-totals backup; the finiquitos query uses Clave and FechaAplicacion instead.
    ''' </summary>
    Private _Periodo As String
    Public Property Periodo() As String
        Get
            Return _Periodo
        End Get
        Set(ByVal value As String)
            _Periodo = value
        End Set
    End Property
    Private _Anio As Integer
    Public Property Anio() As Integer
        Get
            Return _Anio
        End Get
        Set(ByVal value As Integer)
            _Anio = value
        End Set
    End Property
    ''' <summary>
    ''' Used when Tipo_Nomina is "Individual" or the kind is "Finiquitos", to narrow the query and
    ''' the desacumulación to one key.
    ''' </summary>
    Private _Clave As String
    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property
    ''' <summary>
    ''' Compared against "General" and "Individual". The finiquitos preview query ignores it, but
    ''' the finiquitos desacumulación runs only when it is "Individual".
    ''' </summary>
    Private _Tipo_Nomina As String
    Public Property Tipo_Nomina() As String
        Get
            Return _Tipo_Nomina
        End Get
        Set(ByVal value As String)
            _Tipo_Nomina = value
        End Set
    End Property
    Private _FechaAplicacion As DateTime
    Public Property FechaAplicacion() As DateTime
        Get
            Return _FechaAplicacion
        End Get
        Set(ByVal value As DateTime)
            _FechaAplicacion = value
        End Set
    End Property
#End Region

#Region "Procedimientos de la Forma"

    Private timerDelegate As Threading.TimerCallback = New Threading.TimerCallback(AddressOf TimerProgragessFake)
    Dim tmr As System.Threading.Timer
    ''' <summary>
    ''' The progress thread is foreground, so without the Abort in DesacumulaPagos or in Closing its
    ''' endless loop would keep the process alive.
    ''' </summary>
    Dim trdProgress As Threading.Thread
    Dim trdCalculo As Threading.Thread
    ''' <summary>
    ''' Cached delegate so the worker can post the grid binding to the UI thread with BeginInvoke.
    ''' </summary>
    Private CallDataBindToDataGrid As New MethodInvoker(AddressOf DataBindToDataGrid)

    Private Sub NC570020_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Showing and pumping messages first paints the form before the threads start, so the user
        ' sees the empty grid and progress bar while the query runs.
        Me.Show()
        System.Windows.Forms.Application.DoEvents()

        ' The column layout is added before any binding and matches the column names of the table
        ' the worker will load for the same kind.
        If _Tipo_desacumule = "Nomina" Or _Tipo_desacumule = "Aguinaldo" Then
            Me.SetTableStyle_()
        End If

        If _Tipo_desacumule = "Finiquitos" Then
            Me.SetTableStyleF_()
        End If

        ' Ticking thread; it loops forever and ends only through Abort, either in DesacumulaPagos
        ' or in Closing.
        trdProgress = New Threading.Thread(AddressOf ThreadTask)
        trdProgress.IsBackground = False
        trdProgress.Name = "FakeProgress"
        trdProgress.Start()

        ' Background thread, so an unfinished query does not keep the process alive after the form
        ' closes.
        trdCalculo = New Threading.Thread(AddressOf DesacumulaPagos)
        trdCalculo.IsBackground = True
        trdCalculo.Name = "DesacumulaPagos"
        trdCalculo.Start()

    End Sub

    Private Sub NC570020_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Abort on a thread that has already ended has no effect, so the handler works whether or
        ' not the work finished.
        If tmr IsNot Nothing Then tmr.Dispose()
        If trdProgress IsNot Nothing Then trdProgress.Abort()
        If trdCalculo IsNot Nothing Then trdCalculo.Abort()
    End Sub

#End Region

#Region "Metodos privados "

    Private Sub SetTableStyle_()
        Dim tb As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try
            ' Requires the grid to already hold a first table style; without one the indexer
            ' throws and the catch only shows the message.
            With Me.dgDatos.TableStyles(0)
                tb = New DataGridTextBoxColumn()
                ' MappingName must equal a column name in the table returned by CLS_CALCULO for
                ' this column to bind.
                tb.MappingName = "CLAVE_TRABAJADOR"
                tb.HeaderText = "Clave Trabajador"
                tb.Alignment = HorizontalAlignment.Center
                tb.Width = 120
                tb.NullText = ""
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "CLAVE_PERIODO"
                tb.HeaderText = "Periodo"
                tb.Alignment = HorizontalAlignment.Center
                tb.NullText = ""
                tb.Width = 100
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "CLAVE_CONCEPTO"
                tb.HeaderText = "Clave Concepto"
                tb.Alignment = HorizontalAlignment.Center
                tb.NullText = ""
                tb.Width = 110
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "Anio"
                tb.HeaderText = "Año"
                tb.Alignment = HorizontalAlignment.Center
                tb.Width = 60
                tb.NullText = ""
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "Total"
                tb.HeaderText = "Total  "
                tb.Alignment = HorizontalAlignment.Right
                tb.NullText = "0"
                tb.Width = 80
                ' "#0.00" always shows two decimals and at least one integer digit: 1234.5 shows
                ' as 1234.50 and 0.456 as 0.46.
                tb.Format = "#0.00"
                .GridColumnStyles.Add(tb)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleF_()
        Dim tb As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            ' Same first-style requirement as SetTableStyle_, here with the finiquitos columns ID,
            ' fecha_aplicacion and id_finiquito.
            With Me.dgDatos.TableStyles(0)
                tb = New DataGridTextBoxColumn()
                tb.MappingName = "ID"
                tb.HeaderText = "ID"
                tb.Alignment = HorizontalAlignment.Center
                tb.NullText = "0"
                tb.Width = 100
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "CLAVE_TRABAJADOR"
                tb.HeaderText = "Clave"
                tb.Alignment = HorizontalAlignment.Center
                tb.Width = 120
                tb.NullText = ""
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "CLAVE_CONCEPTO"
                tb.HeaderText = "Clave_Concepto"
                tb.Alignment = HorizontalAlignment.Center
                tb.NullText = ""
                tb.Width = 50
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "fecha_aplicacion"
                tb.HeaderText = "Fecha_Aplicación"
                tb.Alignment = HorizontalAlignment.Center
                tb.Width = 100
                tb.NullText = ""
                ' Shows only day, month and year, dropping any time part of the value.
                tb.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "id_finiquito"
                tb.HeaderText = "ID_Finiquito"
                tb.Alignment = HorizontalAlignment.Center
                tb.NullText = "0"
                tb.Width = 100
                ' Format "0" rounds to a whole number, so 12.0 shows as 12.
                tb.Format = "0"
                .GridColumnStyles.Add(tb)

                tb = New DataGridTextBoxColumn()
                tb.MappingName = "Total"
                tb.HeaderText = "Total  "
                tb.Alignment = HorizontalAlignment.Right
                tb.NullText = "0"
                tb.Width = 100
                tb.Format = "#0.00"
                .GridColumnStyles.Add(tb)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleF_ : " & ex.Message)
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgDatos.CurrentCellChanged
        ' Keeps the current cell in column 0 of the row the user moved to and highlights that
        ' whole row, so the read-only grid acts as a row picker.
        Dim cell As DataGridCell = New DataGridCell
        cell.RowNumber = dgDatos.CurrentRowIndex
        cell.ColumnNumber = 0
        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)
    End Sub

    Private Sub ThreadTask()
        Dim LoopIncr As Integer

        Dim Randomize As System.Random = New Random

        ' Each pass blocks on Invoke until the UI thread has advanced the bar by one, then sleeps
        ' a second. There is no exit condition, so Abort is the only way out.
        Do
            LoopIncr = 1
            Me.Invoke(New Action(Of Integer)(AddressOf AvanzaProgreso), LoopIncr)

            Application.DoEvents()

            Threading.Thread.Sleep(1000)
        Loop

    End Sub

    Private Sub AvanzaProgreso(ByVal LoopIncr As Integer)
        Dim newValue As Integer = proBar.Value + LoopIncr

        ' Wraps back below the top instead of stopping there: with Maximum 100 and Value 100, 101
        ' becomes 70, so the bar keeps moving while the query runs. ProgressBar.Value throws
        ' outside Minimum..Maximum, so this relies on Maximum - 30 not falling below Minimum.
        If newValue > proBar.Maximum Then
            newValue = proBar.Maximum - 30
        End If

        proBar.Value = newValue
    End Sub

    Private Sub LlenaProgreso()
        ' Called only after the ticking thread has been joined, so no later tick can lower the
        ' value again.
        proBar.Value = proBar.Maximum
    End Sub

    Private Sub TimerProgragessFake(ByVal State As Object)
        ' Increments by one until Maximum and then stops, unlike AvanzaProgreso, which wraps.
        If proBar.Value < proBar.Maximum Then
            proBar.Value += 1
            Application.DoEvents()
        End If
    End Sub

    Private Sub DesacumulaPagos()
        Try
            ' Nómina and aguinaldo share the same query methods; the General/Individual scope
            ' picks between the period-wide query and the one narrowed by Clave.
            If (_Tipo_desacumule = "Nomina" Or _Tipo_desacumule = "Aguinaldo") And _Tipo_Nomina = "General" Then
                dtDesacumulaNomina = CLS_CALCULO.CalculaDesacumNominaGral(_Periodo, _Anio)
                ' AllowNew = False on the default view keeps the grid from offering a blank new
                ' row.
                dtDesacumulaNomina.DefaultView.AllowNew = False
            End If
            If (_Tipo_desacumule = "Nomina" Or _Tipo_desacumule = "Aguinaldo") And _Tipo_Nomina = "Individual" Then
                dtDesacumulaNomina = CLS_CALCULO.CalculaDesacumNominaIndividual(_Periodo, _Anio, _Clave)
                dtDesacumulaNomina.DefaultView.AllowNew = False
            End If
            ' The finiquitos query does not look at Tipo_Nomina.
            If _Tipo_desacumule = "Finiquitos" Then
                dtDesacumulaFiniquitos = CLS_CALCULO.CalculaDesacumFiniquitos(_Clave, _FechaAplicacion)
                dtDesacumulaFiniquitos.DefaultView.AllowNew = False
            End If

            ' Rellenar DataGrid
            Me.BeginInvoke(CallDataBindToDataGrid)
            ' The binding was only posted, so it may run after the steps below. Abort then Join
            ' waits until the ticking thread has ended, so its blocking Invoke calls are finished
            ' before the bar is filled.
            trdProgress.Abort()
            trdProgress.Join()
            Me.Invoke(New MethodInvoker(AddressOf LlenaProgreso))
            Application.DoEvents()
            ' Gives the user a moment to see the full bar before pnlTimer is moved behind the
            ' other controls.
            Threading.Thread.Sleep(300)
            Me.Invoke(New MethodInvoker(AddressOf pnlTimer.SendToBack))

        Catch ex As Exception
            ' A failure in the query lands here and skips the Abort above, so the ticking thread
            ' keeps running until Closing aborts it.
            MessageBox.Show("DesacumulaPagos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through BeginInvoke from DesacumulaPagos. It rereads the kind string
    ''' to pick which table to bind and selects the first row only when the view has rows.
    ''' </summary>
    Public Sub DataBindToDataGrid()
        If _Tipo_desacumule = "Nomina" Or _Tipo_desacumule = "Aguinaldo" Then
            dgDatos.DataSource = dtDesacumulaNomina
            If dtDesacumulaNomina.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If
        End If
        If _Tipo_desacumule = "Finiquitos" Then
            dgDatos.DataSource = dtDesacumulaFiniquitos
            If dtDesacumulaFiniquitos.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If
        End If
    End Sub

#End Region

#Region "Botones"

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub btnDesacumular_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDesacumular.Click
        Try
            ' DesacumulaNomina_ catches its own exceptions, so this catch sees only what escapes
            ' the call itself.
            Me.DesacumulaNomina_()
        Catch ex As Exception
            MessageBox.Show("btnDesacumular_Click : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Proceso de Desacumulación de Nómina"
    Private Sub DesacumulaNomina_()
        Try
            ' Nothing happens, not even the backup, unless the user answers Yes.
            If MessageBox.Show("Desea realizar la Desacumulación de " & _Tipo_desacumule & "?", "Seleccione una opción", _
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Disabled before the work and never re-enabled in this form, so the
                ' desacumulación can be started only once per form instance.
                btnDesacumular.Enabled = False

                ' The backup runs first for every confirmed kind, so an exception here reaches the
                ' catch before any desacumulación starts.
                CLS_CALCULO.RespaldaAcumulados(_Periodo, _Anio)
                MessageBox.Show("Respaldo de Acumulados efectuado con éxito.", "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                'Desacumular Nómina General
                If _Tipo_desacumule = "Nomina" And _Tipo_Nomina = "General" Then
                    ' Nómina and aguinaldo go through the same CLS_CALCULO methods and differ only
                    ' in the first argument.
                    CLS_CALCULO.DesacumulaTotalesNomina(_Tipo_desacumule, _Des_Mensual, _Des_Bimestral, _Des_Anual, _Periodo, _Anio)
                    MessageBox.Show("Desacumulación de Nómina General efectuada con éxito.", "Presione el botón para continuar", _
                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

                'Desacumular Nómina Individual
                If _Tipo_desacumule = "Nomina" And _Tipo_Nomina = "Individual" Then
                    CLS_CALCULO.DesacumulaTotalesNominaIndiv(_Tipo_desacumule, _Des_Mensual, _Des_Bimestral, _Des_Anual, _Periodo, _Anio, _Clave)
                    MessageBox.Show("Desacumulación de Nómina Individual efectuada con éxito.", "Presione el botón para continuar", _
                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

                'Desacumular Aguinaldo General
                If _Tipo_desacumule = "Aguinaldo" And _Tipo_Nomina = "General" Then
                    CLS_CALCULO.DesacumulaTotalesNomina(_Tipo_desacumule, _Des_Mensual, _Des_Bimestral, _Des_Anual, _Periodo, _Anio)
                    MessageBox.Show("Desacumulación de Aguinaldo General efectuada con éxito.", "Presione el botón para continuar", _
                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

                'Desacumular Aguinaldo Individual
                If _Tipo_desacumule = "Aguinaldo" And _Tipo_Nomina = "Individual" Then
                    CLS_CALCULO.DesacumulaTotalesNominaIndiv(_Tipo_desacumule, _Des_Mensual, _Des_Bimestral, _Des_Anual, _Periodo, _Anio, _Clave)
                    MessageBox.Show("Desacumulación de Aguinaldo Individual efectuada con éxito.", "Presione el botón para continuar", _
                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

                'Desacumular Finiquitos
                If _Tipo_desacumule = "Finiquitos" And _Tipo_Nomina = "Individual" Then
                    ' Finiquitos are processed only with Tipo_Nomina "Individual" and pass Clave
                    ' and FechaAplicacion instead of the year; with "General" only the backup
                    ' above runs.
                    CLS_CALCULO.DesacumulaTotalesFiniquitos(_Tipo_desacumule, _Des_Mensual, _Des_Bimestral, _Des_Anual, _Periodo, _Clave, _FechaAplicacion)
                    MessageBox.Show("Desacumulación de Finiquitos efectuada con éxito.", "Presione el botón para continuar", _
                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("DesacumulaNomina_ : " & ex.Message)
        End Try
    End Sub


#End Region


End Class
End Namespace
