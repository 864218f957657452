' Lets the user pick a company, payroll type, period and one or more branches, fetches one of two
' data sets through CLS_LAYOUTS, shows it in one of two DataGrids and exports the shown grid to an
' Excel workbook. Loading styles both grids first, then fills the company catalog, which cascades
' through FiltraPorEmpresa into payroll types, periods and branches; the lContinua flag keeps the
' combo-box change handlers idle until that first cascade has finished. cmbOpciones chooses
' between the two queries (index 0 with a date range, otherwise with the payroll type), and the
' same choice decides which grid is visible and which one is exported. btnAceptar validates the
' branch list, builds a SQL filter from the checked branches and payroll type and runs the query,
' after which btnExportar writes the visible grid to the path in txtPath2.
Imports System.IO
Namespace ZALBENO.LAYOUTS
Public Class CINICIAL_ACTINVER
    Inherits System.Windows.Forms.Form

    Dim NomArchivoTXT As String
    ''' <summary>
    ''' Target workbook path, reread from txtPath2 before each delete and export, because
    ''' ExportaDataGridToExcel saves to this field and not to the text box.
    ''' </summary>
    Dim NomArchivoXLS As String
    ''' <summary>
    ''' Result of the query for option 0, bound to dgDatos, whose columns must match the mapping
    ''' names set in SetTableStyle_.
    ''' </summary>
    Dim dtBANCOMER As DataTable
    ''' <summary>
    ''' Result of the query for the other option, bound to dgdatos2 and styled by SetTableStyle2_.
    ''' </summary>
    Dim dtBANCOMER2 As DataTable
    Dim dtPERIODOS As DataTable

    Dim row As DataRow
    Dim dt As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPONOMINA As DataTable
    Dim chklcompapun As Integer
    ''' <summary>
    ''' Stays False until setFiltroSQL first completes; while False,
    ''' chklSucursales_SelectedIndexChanged does nothing, which keeps selection changes made by
    ''' armaCadenaSQL from rebuilding the filter mid-loop.
    ''' </summary>
    Dim cargado As Boolean = False
    ''' <summary>
    ''' Set True at the end of every armaCadenaSQL call and cleared by the branch-list handler
    ''' before it rebuilds Str, so the handler's own call to armaCadenaSQL cannot re-enter it.
    ''' </summary>
    Dim info As Boolean = False
    ''' <summary>
    ''' Branch filter rebuilt by the branch-list handler on CLAVE_SUCURSAL, as opposed to the
    ''' "sucursal" filter that setFiltroSQL builds for the query.
    ''' </summary>
    Dim Str As String = ""
    ''' <summary>
    ''' False until FiltraPorEmpresa has run once, so binding the company and payroll combos during
    ''' load does not trigger their change handlers early.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim tipo_nomina As String = ""
    Dim campoTipoNomina As String = ""
    ''' <summary>
    ''' Company key read from cmbEmpresa; every catalog lookup and both data queries are scoped to
    ''' it.
    ''' </summary>
    Dim CveEmpresa As String

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    ''' <summary>
    ''' Export stays disabled until a query has produced data; the grid styles are built before the
    ''' catalogs so the grids are styled before anything is bound to them.
    ''' </summary>
    Private Sub CINICIAL_ACTINVER_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnExportar.Enabled = False

        ' Setting index 0 fires cmbOpciones_SelectedIndexChanged, which shows dgDatos, sets the
        ' default output path and enables the date pickers.
        cmbOpciones.SelectedIndex = 0
        cmbOpciones.Focus()

        SetTableStyle_()
        SetTableStyle2_()
        SetCatalogosGenerales_()

    End Sub

    Private Sub SetCatalogosGenerales_()
        ' Both pickers start on the current date, so the first query for option 0 covers a single
        ' day unless the user widens the range.
        dtpInicio.Value = Now()
        dtpFinal.Value = Now()

        ' If the user has no companies, nothing below runs and lContinua stays False, so the
        ' payroll and company change handlers remain inert.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            ' Called explicitly because lContinua is still False here, so the SelectedIndexChanged
            ' raised by the binding above did not load the dependent lists.
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Reloads every list that depends on the company: payroll types, then their periods, then
    ''' branches, and finally opens the change handlers by setting lContinua.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        CveEmpresa = cmbEmpresa.SelectedValue
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, CveEmpresa)

        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        ' The catalog must return at least one payroll type, because SelectedIndex = 0 on an empty
        ' list raises ArgumentOutOfRangeException.
        cmbTipoNomina.SelectedIndex = 0

        ' Called directly because on the first pass lContinua is False and cmbTipoNomina's handler
        ' skips the reload; on later company changes the handler may also fire during binding, so
        ' periods can be loaded more than once.
        FiltraPeriodos()

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, CveEmpresa)
        Me.infoLstconceptos(Me.chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        lContinua = True

    End Sub

    ''' <summary>
    ''' Binds a checked list to a catalog table; the ValueMember chosen here is what armaCadenaSQL
    ''' later reads through SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Adds one read-only column style per field of the option 0 result to tsCarga, in display and
    ''' export order; ExportaDataGridToExcel reads these styles to get its headers and field names.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim ts_ As DataGridTableStyle

        Dim tcTEXTO As DataGridTextBoxColumn
        tcTEXTO = New DataGridTextBoxColumn


        Try
            ' Works on the designer-created style, so columns are appended to it; the grid shows
            ' and exports only the fields listed here.
            ts_ = tsCarga

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "ClaveEmpresa"
            tcTEXTO.HeaderText = "Clave Empresa"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Numerodeempleado"
            tcTEXTO.HeaderText = "Numero de empleado"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "RFC"
            tcTEXTO.HeaderText = "RFC"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "TipoEmpleado"
            tcTEXTO.HeaderText = "Tipo Empleado"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Nombre"
            tcTEXTO.HeaderText = "Nombre"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "ApellidoPaterno"
            tcTEXTO.HeaderText = "Apellido Paterno"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "ApellidoMaterno"
            tcTEXTO.HeaderText = "Apellido Materno"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "TipoNomina"
            tcTEXTO.HeaderText = "Tipo Nomina"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Salario"
            tcTEXTO.HeaderText = "Salario"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Calle"
            tcTEXTO.HeaderText = "Calle"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Colonia"
            tcTEXTO.HeaderText = "Colonia"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "FechadeNacimiento"
            tcTEXTO.HeaderText = "Fecha de Nacimiento"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "FechadeContratacion"
            tcTEXTO.HeaderText = "Fecha de Contratación"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "FechadeIngresoPlan"
            tcTEXTO.HeaderText = "Fecha de Ingreso al Plan"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "NumeroCtaBancaria"
            tcTEXTO.HeaderText = "Numero de Cta Bancaria"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Banco"
            tcTEXTO.HeaderText = "Banco"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Plaza_Sucursal"
            tcTEXTO.HeaderText = "Plaza/Sucursal"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "E_mail"
            tcTEXTO.HeaderText = "E-mail"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Clabe"
            tcTEXTO.HeaderText = "Clabe"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "SaldoInicial"
            tcTEXTO.HeaderText = "Saldo Inicial"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Subempresa"
            tcTEXTO.HeaderText = "Subempresa"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            ts_.ReadOnly = True
            ts_.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same scheme as SetTableStyle_, for the movement fields of the other option's result,
    ''' appended to tsCarga2.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Dim ts_ As DataGridTableStyle

        Dim tcTEXTO As DataGridTextBoxColumn
        tcTEXTO = New DataGridTextBoxColumn


        Try
            ts_ = tsCarga2

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "ClaveEmpresa"
            tcTEXTO.HeaderText = "Clave Empresa"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Subempresa"
            tcTEXTO.HeaderText = "Subempresa"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "Numerodeempleado"
            tcTEXTO.HeaderText = "Numero de empleado"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "RFC"
            tcTEXTO.HeaderText = "RFC"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "ClavedeMovimiento"
            tcTEXTO.HeaderText = "Clave de Movimiento"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "ImportedelMovimiento"
            tcTEXTO.HeaderText = "Importe del Movimiento"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "FechadelMovimiento"
            tcTEXTO.HeaderText = "Fecha del Movimiento"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            tcTEXTO = New DataGridTextBoxColumn
            tcTEXTO.MappingName = "TipodePlan"
            tcTEXTO.HeaderText = "Tipo de Plan"
            tcTEXTO.Alignment = HorizontalAlignment.Left
            tcTEXTO.Width = 100
            tcTEXTO.NullText = ""
            ts_.GridColumnStyles.Add(tcTEXTO)

            ts_.ReadOnly = True
            ts_.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub CINICIAL_ACTINVER_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control in tab order, as Tab would.
            Me.ProcessTabKey(True)
        End If

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Filtro As String

        Try

            ' Stops here when no branch is checked in a visible list; validaListas has already
            ' shown the warning.
            If validaListas() = True Then


                ' With branches A and B checked and payroll type N, this returns "sucursal in
                ' ('A','B') and tiponomina = 'N'".
                Filtro = setFiltroSQL()
                NomArchivoXLS = txtPath2.Text.Trim
                ' Removes any earlier workbook at the target path before the new query.
                File.Delete(NomArchivoXLS)

                ' Buttons are disabled during the query, and the Finally block below turns them
                ' back on whether or not it succeeded.
                btnAceptar.Enabled = False
                btnSalir.Enabled = False

                Cursor.Current = Cursors.WaitCursor

                GeneraDatos_(Filtro)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            btnExportar.Enabled = True
            btnAceptar.Enabled = True
            btnSalir.Enabled = True

        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Runs the query picked by cmbOpciones with the branch filter cad, binds the result to the
    ''' matching grid and shows the row count; only option 0 passes the date range, and only the
    ''' other option passes the payroll type.
    ''' </summary>
    Private Sub GeneraDatos_(ByVal cad As String)
        Dim ua As String
        Dim ub As String
        Dim uc As String
        Dim tiponomina As String

        Try

            tiponomina = Me.cmbTipoNomina.SelectedValue

            If cmbOpciones.SelectedIndex = 0 Then
                dgdatos2.Visible = False
                dgDatos.Visible = True

                dtBANCOMER = Nothing
                ' The result is assigned to the field so the grid and the later export read the
                ' same DataTable.
                dtBANCOMER = CLS_LAYOUTS.GetDataACTINVER_FAhorro_(Me.txtempresa.Text.Trim, Me.txtbanco.Text.Trim, Me.txtplaza.Text, Me.txtemail.Text.Trim, Me.txtclabe.Text.Trim, cad, Me.cmbPeriodos.Text.Trim, dtpInicio.Value, dtpFinal.Value, Me.CveEmpresa.Trim)

                dgDatos.DataSource = dtBANCOMER
                Label7.Text = "Registros : " & dtBANCOMER.Rows.Count
            Else
                dgDatos.Visible = False
                dgdatos2.Visible = True

                dtBANCOMER2 = Nothing
                dtBANCOMER2 = CLS_LAYOUTS.GetDataACTINVER_Dispersion_(Me.txtempresa.Text.Trim, Me.txtbanco.Text.Trim, Me.txtplaza.Text, Me.txtemail.Text.Trim, Me.txtclabe.Text.Trim, cad, Me.cmbPeriodos.Text.Trim, tiponomina.Trim, Me.CveEmpresa.Trim)

                dgdatos2.DataSource = dtBANCOMER2
                Label7.Text = "Registros : " & dtBANCOMER2.Rows.Count
            End If


            MessageBox.Show("Informacion seleccionada exitosamente.")
            ' Reached only when the query and binding succeeded; any exception skips it and is
            ' reported below.
            btnExportar.Enabled = True
        Catch ex As Exception
            MessageBox.Show("GeneraDatos_ :" & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        btnAceptar.Enabled = False
        btnSalir.Enabled = False

        Try
            NomArchivoXLS = txtPath2.Text.Trim
            ' An invalid path makes this delete raise an exception, which the Catch below
            ' reports.
            File.Delete(NomArchivoXLS)
            ' The grid exported follows the current option, which matches the grid GeneraDatos_
            ' last filled as long as the option was not changed in between, since changing it
            ' clears that grid.
            If cmbOpciones.SelectedIndex = 0 Then
                ExportaDataGridToExcel(dgDatos)
            Else
                ExportaDataGridToExcel(dgdatos2)
            End If
        Catch ex As Exception
            MessageBox.Show("btnExportar_Click : " & ex.Message)
        Finally
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Writes a grid to a new Excel workbook through late-bound COM: one header row from the column
    ''' styles' HeaderText, then one row per DataTable row, reading each cell by the style's
    ''' MappingName, and saves it to NomArchivoXLS.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim row As DataRow
        Dim iRow As Integer

        ' Index 99 gives room for 100 column styles; a grid with more would fail with an index
        ' error, caught below.
        Dim ColName(99) As String, ColField(99) As String
        Dim Col As Integer, ncol As Integer

        Dim ts_ As DataGridTableStyle
        Dim cs_ As DataGridColumnStyle


        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Passed as the FileFormat argument of SaveAs.
            Dim fileFormat As Long = -4143
            Dim totCol As Integer
            iRow = 1
            Col = 0
            totCol = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                ts_ = Datos.TableStyles(0)
                ' Only columns that have a style are exported, in style order; fields of the
                ' DataTable without a style are left out.
                For Each cs_ In ts_.GridColumnStyles
                    ColName(totCol) = cs_.HeaderText
                    ColField(totCol) = cs_.MappingName
                    totCol += 1
                Next cs_
            End If

            'Inicio Nuevo
            Dim appExcel As Object
            ' Needs Excel installed; creation fails with an exception, caught and shown below.
            appExcel = CreateObject("Excel.Application")
            With appExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                ' Everything below writes to the single sheet of the new workbook.
                .Worksheets(1).Select()
                'Fin Nuevo

                For Col = 0 To totCol - 1
                    ' Excel cells are 1-based, hence Col + 1: with 3 styles the headers fill A1 to
                    ' C1.
                    .Cells(iRow, Col + 1).Value = ColName(Col)
                Next

                iRow += 1

                ' The DataSource must be a DataTable whose columns include every MappingName; a
                ' missing column makes row(ColField(Col)) throw and stops the export.
                For Each row In CType(Datos.DataSource, DataTable).Rows
                    Col = 1
                    ncol = 0

                    For Col = 0 To totCol - 1
                        ' Continuing the example, the first data row fills A2 to C2 and the second
                        ' A3 to C3.
                        .Cells(iRow, Col + 1).Value = row(ColField(Col))
                    Next

                    iRow += 1
                Next

                ' Saves under NomArchivoXLS, which the caller has just set from txtPath2 and
                ' cleared of any old file.
                appExcel.ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=fileFormat, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                appExcel.ActiveWorkbook.Close(True)
                appExcel.Quit()
            End With

            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")
            ' Releases the COM reference after Quit so the Excel process can end.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(appExcel)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & (ex.Message))
        End Try
    End Sub

    Private Sub btnExaminar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar2.Click

        ' Opens the dialog on the current path; a cancel keeps that path.
        sfdDestino.FileName = Me.txtPath2.Text
        sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True

        If sfdDestino.ShowDialog() = DialogResult.OK Then

            Me.txtPath2.Text = sfdDestino.FileName
            NomArchivoXLS = Me.txtPath2.Text

        Else

            NomArchivoXLS = Me.txtPath2.Text

        End If

    End Sub

    ''' <summary>
    ''' Switching options resets the state: the other grid is hidden, the shown grid is cleared,
    ''' export is disabled, and the default output path is set per option.
    ''' </summary>
    Private Sub cmbOpciones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOpciones.SelectedIndexChanged
        If cmbOpciones.SelectedIndex = 0 Then
            dgDatos.Visible = True
            dgdatos2.Visible = False
            txtPath2.Text = "c:\cargainicial.xls"

            dgDatos.DataSource = Nothing
            btnExportar.Enabled = False
            Label7.Text = "Registros : 0"

            ' Dates are enabled only for option 0, the only query that uses them.
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            Label14.Enabled = True
            Label15.Enabled = True

        Else
            dgdatos2.Visible = True
            dgDatos.Visible = False
            txtPath2.Text = "c:\dispersion.xls"

            dgdatos2.DataSource = Nothing
            btnExportar.Enabled = False
            Label7.Text = "Registros : 0"

            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            Label14.Enabled = False
            Label15.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Checks or unchecks every branch at once and refreshes the branch filter.
    ''' </summary>
    Private Sub btnSeleccion1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click
        If sender Is btnSeleccion1 Then
            Me.selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        End If
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The button's first character picks the action: a leading "S", or an empty selection,
        ' checks all.
        Dim todos As String = Mid(boton.Text, 1, 1)

        ' Or evaluates both sides, which is harmless here because both are simple reads.
        If chkList.CheckedItems.Count = 0 Or todos = "S" Then
            Me.CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Me.UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

        If opcion = 1 Then
            ' Calls the branch-list handler directly, because checking items does not raise
            ' SelectedIndexChanged.
            chklSucursales_SelectedIndexChanged(chkList, e)

        End If

    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim ind_ As Integer

        For ind_ = 0 To chkList.Items.Count - 1
            ' Both calls set the same checked state for each index.
            chkList.SetItemCheckState(ind_, CheckState.Checked)
            chkList.SetItemChecked(ind_, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim ind_ As Integer

        For ind_ = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(ind_, CheckState.Unchecked)
            chkList.SetItemChecked(ind_, False)
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds Str from the checked branches, but only after the first filter has been built
    ''' (cargado) and while info is True; info is cleared first because armaCadenaSQL changes the
    ''' selection and raises this event again.
    ''' </summary>
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado = True Then
            If info = True Then
                Cursor.Current = Cursors.WaitCursor
                ' The list is disabled while armaCadenaSQL moves its selection through the checked
                ' items.
                Me.chklSucursales.Enabled = False
                info = False

                Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                chklSucursales.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds "campo in ('v1','v2') And " from the checked items' ValueMember values, doubling each
    ''' single quote so a value cannot end the SQL literal early.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim CadenaSQL As String
        Dim ind_ As Integer

        CadenaSQL = campo & " in " & startChar

        With chkList.CheckedItems
            For ind_ = 0 To .Count - 1
                ' Selecting each checked item is how its SelectedValue is read; each selection
                ' raises SelectedIndexChanged on the list.
                chkList.SelectedItem = .Item(ind_)
                CadenaSQL += "'" & chkList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
            Next

        End With

        ' Drops the trailing comma: "campo in ('A','B'," becomes "campo in ('A','B'".
        CadenaSQL = Mid(CadenaSQL, 1, Len(CadenaSQL) - 1)
        ' Adds the closing character and a trailing " And " so the caller can append more
        ' conditions or strip these five characters.
        CadenaSQL += endChar + " " & "And" + " "
        info = True

        Return CadenaSQL
    End Function

    ''' <summary>
    ''' True when the branch list passes the check in elemenMarcados; other controls are not
    ''' checked.
    ''' </summary>
    Public Function validaListas() As Boolean

        'Sucursal
        If Me.elemenMarcados(Me.chklSucursales, "la(s) Sucursal(es)") = True Then
            Return False
        End If

        Return True

    End Function

    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        ' Only fails when nothing is checked and the list is visible, so a hidden list never
        ' blocks the query.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " + mentext + " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds the WHERE fragment for the query from the checked branches and the payroll type; if
    ''' anything throws, the message is shown, the function returns Nothing and cargado stays False.
    ''' </summary>
    Private Function setFiltroSQL() As String
        Dim Sql As String
        Dim ind As Integer

        Try
            ' Keeps the branch-list handler idle while armaCadenaSQL below changes the list's
            ' selection.
            cargado = False


            Sql = armaCadenaSQL(chklSucursales, "sucursal", "(", ")")
            If Sql <> "" Then
                ' Removes the five characters " And ": "sucursal in ('A') And " becomes "sucursal
                ' in ('A')".
                Sql = Mid(Sql, 1, Len(Sql) - 5)
            End If

            'Modificacion 03/julio/2013
            Dim tiponomina1 As String = Me.cmbTipoNomina.SelectedValue
            ' A missing SelectedValue throws on Trim and is caught below.
            If tiponomina1.Trim <> "" Then
                Sql += " and tiponomina = '" & tiponomina1.ToString.Trim.Replace("'", "''") & "'"
            End If
            'Fin
            cargado = True

            Return Sql

        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" + ex.Message)
        End Try

    End Function

    Private Sub FiltraPeriodos()
        ' Periods depend on both the payroll type and the company; the list must not be empty,
        ' because SelectedIndex = 0 raises an exception on an empty list.
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNominaEmpresa(Me.cmbTipoNomina.SelectedValue, CveEmpresa.Trim)

        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0
    End Sub

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        ' Ignored until FiltraPorEmpresa has run once, since the load sequence calls
        ' FiltraPeriodos itself.
        If lContinua Then
            FiltraPeriodos()

        End If
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored while the initial binding is running; afterwards each company change reloads
        ' payroll types, periods and branches.
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
End Class
End Namespace
