' A Windows Forms screen for picking a company, payroll type and period; it lists the supervisor
' concept captures for that company and period, and can apply them or export the grid to Excel. On
' load a cascade runs: the company list fills cmbEmpresa, its selection fills cmbNomina, that
' fills cmbPeriodos, and the period loads the captures grid. Each step stores its choice in a
' Filtro field that the next step reads. lContinua stays False during this first cascade, so the
' SelectedIndexChanged events raised by data binding don't restart the chain. Once it is True,
' changing a combo reruns the chain from that level down.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace ESPIRIT.CALCULO
Public Class NC280010

#Region "   DECLARACIONES         "

    ''' <summary>
    ''' Gate for the combo SelectedIndexChanged handlers; it is set True only after the initial load
    ''' cascade has finished.
    ''' </summary>
    Private lContinua As Boolean = False
    Private dtCOMPANIAS As DataTable
    Private dtCAPTURAS As DataTable

    ''' <summary>
    ''' Current selections shared by the cascade and by the Grabar button; Grabar uses these stored
    ''' values, not the combos directly.
    ''' </summary>
    Private FiltroEmpresa As String
    Private FiltroNomina As String
    Private FiltroPeriodo As String

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "   PROPIAS              "

    ''' <summary>
    ''' Catalogs load while lContinua is still False, and the flag is set afterwards. The period
    ''' combo is disabled, so the period is always the first one returned for the payroll type.
    ''' </summary>
    Private Sub NC280010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetCatalogosGenerales()

        cmbPeriodos.Enabled = False

        lContinua = True

    End Sub

    ''' <summary>
    ''' The grid columns are built before any data is bound. If the user has no companies, the
    ''' controls are disabled and no payroll types, periods or captures are loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        SetTableStyle_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            Call HabilitaDesa(True)

            Call FiltraPorEmpresa()

        Else
            Call HabilitaDesa(False)

        End If

    End Sub

    ''' <summary>
    ''' Refreshes the payroll types for the selected company, selects the first one, and continues
    ''' the cascade down to periods and captures.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        Call filtraPeriodos()

    End Sub

    ''' <summary>
    ''' Reads the payroll type chosen by FiltraPorEmpresa or by the user and loads that company's
    ''' periods.
    ''' </summary>
    Private Sub filtraPeriodos()

        FiltroNomina = cmbNomina.SelectedValue

        cmbPeriodos.DataSource = CLS_PERIODO.GetFrecuenciasPeriodosActualCerrados(FiltroEmpresa.Trim, FiltroNomina.Trim)

        cmbPeriodos.ValueMember = "CLAVE_PERIODO"

        If cmbPeriodos.Items.Count > 0 Then
            cmbPeriodos.SelectedIndex = 0

            FiltroPeriodo = cmbPeriodos.SelectedValue
        Else
            ' An empty period list leaves FiltroPeriodo as an empty string rather than Nothing, so
            ' the Trim calls in FiltraCapturas and Grabar still work on a string.
            FiltroPeriodo = ""
        End If

        Call FiltraCapturas()

    End Sub

    ''' <summary>
    ''' Loads the captures for the stored company and period. Grabar and Exportar are enabled only
    ''' when rows come back, and the grid is unbound otherwise.
    ''' </summary>
    Private Sub FiltraCapturas()

        dtCAPTURAS = CLS_PERIODO.GetCapturasConceptosSupervisores(FiltroEmpresa.Trim, FiltroPeriodo.Trim)

        If Not dtCAPTURAS Is Nothing AndAlso dtCAPTURAS.Rows.Count > 0 Then

            dgCapturas.DataSource = dtCAPTURAS
            dgCapturas.Select(0)

            btnGrabar.Enabled = True
            btnExportar.Enabled = True

            ' With 1234 rows and comma grouping, this shows "Registros : 1,234".
            Label2.Text = "Registros : " + Format(dtCAPTURAS.Rows.Count, "#,###,##0")

        Else
            dgCapturas.DataSource = Nothing

            btnGrabar.Enabled = False
            btnExportar.Enabled = False

            Label2.Text = "Registros : 0"

        End If

    End Sub

#End Region

#Region "   EVENTOS              "

    ''' <summary>
    ''' Enter moves focus to the next control the same way Tab does.
    ''' </summary>
    Private Sub NC280010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Applies the captures for the company and period currently stored in the Filtro fields.
    ''' Errors are shown with the method name as a prefix.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Try

            CLS_PERIODO.AfectaCapturasConceptosSupervisores(FiltroEmpresa.Trim, FiltroPeriodo.Trim)

            MessageBox.Show("La Interface se Afecto Correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " + ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(Me.dgCapturas)
    End Sub

    ''' <summary>
    ''' Moves the current cell back to column 0 of the current row and highlights the whole row, so
    ''' the read-only grid behaves like row selection.
    ''' </summary>
    Private Sub dgCancelados_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgCapturas.CurrentCellChanged
        Dim dgCELL As DataGridCell
        dgCELL.RowNumber = dgCapturas.CurrentRowIndex
        dgCELL.ColumnNumber = 0
        dgCapturas.CurrentCell = dgCELL
        dgCapturas.Select(dgCELL.RowNumber)
    End Sub

#End Region

#Region "   FUNCIONES Y SUBRUTINAS "
    ''' <summary>
    ''' Appends five columns to the grid's first existing table style. Each MappingName must match a
    ''' column name in the table returned by GetCapturasConceptosSupervisores, or that column shows
    ''' no data.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim objColumnTextBox As New DataGridTextBoxColumn

        Try

            With Me.dgCapturas.TableStyles.Item(0)

                'CLAVE 
                objColumnTextBox = New DataGridTextBoxColumn
                With objColumnTextBox
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 60
                    .NullText = ""
                End With
                .GridColumnStyles.Add(objColumnTextBox)

                'NOMBRE
                objColumnTextBox = New DataGridTextBoxColumn
                With objColumnTextBox
                    .MappingName = "NOMBRE"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 285
                    .NullText = ""
                End With
                .GridColumnStyles.Add(objColumnTextBox)

                'CLAVE DEL CONCEPTO
                objColumnTextBox = New DataGridTextBoxColumn
                With objColumnTextBox
                    .MappingName = "CLAVE_CONCEPTO"
                    .HeaderText = "Concepto"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 60
                    .NullText = ""
                End With
                .GridColumnStyles.Add(objColumnTextBox)

                'DESCRIPCION DEL CONCEPTO
                objColumnTextBox = New DataGridTextBoxColumn
                With objColumnTextBox
                    .MappingName = "DESCRIPCION"
                    .HeaderText = "Descripcion"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 183
                    .NullText = ""
                End With
                .GridColumnStyles.Add(objColumnTextBox)

                'CAPTURA
                objColumnTextBox = New DataGridTextBoxColumn
                With objColumnTextBox
                    .MappingName = "CAPTURA"
                    .HeaderText = "Captura"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 80
                    ' A null capture shows as "0", and a value such as 1500.5 shows as "1,500.50".
                    .NullText = "0"
                    .Format = "#,##0.00"
                End With
                .GridColumnStyles.Add(objColumnTextBox)

                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try

    End Sub
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then Call filtraPeriodos()
    End Sub

    ''' <summary>
    ''' Does not touch cmbPeriodos, which the Load handler keeps disabled.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        btnGrabar.Enabled = Valor
        btnExportar.Enabled = Valor
    End Sub
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged

        If lContinua Then

            ' Concatenating with "" turns a Nothing SelectedValue into an empty string before
            ' FiltraCapturas trims it.
            FiltroPeriodo = cmbPeriodos.SelectedValue & ""

            Call FiltraCapturas()

        End If

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then Call FiltraPorEmpresa()
    End Sub
    ''' <summary>
    ''' Copies the grid into a new Excel workbook through late-bound COM. Headers and column order
    ''' come from the grid's first table style, and the data comes from its DataSource, which must
    ''' be a DataTable.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)

        Dim xplVISTAS As Integer

        Dim dtrDATAROWS As DataRow
        Dim dtcDATACOLUMN As DataColumn

        Dim xlsAPP As Object

        Dim cont, cont_c As Integer

        Dim dtsgENCABEZADOS As DataGridTableStyle
        Dim dtscENCABEZADO As DataGridColumnStyle

        ' Header text and mapping names are stored in parallel arrays of 100 slots, so a style
        ' with more than 100 columns goes out of range and ends up in the Catch block.
        Dim arrCADENA(99) As String
        Dim arrCAMPO(99) As String

        Dim ind As Integer = 0

        Try

            If Datos.DataSource Is Nothing Then

                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Sub

            End If

            xplVISTAS = 1
            cont = 0
            ind = 0

            ' ind ends up as the column count, and both export loops use it.
            If Not Datos.TableStyles.Item(0) Is Nothing Then
                dtsgENCABEZADOS = Datos.TableStyles.Item(0)

                For Each dtscENCABEZADO In dtsgENCABEZADOS.GridColumnStyles
                    arrCADENA(ind) = dtscENCABEZADO.HeaderText
                    arrCAMPO(ind) = dtscENCABEZADO.MappingName
                    ind += 1
                Next
            End If

            xlsAPP = CreateObject("Excel.Application")

            'Habilita para multiples idiomas - enabling for multi-language
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            With xlsAPP
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' Excel becomes visible before the cells are filled, so the user can watch the
                ' rows being written.
                xlsAPP.Visible = True

                ' Row 1 holds the header texts; sheet column cont + 1 matches style column cont.
                For cont = 0 To ind - 1
                    With .Cells(xplVISTAS, cont + 1)
                        .Value = arrCADENA(cont)
                    End With
                Next

                xplVISTAS += 1

                ' Data starts in sheet row 2. With three table rows, the data goes to rows 2, 3
                ' and 4, with each value looked up by its mapping name.
                For Each dtrDATAROWS In CType(Datos.DataSource, DataTable).Rows

                    cont = 1
                    cont_c = 0

                    For cont = 0 To ind - 1
                        With .Cells(xplVISTAS, cont + 1)
                            .Value = dtrDATAROWS.Item(arrCAMPO(cont))
                        End With
                    Next

                    xplVISTAS += 1
                Next

            End With

            ' This releases only the COM reference held here; the visible Excel instance stays
            ' open for the user.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlsAPP)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
