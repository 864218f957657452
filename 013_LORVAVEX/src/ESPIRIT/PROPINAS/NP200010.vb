' Shows a per-worker distribution calculation for a date range in a read-only grid. The caller
' sets the SP_ properties before the form loads. Load then builds the grid column styles, copies
' those values onto a CLS_PROPINAS and binds the DataTable its CalculoDePtu returns, showing the
' row count and the sum of its Total column. That table, held in dtPTU, is shared by the key
' filter typed in txtClave, the F4 or double-click worker lookup, and the re-enabling of the
' detail button after printing. The detail button opens NP210010 for the highlighted worker, and
' other buttons export the grid or print a report.
Namespace ESPIRIT.PROPINAS
Partial Public Class NP200010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Backing fields for the SP_ properties. They are copied into the calculation during Load, so
    ''' values set after the form has loaded do not change what the grid shows; the two dates are
    ''' read again when the detail form opens.
    ''' </summary>
    Private _sp_fechai As Date
    Private _sp_fechaf As Date
    Private _sp_monto As Double
    Private _sp_ausentismos As String
    Private _sp_septimo As String
	Private _sp_ramasimss As String
	Private _sp_tipo_calculo As Double

    Public Property SP_FechaI() As Date
        Get
            Return Me._sp_fechai
        End Get
        Set(ByVal Value As Date)
            Me._sp_fechai = Value
        End Set
    End Property
    Public Property SP_FechaF() As Date
        Get
            Return Me._sp_fechaf
        End Get
        Set(ByVal Value As Date)
            Me._sp_fechaf = Value
        End Set
    End Property
    Public Property SP_MontoRepartir() As Double
        Get
            Return Me._sp_monto
        End Get
        Set(ByVal Value As Double)
            Me._sp_monto = Value
        End Set
    End Property

    Public Property SP_Ausentismos() As String
        Get
            Return Me._sp_ausentismos
        End Get
        Set(ByVal Value As String)
            Me._sp_ausentismos = Value
        End Set
    End Property
    Public Property SP_RamasIMSS() As String
        Get
            Return Me._sp_ramasimss
        End Get
        Set(ByVal Value As String)
            Me._sp_ramasimss = Value
        End Set
    End Property
    Public Property SP_TipoCalculo() As Double
        Get
            Return Me._sp_tipo_calculo
        End Get
        Set(ByVal Value As Double)
            Me._sp_tipo_calculo = Value
        End Set
    End Property
    Public Property SP_Septimo() As String
        Get
            Return Me._sp_septimo
        End Get
        Set(ByVal Value As String)
            Me._sp_septimo = Value
        End Set
    End Property

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

#End Region
    ''' <summary>
    ''' Calculation object and the table it returns. dtPTU stays Nothing if SetPTU_ fails before the
    ''' assignment, which txtClave_TextChanged checks for.
    ''' </summary>
    Dim mPTU As CLS_PROPINAS
    Dim dtPTU As DataTable
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Column styles are added before the data is computed and bound. The labels show the period as
    ''' dd/MM/yyyy and the amount with two to six decimals, so 1234.5 shows as 1,234.50.
    ''' </summary>
    Private Sub NP200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        SetPTU_()
        Me.lblFechaI.Text = Format(Me._sp_fechai, "dd/MM/yyyy")
        Me.lblFechaF.Text = Format(Me._sp_fechaf, "dd/MM/yyyy")
        Me.lblMonto.Text = Format(Me._sp_monto, "###,##0.00####")
    End Sub
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Trabajadores"
    End Sub
    ''' <summary>
    ''' F4 opens the same worker lookup as a double-click on the key box.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        ' Without a computed table there is nothing to filter.
        If dtPTU Is Nothing Then Exit Sub
        ' A blank or whitespace-only key clears the filter. Any other text becomes a prefix match,
        ' so A*1 becomes CLAVE_TRABAJADOR LIKE 'A[*]1*'. A single quote is doubled so it stays
        ' inside the string literal.
        Dim lStrFiltro As String = If(txtClave.Text.Trim = "", "", "CLAVE_TRABAJADOR LIKE '" + EscapaLike_(txtClave.Text).Replace("'", "''") + "*'")
        dtPTU.DefaultView.RowFilter = lStrFiltro
        ' When the filter leaves no rows, the previous selection is left as it was.
        If dtPTU.DefaultView.Count > 0 Then
            Me.dgDatos.Select(0)
        End If
    End Sub
    ''' <summary>
    ''' Brackets each character that DataView LIKE syntax treats as a wildcard or bracket delimiter
    ''' ([, ], *, %) so it matches literally, and passes every other character through unchanged.
    ''' The caller doubles quotes afterwards, which keeps the apostrophe out of brackets.
    ''' </summary>
    Private Function EscapaLike_(ByVal pStrTexto As String) As String
        Dim lSb As New System.Text.StringBuilder
        For Each lChr As Char In pStrTexto
            If lChr = "["c OrElse lChr = "]"c OrElse lChr = "*"c OrElse lChr = "%"c Then
                lSb.Append("[").Append(lChr).Append("]")
            Else
                lSb.Append(lChr)
            End If
        Next
        Return lSb.ToString()
    End Function
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Call ExportaDataGridToExcel(Me.dgDatos)
    End Sub
    Private Sub btnDetalle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle.Click
		Dim lfrmDetallePTU As NP210010 = Nothing
        Dim lStrClave_Trabajador, lStrNombre_Trabajador As String
		Try
            ' The form is disabled while the modal detail form is open. Finally re-enables it and
            ' disposes the detail form even if reading the row or opening the form throws.
            Me.Enabled = False
            ' Columns 0 and 1 are the Clave and Nombre styles added first in SetTableStyle_, so
            ' reordering those styles changes what is passed to the detail form.
            lStrClave_Trabajador = dgDatos.Item(Me.dgDatos.CurrentRowIndex, 0)
            lStrNombre_Trabajador = dgDatos.Item(Me.dgDatos.CurrentRowIndex, 1)
			lfrmDetallePTU = New NP210010
			lfrmDetallePTU.SP_ClaveTrabajador = lStrClave_Trabajador
            lfrmDetallePTU.SP_FechaI = Me._sp_fechai
            lfrmDetallePTU.SP_FechaF = Me._sp_fechaf
            lfrmDetallePTU.NombreTrabajador = lStrNombre_Trabajador
			lfrmDetallePTU.ShowDialog()
		Catch ex As Exception
			MessageBox.Show("btnDetalle_Click : " & ex.Message)
		Finally
            Me.Enabled = True
            If Not lfrmDetallePTU Is Nothing Then
                lfrmDetallePTU.Dispose()
            End If
		End Try
    End Sub
    ''' <summary>
    ''' Disposing the form also closes it.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Whatever cell the user clicks, the current cell is moved back to column 0 and the whole row
    ''' is selected. The grid therefore acts as a row picker, and btnDetalle reads the row that is
    ''' highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
		Dim position As DataGridCell
		position.RowNumber = Me.dgDatos.CurrentRowIndex
		position.ColumnNumber = 0
		Me.dgDatos.CurrentCell = position
		Me.dgDatos.Select(position.RowNumber)
    End Sub
    ''' <summary>
    ''' Defines the twelve columns of table style tsPTU, each bound by MappingName to the column of
    ''' that name in the table CalculoDePtu returns. The order here is the index order btnDetalle
    ''' reads. Numeric columns show 0 for nulls, text and date columns show blank, and dates are
    ''' formatted dd/MM/yyyy.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim xColumn As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With tsPTU
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "CLAVE_TRABAJADOR"
                xColumn.HeaderText = "Clave"
                xColumn.Alignment = HorizontalAlignment.Left
                xColumn.NullText = ""
                xColumn.Width = 50
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "Nombre"
                xColumn.HeaderText = "Nombre"
                xColumn.Alignment = HorizontalAlignment.Left
                xColumn.NullText = ""
                xColumn.Width = 250
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "CLAVE_DEPTO"
                xColumn.HeaderText = "Departamento"
                xColumn.Alignment = HorizontalAlignment.Left
                xColumn.NullText = ""
                xColumn.Width = 50
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "CLAVE_Puesto"
                xColumn.HeaderText = "Puesto"
                xColumn.Alignment = HorizontalAlignment.Left
                xColumn.NullText = ""
                xColumn.Width = 50
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "fecha_alta"
                xColumn.HeaderText = "Alta"
                xColumn.Alignment = HorizontalAlignment.Center
                xColumn.NullText = ""
                xColumn.Width = 100
                xColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "fecha_Baja"
                xColumn.HeaderText = "Baja"
                xColumn.Alignment = HorizontalAlignment.Center
                xColumn.NullText = ""
                xColumn.Width = 100
                xColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(xColumn)
				xColumn = New DataGridTextBoxColumn
				xColumn.MappingName = "Puntuacion"
				xColumn.HeaderText = "Puntuacion"
				xColumn.Alignment = HorizontalAlignment.Left
				xColumn.NullText = ""
				xColumn.Width = 50
				.GridColumnStyles.Add(xColumn)
				xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "Estatus"
                xColumn.HeaderText = "Estatus"
                xColumn.Alignment = HorizontalAlignment.Left
                xColumn.NullText = ""
                xColumn.Width = 60
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "Dias_Total"
                xColumn.HeaderText = "D.Trans."
                xColumn.Alignment = HorizontalAlignment.Right
                xColumn.NullText = "0"
                xColumn.Width = 50
                xColumn.Format = "#0"
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "Ausentismo"
                xColumn.HeaderText = "D.Aus."
                xColumn.Alignment = HorizontalAlignment.Right
                xColumn.NullText = "0"
                xColumn.Width = 50
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "Dias_Trabajados"
                xColumn.HeaderText = "D.Trab."
                xColumn.Alignment = HorizontalAlignment.Right
                xColumn.NullText = "0"
                xColumn.Width = 50
                .GridColumnStyles.Add(xColumn)
                xColumn = New DataGridTextBoxColumn
                xColumn.MappingName = "Total"
                xColumn.HeaderText = "Total"
                xColumn.Alignment = HorizontalAlignment.Right
                xColumn.NullText = "0"
                xColumn.Width = 50
                .GridColumnStyles.Add(xColumn)
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the shared lookup over dtPTU, listing worker name and key. On a pick, the key is
    ''' trimmed into txtClave, whose TextChanged then filters the grid to it. On cancel the lookup
    ''' returns Nothing and the box is left as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim dr As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(Me.dtPTU, "", "Catalogo Trabajadores", "nombre", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If dr Is Nothing Then
        Else
            txtClave.Text = Trim(dr!CLAVE_TRABAJADOR)
        End If
    End Sub
    ''' <summary>
    ''' Copies all seven SP_ values onto a new CLS_PROPINAS before calling CalculoDePtu, so the
    ''' caller must set them before the form loads.
    ''' </summary>
    Private Sub SetPTU_()
        Dim drTemp As DataRow
        Dim lIntCounter As Integer
        Dim lDblSuma As Double = 0
        Try
            mPTU = New CLS_PROPINAS
            mPTU.SP_FechaI = Me._sp_fechai
            mPTU.SP_FechaF = Me._sp_fechaf
            mPTU.SP_MontoRepartir = Me._sp_monto
            mPTU.SP_Ausentismos = Me._sp_ausentismos
            mPTU.SP_Septimo = Me._sp_septimo
            mPTU.SP_RamasIMSS = Me._sp_ramasimss
            mPTU.SP_TipoCalculo = Me._sp_tipo_calculo
            dtPTU = mPTU.CalculoDePtu
            ' Blocks the grid's blank new-row line so the view holds only computed rows.
            dtPTU.DefaultView.AllowNew = False
            ' An empty result is not bound and the detail button is not enabled here, but the
            ' count and total below still show zero.
            If dtPTU.Rows.Count > 0 Then
                Me.dgDatos.DataSource = dtPTU
                btnDetalle.Enabled = True
            End If
            For Each drTemp In dtPTU.Rows
                ' DBNull totals count as 0, so totals of 100.5, null and 49.5 give a control sum
                ' of 150, shown as 150.00. The sum runs over all table rows, regardless of any
                ' filter on the view.
                lDblSuma += IIf(Not IsDBNull(drTemp!Total), drTemp!Total, 0)
            Next
            ' Thousands separators, no decimals: 1500 rows shows as 1,500.
            Me.lblConteo.Text = Format(dtPTU.Rows.Count, "###,##0")
            Me.lblControl.Text = Format(lDblSuma, "###,##0.00####")
        Catch ex As Exception
            MessageBox.Show("SetPTU_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The buttons stay disabled while the report viewer is open, to avoid repeat clicks. The
    ''' Finally block re-enables them (Detalle only when rows exist) and restores the cursor even
    ''' if loading the report fails.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim rptDocument As LORVAVEX.NP200010_R = Nothing
        Dim vwrVisor As CR_VISOR = Nothing
        Dim lStrFormula As String
        Try
            btnImprimir.Enabled = False
            btnDetalle.Enabled = False
            btnExportar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            rptDocument = New LORVAVEX.NP200010_R
            vwrVisor = New CR_VISOR
            ' Logon is applied to the report before it becomes the viewer's source. ShowDialog
            ' blocks until the viewer closes.
            vwrVisor.ReporteLogon(rptDocument)
            rptDocument.RecordSelectionFormula = lStrFormula
            vwrVisor.crvVisor.ReportSource = rptDocument
            vwrVisor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        Finally
            ' The viewer is disposed before the report it displays.
            If Not vwrVisor Is Nothing Then
                vwrVisor.Dispose()
            End If
            If Not rptDocument Is Nothing Then
                rptDocument.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnImprimir.Enabled = True
            btnDetalle.Enabled = dtPTU IsNot Nothing AndAlso dtPTU.Rows.Count > 0
            btnExportar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub
End Class
End Namespace
