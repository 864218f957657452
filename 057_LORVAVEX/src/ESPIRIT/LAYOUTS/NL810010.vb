' Interfase IDSE (LAYOUTS clave 811, menú "Interfase IDSE" de 014 CLS_CHKEspiritBAL.3);
' usa CLS_LAYOUTS.GetDataLevicom_ (los movimientos afiliatorios del
' registro patronal, con el renglón del lote), CLS_LAYOUTS.AfectaGeneraIDSE (marca lo enviado) y el reporte NL810010_R
' con sus seis parámetros (CLAVE_COMPANIA, registro_patronal, tipo_movimiento, fecha_i, fecha_f, incGEN).
Imports System.IO

Namespace ESPIRIT.LAYOUTS
''' <summary>
''' Windows form that runs the IDSE batch: Load fills the company and employer-registration
''' catalogs, Consultar shows the movements matching the filters, and Generar writes one line per
''' movement to the batch file, marks each movement as sent and opens the NL810010_R report with the
''' same filters.
''' </summary>
Public Class NL810010
    Inherits System.Windows.Forms.Form

    Private dtCOMPANIAS As DataTable
    Private dtREGISTROPAT As DataTable
    ''' <summary>
    ''' Result of the latest ConsultaMovimientos; the grid is bound to it.
    ''' </summary>
    Private dtMOVIMIENTOS As DataTable
    ''' <summary>
    ''' Company key taken in FiltraPorEmpresa. The movement query, the marking in AfectaGeneraIDSE
    ''' and the CLAVE_COMPANIA report parameter all read it, so it holds the company chosen when the
    ''' registrations were last reloaded.
    ''' </summary>
    Private FiltroEmpresa As String = ""
    ''' <summary>
    ''' Stays False during Load, so binding cmbEmpresa (DataSource is set before ValueMember) cannot
    ''' run FiltraPorEmpresa while SelectedValue is not yet the company key.
    ''' </summary>
    Private lContinua As Boolean = False

    Friend WithEvents lblTitulo As Label
    Friend WithEvents cmbEmpresa As ComboBox
    Friend WithEvents cmbRegPatronal As ComboBox
    Friend WithEvents cmbMovimiento As ComboBox
    Friend WithEvents dtpDel As DateTimePicker
    Friend WithEvents dtpAl As DateTimePicker
    Friend WithEvents chkGenerados As CheckBox
    Friend WithEvents txtArchivo As TextBox
    Friend WithEvents btnExaminar As Button
    Friend WithEvents dgMovimientos As DataGrid
    Friend WithEvents lblMovimientos As Label
    Friend WithEvents btnConsultar As Button
    Friend WithEvents btnGenerar As Button
    Friend WithEvents btnSalir As Button
    Friend WithEvents sfdArchivo As SaveFileDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblTitulo = New Label With {.Text = "INTERFASE IDSE", .Location = New Point(8, 8), .Size = New Size(624, 28),
                                       .TextAlign = ContentAlignment.MiddleCenter, .BorderStyle = BorderStyle.FixedSingle,
                                       .Font = New Font("Arial", 12.0!, FontStyle.Bold)}
        Me.cmbEmpresa = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(150, 48), .Size = New Size(480, 21)}
        Me.cmbRegPatronal = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(150, 76), .Size = New Size(480, 21)}
        Me.cmbMovimiento = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(150, 104), .Size = New Size(260, 21)}
        Me.cmbMovimiento.Items.AddRange(New Object() {"T - TODOS", "08 - ALTAS Y REINGRESOS", "02 - BAJAS", "07 - MODIFICACIONES DE SALARIO"})
        Me.dtpDel = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(150, 132), .Size = New Size(110, 21)}
        Me.dtpAl = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(300, 132), .Size = New Size(110, 21)}
        Me.chkGenerados = New CheckBox With {.Text = "Incluir ya generados", .Location = New Point(430, 132), .Size = New Size(200, 21)}
        Me.txtArchivo = New TextBox With {.Location = New Point(150, 160), .Size = New Size(440, 21)}
        Me.btnExaminar = New Button With {.Text = "...", .Location = New Point(596, 159), .Size = New Size(34, 23)}
        Me.dgMovimientos = New DataGrid With {.Location = New Point(8, 192), .Size = New Size(624, 220), .ReadOnly = True,
                                              .CaptionVisible = False, .RowHeadersVisible = False}
        Me.lblMovimientos = New Label With {.Text = "Movimientos: 0", .Location = New Point(8, 420), .Size = New Size(200, 20)}
        Me.btnConsultar = New Button With {.Text = "&Consultar", .Location = New Point(360, 416), .Size = New Size(86, 28)}
        Me.btnGenerar = New Button With {.Text = "&Generar", .Location = New Point(452, 416), .Size = New Size(86, 28)}
        Me.btnSalir = New Button With {.Text = "&Salir", .Location = New Point(544, 416), .Size = New Size(86, 28)}
        Me.sfdArchivo = New SaveFileDialog With {.Filter = "TXT Files (*.txt)|*.txt", .FilterIndex = 1, .RestoreDirectory = True}

        Me.Controls.AddRange(New Control() {Me.lblTitulo,
            New Label With {.Text = "Empresa :", .Location = New Point(16, 51), .Size = New Size(130, 18)}, Me.cmbEmpresa,
            New Label With {.Text = "Registro Patronal :", .Location = New Point(16, 79), .Size = New Size(130, 18)}, Me.cmbRegPatronal,
            New Label With {.Text = "Movimiento :", .Location = New Point(16, 107), .Size = New Size(130, 18)}, Me.cmbMovimiento,
            New Label With {.Text = "Del :", .Location = New Point(16, 135), .Size = New Size(130, 18)}, Me.dtpDel,
            New Label With {.Text = "Al", .Location = New Point(270, 135), .Size = New Size(26, 18)}, Me.dtpAl, Me.chkGenerados,
            New Label With {.Text = "Archivo del lote :", .Location = New Point(16, 163), .Size = New Size(130, 18)}, Me.txtArchivo,
            Me.btnExaminar, Me.dgMovimientos, Me.lblMovimientos, Me.btnConsultar, Me.btnGenerar, Me.btnSalir})
        Me.ClientSize = New Size(640, 452)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Me.Text = "NL810010"
    End Sub

    Private Sub NL810010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbMovimiento.SelectedIndex = 0
        dtpDel.Value = New Date(Date.Today.Year, 1, 1)
        dtpAl.Value = Date.Today
        ' Default batch file is IDSE.txt in the user's Personal (Documents) folder.
        txtArchivo.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "IDSE.txt")
        SetCatalogosGenerales_()
        ' Only from here on does a company change reload the registrations.
        lContinua = True
    End Sub

    Private Sub NL810010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts as Tab; this works because KeyPreview is True.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub SetCatalogosGenerales_()
        Try
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            ' With no companies, both combos stay empty and FiltroEmpresa stays "", so Consultar
            ' and Generar stop at the registration warning.
            If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Called directly because lContinua is still False and the SelectedIndexChanged
                ' handler would skip it.
                FiltraPorEmpresa()
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        dtREGISTROPAT = CLS_CATALOGOS.GetCatalogoSucursalesRegPatronalPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbRegPatronal.DataSource = dtREGISTROPAT
        cmbRegPatronal.DisplayMember = "descripcion_registro"
        cmbRegPatronal.ValueMember = "registro_patronal"
        ' Clears earlier results so movements from another company are not left on screen.
        dgMovimientos.DataSource = Nothing
        lblMovimientos.Text = "Movimientos: 0"
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then FiltraPorEmpresa()
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdArchivo.FileName = txtArchivo.Text.Trim
        If sfdArchivo.ShowDialog() = DialogResult.OK Then txtArchivo.Text = sfdArchivo.FileName
    End Sub

    ''' <summary>Clave del tipo de movimiento escogido: lo que va antes del guion ("T", "08", "02", "07").</summary>
    Private Function TipoMovimiento() As String
        Return cmbMovimiento.Text.Split("-"c)(0).Trim
    End Function

    ''' <summary>Los movimientos del registro patronal en el rango; Nothing (con su aviso) sin registro patronal.</summary>
    Private Function ConsultaMovimientos() As DataTable
        If cmbRegPatronal.SelectedIndex < 0 Then
            MessageBox.Show("Indique el Registro Patronal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
        ' .Date drops the time of day from both pickers; the checkbox is sent as "SI" or "NO".
        dtMOVIMIENTOS = CLS_LAYOUTS.GetDataLevicom_(FiltroEmpresa, CStr(cmbRegPatronal.SelectedValue), TipoMovimiento(),
                                                    dtpDel.Value.Date, dtpAl.Value.Date, IIf(chkGenerados.Checked, "SI", "NO"))
        dgMovimientos.DataSource = dtMOVIMIENTOS
        ' The count uses thousands separators, for example 1234 shows as "1,234"; a Nothing result
        ' shows 0.
        lblMovimientos.Text = "Movimientos: " & Format(If(dtMOVIMIENTOS Is Nothing, 0, dtMOVIMIENTOS.Rows.Count), "#,##0")
        Return dtMOVIMIENTOS
    End Function

    Private Sub btnConsultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsultar.Click
        ConsultaMovimientos()
    End Sub

    ''' <summary>
    ''' Escribe el lote de IDSE (un REGISTRO por movimiento, en ASCII), marca cada movimiento como enviado y muestra el
    ''' reporte del lote.
    ''' </summary>
    Private Sub btnGenerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Dim Visor As CR_VISOR
        Dim Rpt As LORVAVEX.NL810010_R
        Try
            If txtArchivo.Text.Trim = "" Then
                MessageBox.Show("Indique el archivo de salida", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Generar queries again instead of using the grid, so the batch always matches the
            ' filters currently on screen.
            Dim dt As DataTable = ConsultaMovimientos()
            If dt Is Nothing Then Exit Sub
            If dt.Rows.Count = 0 Then
                MessageBox.Show("No hay movimientos para generar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' The button stays disabled until the Finally block re-enables it, which blocks a
            ' second click while the batch is being written.
            btnGenerar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            ' False overwrites any existing file. ASCII encoding writes every non-ASCII character
            ' as "?". The Using block closes the file before any movement is marked.
            Using Lote As New StreamWriter(txtArchivo.Text.Trim, False, System.Text.Encoding.ASCII)
                For Each dr As DataRow In dt.Rows
                    Lote.WriteLine(CStr(dr("REGISTRO")))
                Next
            End Using
            ' Marking starts only after the whole file is written, so a failed write marks
            ' nothing. If a call fails partway, the rows before it stay marked and the error is
            ' shown by the Catch.
            For Each dr As DataRow In dt.Rows
                CLS_LAYOUTS.AfectaGeneraIDSE(FiltroEmpresa, CStr(dr("CLAVE_TRABAJADOR")), CDate(dr("fecha_movimiento")), CStr(dr("tipo_movimiento")))
            Next
            Cursor.Current = Cursors.Default
            MessageBox.Show("Lote generado con " & dt.Rows.Count & " movimientos en : " & txtArchivo.Text.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Rpt = New LORVAVEX.NL810010_R
            Visor = New CR_VISOR
            Visor.ReporteLogon(Rpt)
            Rpt.SetParameterValue("CLAVE_COMPANIA", FiltroEmpresa)
            Rpt.SetParameterValue("registro_patronal", CStr(cmbRegPatronal.SelectedValue))
            Rpt.SetParameterValue("tipo_movimiento", TipoMovimiento())
            Rpt.SetParameterValue("fecha_i", dtpDel.Value.Date)
            Rpt.SetParameterValue("fecha_f", dtpAl.Value.Date)
            ' Always "SI", so the report includes the movements that were just marked.
            Rpt.SetParameterValue("incGEN", "SI")
            Visor.crvVisor.ReportSource = Rpt
            Visor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnGenerar.Enabled = True
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the dialog closes it.
        Me.Dispose(True)
    End Sub

End Class
End Namespace
