' Runs a salary increase calculation through CLS_IMSS on a worker thread, shows the result in a
' read-only grid, and lets the user apply it once validation reports no errors. The caller sets
' the company key, the two cadena values, percentage, amount and application date through the
' properties before the form loads. Load starts two threads. One nudges a progress bar once a
' second. The other computes, binds the grid, fills and hides the progress display, and then reads
' the validation table to either show the error label or enable Afectar. Afectar confirms with the
' user and calls AfectaAumentoSueldos on the same mIMSS instance that ran the calculation.
Namespace ZALBENO.IMSS
Public Class NC510011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in Load, configured and used by the calculation thread, then used again on the UI
    ''' thread when the increases are applied.
    ''' </summary>
    Private mIMSS As CLS_IMSS
    ''' <summary>
    ''' Written on the calculation thread and read on the UI thread by DataBindToDataGrid, which is
    ''' posted with BeginInvoke only after the assignment.
    ''' </summary>
    Private dtAUMENTOS As DataTable
    ''' <summary>
    ''' Result of ValidaErroresIncrementos; only the ERROR value of its first row is inspected.
    ''' </summary>
    Private dtERROR As DataTable
    Private mVARIABILIDAD As CLS_IMSS
    ''' <summary>
    ''' Backing fields copied into mIMSS at the start of CalculaAumentos, so they must be set before
    ''' the form is shown.
    ''' </summary>
    Private _cadena As String
    Private _Succadena As String
    Private _CveEmpresa As String
    Private _Porcentaje As Double
    Private _Monto As Double
    Private _fecha_aplica As DateTime

#Region "Barra de Progreso"

    Private timerDelegate As New System.Threading.TimerCallback(AddressOf TimerProgragessFake)
    Private tmr As System.Threading.Timer
    Private trdProgress As System.Threading.Thread
    Private trdCalculo As System.Threading.Thread
    ''' <summary>
    ''' Cached delegate that CalculaAumentos posts to the UI thread, so the grid is never bound from
    ''' the worker thread.
    ''' </summary>
    Private CallDataBindToDataGrid As New System.Windows.Forms.MethodInvoker(AddressOf DataBindToDataGrid)

    ''' <summary>
    ''' Company key passed to CLS_IMSS.CveEmpresa; like the other properties here, it is read only
    ''' once, when the calculation thread starts.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property cadena() As String
        Get
            Return _cadena
        End Get
        Set(ByVal Value As String)
            _cadena = Value
        End Set
    End Property
    Public Property Succadena() As String
        Get
            Return _Succadena
        End Get
        Set(ByVal Value As String)
            _Succadena = Value
        End Set
    End Property
    Public Property Porcentaje() As Double
        Get
            Return _Porcentaje
        End Get
        Set(ByVal Value As Double)
            _Porcentaje = Value
        End Set
    End Property
    Public Property Monto() As Double
        Get
            Return _Monto
        End Get
        Set(ByVal Value As Double)
            _Monto = Value
        End Set
    End Property
    Public Property FechaAplicacion() As DateTime
        Get
            Return _fecha_aplica
        End Get
        Set(ByVal Value As DateTime)
            _fecha_aplica = Value
        End Set
    End Property

    ''' <summary>
    ''' Show and DoEvents paint the form before work begins. The column styles are installed before
    ''' any data can be bound, and both threads start only after mIMSS exists.
    ''' </summary>
    Private Sub NC510011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Afectar stays disabled until the calculation and its validation finish without errors.
        btnAfectar.Enabled = False

        Me.Show()
        Application.DoEvents()
        Label1.Visible = False
        mIMSS = New CLS_IMSS
        SetTableStyle_()

        trdProgress = New System.Threading.Thread(AddressOf Me.ThreadTask)
        ' As a foreground thread it keeps the process alive while it loops. It ends only when
        ' CalculaAumentos or the Closing handler aborts it.
        trdProgress.IsBackground = False
        trdProgress.Name = "FakeProgress"
        trdProgress.Start()

        trdCalculo = New System.Threading.Thread(AddressOf Me.CalculaAumentos)
        ' A background thread, so the calculation does not by itself keep the application running
        ' after the UI is gone.
        trdCalculo.IsBackground = True
        trdCalculo.Name = "CalculaAumentos"
        trdCalculo.Start()

    End Sub

    Private Sub NC510011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    ''' <summary>
    ''' Disposes the timer only if one was created and aborts both threads. The calculation thread
    ''' swallows the resulting ThreadAbortException, so closing mid-calculation shows no message.
    ''' </summary>
    Private Sub NC510011_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If tmr IsNot Nothing Then tmr.Dispose()
        If trdProgress IsNot Nothing Then trdProgress.Abort()
        If trdCalculo IsNot Nothing Then trdCalculo.Abort()

    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 of the chosen row and highlights the whole row. For
    ''' example, clicking row 3, column 5 leaves row 3 selected with the cursor in its first column.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim dc As DataGridCell
        dc.RowNumber = dgDatos.CurrentRowIndex
        dc.ColumnNumber = 0
        dgDatos.CurrentCell = dc
        dgDatos.Select(dc.RowNumber)

    End Sub

    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click

        Try
            ' AfectaAumentos_ reports its own exceptions, so this handler only sees failures
            ' outside that method's Try block.
            AfectaAumentos_()
        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        ' Exports what the grid currently shows. Before the calculation binds data, that is an
        ' empty grid.
        LORVAVEX.ZALBENO.MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Endless loop that marshals AvanzaProgreso to the UI thread once a second. Invoke blocks
    ''' until the UI thread has run it, and the loop stops only through Thread.Abort.
    ''' </summary>
    Private Sub ThreadTask()

        Dim rNumber As System.Random = New Random()

        Do

            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf AvanzaProgreso))

            Application.DoEvents()
            System.Threading.Thread.Sleep(1000)

        Loop

    End Sub

    ''' <summary>
    ''' Timer callback that raises the bar by one step and stops at Maximum without wrapping.
    ''' </summary>
    Private Sub TimerProgragessFake(ByVal State As Object)

        If proBar.Value < proBar.Maximum Then
            proBar.Value += 1
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Runs on trdCalculo. It configures mIMSS, computes the increases, then updates the UI
    ''' strictly through Invoke and BeginInvoke before deciding on Afectar.
    ''' </summary>
    Private Sub CalculaAumentos()

        Try

            Dim errores As Integer

            With mIMSS

                .Cadena = _cadena
                .SucCadena = _Succadena
                .Porcentaje = _Porcentaje
                .Monto = _Monto
                .FechaAplicacion = _fecha_aplica
                .CveEmpresa = _CveEmpresa

            End With
            ' A Nothing result makes the next line throw, which lands in the generic handler and
            ' is shown as a message.
            dtAUMENTOS = mIMSS.CalculaAumentoSueldos

            ' Stops the bound grid from offering a blank new row.
            dtAUMENTOS.DefaultView.AllowNew = False
            Me.BeginInvoke(Me.CallDataBindToDataGrid)

            ' The progress thread is stopped before the bar is filled, so a late AvanzaProgreso
            ' cannot pull the value back down.
            trdProgress.Abort()
            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf LlenaBarra))
            Application.DoEvents()

            ' Leaves the full bar on screen briefly before the panel is moved behind the other
            ' controls.
            System.Threading.Thread.Sleep(300)
            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf OcultaPanel))

            dtERROR = mIMSS.ValidaErroresIncrementos

            ' A missing or empty validation table enables Afectar. Only a positive ERROR
            ' value in the first row keeps it disabled and shows the error label.
            If dtERROR IsNot Nothing AndAlso dtERROR.Rows.Count > 0 Then

                ' CInt throws on a DBNull or non-numeric ERROR value, which the generic handler
                ' reports. errores keeps its default of 0 when the table is Nothing or empty.
                errores = CInt(dtERROR.Rows(0).Item("ERROR"))

            End If

            ' For example, an ERROR of 3 shows Label1 and keeps Afectar disabled, while 0 or a
            ' negative value enables it.
            If errores > 0 Then
                Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf MuestraErrores))
            Else
                Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf HabilitaAfectar))
            End If

        Catch ex As System.Threading.ThreadAbortException
            ' Closing the form ends the calculation; nothing to report.
        Catch ex As Exception
            ' On failure the progress thread is stopped and the panel is hidden without waiting,
            ' so the grid area is left as it is and Afectar remains disabled.
            trdProgress.Abort()
            Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf OcultaPanel))
            MessageBox.Show("CalculaAumentos : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Steps the bar by one, and past the top it drops back 30. With Maximum 100 and Value 100, the
    ''' next value is 70, so the bar keeps cycling for as long as the calculation runs.
    ''' </summary>
    Private Sub AvanzaProgreso()
        Dim ProgresoSuperior As Integer = proBar.Value + 1
        If ProgresoSuperior > proBar.Maximum Then ProgresoSuperior = proBar.Maximum - 30
        proBar.Value = ProgresoSuperior
    End Sub

    Private Sub LlenaBarra()
        proBar.Value = proBar.Maximum
    End Sub

    ''' <summary>
    ''' SendToBack moves pnlTimer to the back of the z-order, so the controls it overlapped show in
    ''' front of it.
    ''' </summary>
    Private Sub OcultaPanel()
        pnlTimer.SendToBack()
    End Sub

    Private Sub MuestraErrores()
        Label1.Visible = True
        btnAfectar.Enabled = False
    End Sub

    Private Sub HabilitaAfectar()
        btnAfectar.Enabled = True
    End Sub

    ''' <summary>
    ''' Leaves the grid unbound when the table is Nothing or has no rows. Otherwise it binds and
    ''' selects the first visible row.
    ''' </summary>
    Public Sub DataBindToDataGrid()

        If dtAUMENTOS IsNot Nothing AndAlso dtAUMENTOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtAUMENTOS
            If dtAUMENTOS.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends column styles to the first table style already present on dgDatos; if there is none,
    ''' the exception is caught and shown. Each MappingName must match a column name in the
    ''' calculated table for its values to appear.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim tColumn As New DataGridTextBoxColumn

        Try

            Dim grdTableStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "CLAVE_TRABAJADOR"
            tColumn.HeaderText = "Clave"
            tColumn.Alignment = HorizontalAlignment.Left
            tColumn.Width = 50
            tColumn.NullText = ""
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "nombre_completo"
            tColumn.HeaderText = "Nombre"
            tColumn.Alignment = HorizontalAlignment.Left
            tColumn.NullText = ""
            tColumn.Width = 300
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "afiliacion"
            tColumn.HeaderText = "Afiliación"
            tColumn.Alignment = HorizontalAlignment.Left
            tColumn.NullText = ""
            tColumn.Width = 80
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "fecha_ingreso"
            tColumn.HeaderText = "Fecha Ingreso"
            tColumn.Alignment = HorizontalAlignment.Center
            tColumn.Width = 100
            tColumn.NullText = ""
            ' Displays only the date part, as day/month/year.
            tColumn.Format = "dd/MM/yyyy"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            ' The factor_integracion column appears under the header Tipo Trabajador.
            tColumn.MappingName = "factor_integracion"
            tColumn.HeaderText = "Tipo Trabajador"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = ""
            tColumn.Width = 100
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Antiguedad"
            tColumn.HeaderText = "Antiguedad"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = ""
            tColumn.Width = 100
            tColumn.Format = "#0"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "factor"
            tColumn.HeaderText = "Factor"
            tColumn.Alignment = HorizontalAlignment.Right
            ' Numeric columns show 0 for null values, while text columns such as Clave or Zona
            ' show an empty cell.
            tColumn.NullText = "0"
            tColumn.Width = 70
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "salario_diario"
            tColumn.HeaderText = "Salario Diario"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 100
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "salario_variable"
            tColumn.HeaderText = "Salario Variable"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 100
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "salario_integrado"
            tColumn.HeaderText = "Salario Integrado"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 120
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "salario_diario_infonavit"
            tColumn.HeaderText = "Salario Diario Infonavit"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 100
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Porcentaje"
            tColumn.HeaderText = "Porcentaje"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 80
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Importe"
            tColumn.HeaderText = "Importe"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 60
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Incremento"
            tColumn.HeaderText = "Incremento"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 80
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Nuevo_Salario_Diario"
            tColumn.HeaderText = "Nuevo Salario Diario"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 150
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Salario_Diario_Destopado"
            tColumn.HeaderText = "Salario Diario Destopado"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 160
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Nuevo_Salario_Integrado"
            tColumn.HeaderText = "Nuevo Salario Integrado"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 140
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Salario_Integrado_Infonavit"
            tColumn.HeaderText = "Salario Integrado Infonavit"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = "0"
            tColumn.Width = 180
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Zona"
            tColumn.HeaderText = "Zona"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = ""
            tColumn.Width = 60
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "Topado"
            tColumn.HeaderText = "Topado"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = ""
            tColumn.Width = 120
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            tColumn.MappingName = "variable"
            tColumn.HeaderText = "Variable Fija"
            tColumn.Alignment = HorizontalAlignment.Right
            tColumn.NullText = ""
            tColumn.Width = 120
            tColumn.Format = "#0.00"
            grdTableStyle.GridColumnStyles.Add(tColumn)

            tColumn = New DataGridTextBoxColumn
            ' Shows each row's ERROR value as text in a wide column, so the user can see which
            ' workers caused validation to fail.
            tColumn.MappingName = "ERROR"
            tColumn.HeaderText = "Errores"
            tColumn.Alignment = HorizontalAlignment.Left
            tColumn.NullText = ""
            tColumn.Width = 300
            grdTableStyle.GridColumnStyles.Add(tColumn)

            ' The grid is display-only; edits are not possible and row headers are hidden.
            grdTableStyle.ReadOnly = True
            grdTableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Applies only after a Yes answer. The button is disabled before the call, so the increases
    ''' cannot be applied twice. It stays disabled after success, and answering No leaves everything
    ''' unchanged.
    ''' </summary>
    Private Sub AfectaAumentos_()

        Try

            If MessageBox.Show("Desea realizar la afectación de Aumentos de Sueldos ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                btnAfectar.Enabled = False
                mIMSS.AfectaAumentoSueldos()

                MessageBox.Show("Afectación de Sueldos efectuada con éxito.", "Presione el botón para continuar", _
                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            End If

        Catch ex As Exception
            ' Any exception from AfectaAumentoSueldos is shown here, and the button stays
            ' disabled.
            MessageBox.Show("AfectacionVariabilidad_ : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
