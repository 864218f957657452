' Shows a read-only detail window for one worker and a date range, with two grids: absence records
' with a summed quantity total, and movement records with dates and daily wage. Callers set the
' key, start date, end date and name properties before the form loads. The Load handler reads
' those fields once to fill the labels and to query CLS_PROPINAS. Each grid's column style is
' built before its data table is bound. Errors in any step are shown in a message box instead of
' being raised.
Namespace ESPIRIT.PROPINAS
Public Class NP210010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Worker key sent to both detail queries and shown in lblClave. It is read only at Load, so
    ''' changing it later does not refresh the grids.
    ''' </summary>
    Private _sp_clave_trabajador As String
    ''' <summary>
    ''' Start of the range, passed unchanged to both queries together with the end date.
    ''' </summary>
    Private _sp_fechai As Date
    Private _sp_fechaf As Date
    Private _nombre_trabajador As String
    Private _trabajador_correcto As String

    Public Property SP_ClaveTrabajador() As String
        Get
            Return _sp_clave_trabajador
        End Get
        Set(ByVal Value As String)
            _sp_clave_trabajador = Value
        End Set
    End Property

    Public Property SP_FechaI() As Date
        Get
            Return _sp_fechai
        End Get
        Set(ByVal Value As Date)
            _sp_fechai = Value
        End Set
    End Property

    Public Property SP_FechaF() As Date
        Get
            Return _sp_fechaf
        End Get
        Set(ByVal Value As Date)
            _sp_fechaf = Value
        End Set
    End Property

    Public Property NombreTrabajador() As String
        Get
            Return _nombre_trabajador
        End Get

        Set(ByVal Value As String)
            _nombre_trabajador = Value

        End Set
    End Property

    Public Property TrabajadorCorrecto() As String
        Get
            Return _trabajador_correcto
        End Get

        Set(ByVal Value As String)
            _trabajador_correcto = Value

        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Load"

    ''' <summary>
    ''' Each style routine runs before its data routine, so the column styles already exist when the
    ''' table is bound.
    ''' </summary>
    Private Sub NP210010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblClave.Text = _sp_clave_trabajador
        lblNombre.Text = _nombre_trabajador

        SetTableStyleAusentismos_()
        SetDetalleAusentismos_()

        SetTableStyleMovimientos_()
        SetDetalleMovimientos_()

    End Sub

#End Region

#Region "Botones"

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        ' Disposing closes the window, and this form instance cannot be shown again.
        Me.Dispose(True)

    End Sub

#End Region

#Region "TableStyles"

    ''' <summary>
    ''' Moves focus back to column 0, the hidden zero-width column, and selects the whole row.
    ''' Clicking any cell therefore highlights its row without a visible cell cursor.
    ''' </summary>
    Private Sub dgAusentismos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgAusentismos.CurrentCellChanged

        Dim cell As New DataGridCell
        cell.RowNumber = dgAusentismos.CurrentRowIndex
        cell.ColumnNumber = 0
        dgAusentismos.CurrentCell = cell
        dgAusentismos.Select(cell.RowNumber)

    End Sub

    Private Sub SetTableStyleAusentismos_()
        Dim dgts As DataGridTableStyle
        Dim cts As New DataGridTextBoxColumn
        Try
            dgts = tsAusentismos
            cts = New DataGridTextBoxColumn
            ' This first style has no mapping and zero width, so it stays invisible while still
            ' giving the row-select handler a column to land on.
            cts.Width = 0
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "CLAVE_AUSENTISMO"
            cts.HeaderText = "Clave"
            cts.Alignment = HorizontalAlignment.Center
            cts.NullText = ""
            cts.Width = 60
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "descripcion"
            cts.HeaderText = "Descripcion"
            cts.Alignment = HorizontalAlignment.Left
            cts.NullText = ""
            cts.Width = 160
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "CLAVE_RAMA"
            cts.HeaderText = "Rama"
            cts.Alignment = HorizontalAlignment.Center
            cts.NullText = ""
            cts.Width = 150
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "cantidad"
            cts.HeaderText = "Cantidad"
            cts.Alignment = HorizontalAlignment.Right
            ' Missing quantities display as 0, which matches how the total treats DBNull.
            cts.NullText = "0"
            cts.Width = 60
            ' No decimal places are shown, so a fractional quantity appears rounded.
            cts.Format = "##0"
            dgts.GridColumnStyles.Add(cts)

            ' Users cannot edit either grid; these are display-only details.
            dgts.ReadOnly = True
            dgts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyleAusentismos_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleMovimientos_()
        Dim dgts As DataGridTableStyle
        Dim cts As New DataGridTextBoxColumn
        Try
            dgts = tsMovimientos
            cts = New DataGridTextBoxColumn
            cts.Width = 0
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "CLAVE_MOVIMIENTO"
            cts.HeaderText = "Clave Movimiento"
            cts.Alignment = HorizontalAlignment.Center
            cts.NullText = ""
            cts.Width = 140
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "fecha_movimiento"
            cts.HeaderText = "Fecha Movimiento"
            cts.Alignment = HorizontalAlignment.Center
            cts.NullText = ""
            cts.Width = 145
            ' Shows day, month and four-digit year with no time part.
            cts.Format = "dd/MM/yyyy"
            dgts.GridColumnStyles.Add(cts)

            cts = New DataGridTextBoxColumn
            cts.MappingName = "salario_diario"
            cts.HeaderText = "Sueldo Diario"
            cts.Alignment = HorizontalAlignment.Right
            cts.NullText = "0"
            cts.Width = 144
            ' Adds thousands grouping and two decimals, e.g. 1234.5 shows as 1,234.50.
            cts.Format = "###,##0.00"
            dgts.GridColumnStyles.Add(cts)


            dgts.ReadOnly = True
            dgts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyleMovimientos_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Spread"

    Private Sub SetDetalleAusentismos_()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim total As Double = 0

        Try
            ' The returned table is bound directly, and the same rows are then summed below.
            dt = CLS_PROPINAS.GetDetalleAusentismosPtu(_sp_clave_trabajador, _sp_fechai, _sp_fechaf)
            dgAusentismos.DataSource = dt
            For Each dr In dt.Rows
                ' DBNull quantities count as zero. For example, rows with 2, null and 3 give a
                ' total of 5.
                total = total + IIf(Not IsDBNull(dr.Item("cantidad")), dr.Item("cantidad"), 0)
            Next

            ' Uses the same whole-number format as the Cantidad column, so the total matches the
            ' grid's display.
            txtTotal.Text = Format(total, "##0")

        Catch ex As Exception
            ' After a failure the grid and the total may be left empty, but the form stays open.
            MessageBox.Show("SetDetalleAusentismos_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetDetalleMovimientos_()

        Dim dt As DataTable
        Try
            ' Uses the same worker and range as the absence query, so both grids cover the same
            ' period.
            dt = CLS_PROPINAS.GetDetalleMovimientosPTU(_sp_clave_trabajador, _sp_fechai, _sp_fechaf)
            dgMovimientos.DataSource = dt
        Catch ex As Exception
            MessageBox.Show("SetDetalleMovimientos_ : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
