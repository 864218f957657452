' Lets the user pick a report mode, a time range and a set of checked concepts, then runs one of
' two stored procedures and shows the resulting table in a DataGrid that can be exported to Excel.
' Radio-button and combo handlers store the report code (tipo_rpt) and the bimester key (bimestre)
' in form fields. btnReporte_Click validates the input and turns the checked list items into SQL
' fragments in seleccion_mesBimAnio and conceptos. SetAcumulados then reads those fields and the
' controls, picks the procedure for the active mode, and binds the result. The Load handler must
' run first, because it fills the catalogs and list sources and sets the current year and
' bimester.
#Region "Importaciones"
Imports System.Data
Imports System.Data.SqlClient
Imports ConsoftPresentation
Imports Espirit
Imports Procnasa.MOD_GLOBAL
#End Region
Public Class NR9W0012
    Inherits System.Windows.Forms.Form
#Region "Varibles a Nivel Formulario"
    ''' <summary>
    ''' Result of the last query; it is bound to dgDatos, and the export reads it back through the
    ''' grid's DataSource.
    ''' </summary>
    Dim dtACUMULADOS As DataTable
    Dim dtPERIODOS As DataTable
    Dim dtCONCEPTOS As DataTable
    Dim dtMESES As DataTable
    Dim dtBIMESTRES As DataTable
    Dim tipo_rpt As String
    Dim bimestre As String
    ''' <summary>
    ''' Comma-joined Valor strings of the checked months or bimesters, or the literal "anual" for
    ''' the yearly report.
    ''' </summary>
    Dim seleccion_mesBimAnio As String
    Dim conceptos As String
    ''' <summary>
    ''' Toggle states for the two select-all buttons; seleccionarTodo returns the flipped value,
    ''' which is stored back here.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    Dim lSeleccionado2 As Boolean = False
#End Region

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Catalogs are loaded before the month and bimester defaults are set. Month index is the
    ''' current month minus one (March gives 2), so cmbMes must list the months in calendar order.
    ''' </summary>
    Private Sub NR9W0012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        pnlMesBimAnio.Visible = False
        pnlMesBimAnio.SendToBack()
        cmbMes.SelectedIndex = Date.Now.Month - 1
        ' Setting cmbBimestre.SelectedIndex here fires cmbBimestre_SelectedIndexChanged, so
        ' bimestre already holds a value before the first report.
        setAnioBimestre()
    End Sub

    Private Sub NR9W0012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'Para evitar el pitido de windows
        If e.KeyCode = Keys.Enter Then
            ' Moves focus to the next control in tab order, so Enter acts like Tab.
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Switches between the concept report and the month/bimester/year report. Checking
    ''' rbPeriodoActual or rbMensual here raises rbs_CheckedChanged, which updates tipo_rpt and the
    ''' enabled inputs for the new mode.
    ''' </summary>
    Private Sub rbsRPT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbConceptos.CheckedChanged, rbMesBimAnio.CheckedChanged
        If rbConceptos.Checked Then
            rbPeriodoActual.Enabled = True
            rbPeriodosAnteriores.Enabled = True
            rbFiniquitos.Enabled = True
            rbPeriodoActual.Checked = True
            pnlMesBimAnio.Visible = False
            pnlMesBimAnio.SendToBack()
        ElseIf rbMesBimAnio.Checked Then
            rbPeriodoActual.Enabled = False
            rbPeriodosAnteriores.Enabled = False
            rbFiniquitos.Enabled = False
            rbMensual.Checked = True
            pnlMesBimAnio.Visible = True
            ' The panel is shown and brought to the front only in month/bimester/year mode, where
            ' it covers the concept-mode controls.
            pnlMesBimAnio.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' The first checked option in the ElseIf chain decides tipo_rpt and which inputs are enabled.
    ''' Each option enables only the inputs that SetAcumulados and ValidaDatos use for its code.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPeriodoActual.CheckedChanged, rbPeriodosAnteriores.CheckedChanged, rbMensual.CheckedChanged, rbBimestral.CheckedChanged, rbAnual.CheckedChanged

        If rbPeriodoActual.Checked Then
            tipo_rpt = "P"
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = False
            cmbBimestre.Enabled = False
            txtAnio.Enabled = False
        ElseIf rbPeriodosAnteriores.Checked Then
            tipo_rpt = "PA"
            cmbPeriodos.Enabled = True
            cmbMes.Enabled = False
            cmbBimestre.Enabled = False
            txtAnio.Enabled = False
        ElseIf rbMensual.Checked Then
            tipo_rpt = "M"
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = True
            cmbBimestre.Enabled = False
            txtAnio.Enabled = True
            lstMesBimAnio.Enabled = True
            btnSeleccionar1.Enabled = True
            ' Rebinds lstMesBimAnio to the month table; the bimestral branch binds it to the
            ' bimester table instead.
            SetMesBim()
        ElseIf rbBimestral.Checked Then
            tipo_rpt = "B"
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = False
            cmbBimestre.Enabled = True
            txtAnio.Enabled = True
            lstMesBimAnio.Enabled = True
            btnSeleccionar1.Enabled = True
            SetMesBim()
        ElseIf rbAnual.Checked Then
            tipo_rpt = "A"
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = False
            cmbBimestre.Enabled = False
            txtAnio.Enabled = True
            ' A yearly report needs no month or bimester choice, so the list and its select-all
            ' button are disabled and btnReporte_Click sends "anual".
            lstMesBimAnio.Enabled = False
            btnSeleccionar1.Enabled = False
        ElseIf rbFiniquitos.Checked Then
            tipo_rpt = "F"
            cmbPeriodos.Enabled = False
            cmbMes.Enabled = True
            cmbBimestre.Enabled = False
            txtAnio.Enabled = True
            ' SetMesBim changes the list source only for the monthly and bimestral options, so
            ' here the list keeps whatever source it had.
            SetMesBim()
        End If

    End Sub

    Private Sub cmbBimestre_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBimestre.SelectedIndexChanged
        ' Index 0 to 5 maps to the same "bimestre_N" keys as the Valor column of dtBIMESTRES. Any
        ' other index, including -1, leaves bimestre and the label unchanged.
        Select Case cmbBimestre.SelectedIndex
            Case 0
                lblBimestre.Text = "Enero - Febrero"
                bimestre = "bimestre_1"
            Case 1
                lblBimestre.Text = "Marzo - Abril"
                bimestre = "bimestre_2"
            Case 2
                lblBimestre.Text = "Mayo - Junio"
                bimestre = "bimestre_3"
            Case 3
                lblBimestre.Text = "Julio - Agosto"
                bimestre = "bimestre_4"
            Case 4
                lblBimestre.Text = "Septiembre - Octubre"
                bimestre = "bimestre_5"
            Case 5
                lblBimestre.Text = "Noviembre - Diciembre"
                bimestre = "bimestre_6"
        End Select
    End Sub

    ''' <summary>
    ''' Allowed digits depend only on how many characters are already typed, not on the caret
    ''' position. The first must be 1 or 2, then 9 after "1" or 0 after "2", then 7-9 after "19" or
    ''' any digit after "20", then any digit. Typed years therefore run from 1970 to 2099, and once four
    ''' characters are present only backspace gets through.
    ''' </summary>
    Private Sub txtAnio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnio.KeyPress
        ' Holds the characters allowed as the next key. It stays Nothing when no case matches
        ' (four or more characters typed), so SoloNumeros rejects every key except backspace.
        Dim ano As String = Nothing
        Dim keyascii As Short

        Select Case txtAnio.Text.Length()
            Case 0
                ano = "12"
            Case 1
                If txtAnio.Text = "1" Then
                    ano = "9"
                ElseIf txtAnio.Text = "2" Then
                    ano = "0"
                End If
            Case 2
                If txtAnio.Text = "19" Then
                    ano = "789"
                ElseIf txtAnio.Text.Length = 2 And txtAnio.Text = "20" Then
                    ano = "1234567890"
                End If
            Case 3
                ano = "1234567890"
        End Select

        keyascii = CShort(Asc(e.KeyChar))
        ' The key code is passed as a Short, and SoloNumeros returns 0 when the key is not
        ' allowed.
        keyascii = SoloNumeros(keyascii, CType(sender, TextBox).Text, ano)

        If keyascii = 0 Then
            ' Marking the event handled keeps the rejected character out of the text box.
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, btnSeleccionar2.Click
        If sender Is btnSeleccionar1 Then
            ' The Boolean is passed ByVal, so the flipped state must be assigned back to keep the
            ' next click toggling correctly.
            lSeleccionado = seleccionarTodo(lstMesBimAnio, btnSeleccionar1, lSeleccionado)
        ElseIf sender Is btnSeleccionar2 Then
            lSeleccionado2 = seleccionarTodo(lstConceptos, btnSeleccionar2, lSeleccionado2)
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Try
            If ValidaDatos() Then
                ' The form is disabled while the query runs, and the Finally block enables it
                ' again whatever the outcome, including failed validation.
                Me.Enabled = False

                If rbConceptos.Checked Then
                    conceptos = armaCadenaSQL(lstConceptos, " AND (C.cve93 IN (", "'")
                ElseIf rbMesBimAnio.Checked Then
                    If rbMensual.Checked Or rbBimestral.Checked Then
                        ' No prefix and no quote character here, so checking February and March
                        ' gives "febrero,marzo", taken from the Valor column.
                        seleccion_mesBimAnio = armaCadenaSQL(lstMesBimAnio, "", "")
                    Else
                        seleccion_mesBimAnio = "anual"
                    End If
                    ' The month/bimester procedure receives the same kind of condition, but on
                    ' column CLAVE_CONCEPTO instead of C.cve93.
                    conceptos = armaCadenaSQL(lstConceptos, " AND (CLAVE_CONCEPTO IN (", "'")
                End If
                ' Closes both parentheses opened by the prefix passed to armaCadenaSQL.
                conceptos &= "))"
                SetAcumulados()
            End If
        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Exports whatever is currently bound to dgDatos; after an empty result the DataSource is
        ' Nothing and the export only shows a warning.
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Loads the period and concept catalogs and builds the month and bimester tables, then binds
    ''' the combo and checked list. Setting SelectedIndex to Count - 1 selects the last period, or
    ''' -1 (no selection) when the catalog is empty.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtPERIODOS = CLS_PERIODO.GetCatalogoPeriodosFromBook_()
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptos

        SetTablasMesBim()

        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = cmbPeriodos.Items.Count - 1

        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        ' armaCadenaSQL reads CLAVE_CONCEPTO through SelectedValue, so this ValueMember determines
        ' the keys placed in the IN list.
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"
    End Sub

    ''' <summary>
    ''' Runs the query for the active mode and binds its result. The export button is enabled only
    ''' when rows come back.
    ''' </summary>
    Private Sub SetAcumulados()
        Dim objDataGridTableStyle As New DataGridTableStyle

        ' Clears old styles so the style added below is always TableStyles(0), which
        ' ExportaDataGridToExcel reads for headers and field names.
        dgDatos.TableStyles.Clear()

        If rbConceptos.Checked Then
            ' Every argument is read from the controls whatever tipo_rpt is, so the stored
            ' procedure must ignore the ones it doesn't use. CInt throws on an empty year box, and
            ' btnReporte_Click shows that error.
            dtACUMULADOS = GetAcumuladosXConcepto(tipo_rpt, CInt(txtAnio.Text), cmbMes.Text.Trim.ToLower, bimestre, cmbPeriodos.Text.Trim, conceptos)
        ElseIf rbMesBimAnio.Checked Then
            dtACUMULADOS = GetAcumuladosXMesBimAnio(tipo_rpt, CInt(txtAnio.Text), seleccion_mesBimAnio, conceptos)
        End If

        If dtACUMULADOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtACUMULADOS

            btnExportar.Enabled = True
            dgDatos.Select(0)
            ' An empty style is added after binding. Export then takes its columns from this
            ' style's GridColumnStyles.
            dgDatos.TableStyles.Add(objDataGridTableStyle)
        Else
            dgDatos.DataSource = Nothing

            btnExportar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds two small lookup tables with a display text (Descripcion) and the value sent to the
    ''' server (Valor). The bimester values match the keys set in cmbBimestre_SelectedIndexChanged.
    ''' </summary>
    Private Sub SetTablasMesBim()
        dtMESES = New DataTable
        dtBIMESTRES = New DataTable

        Dim dcDescripcionMes As New DataColumn("Descripcion")
        dcDescripcionMes.DataType = GetType(String)
        dtMESES.Columns.Add(dcDescripcionMes)
        Dim dcValorMes As New DataColumn("Valor")
        dcValorMes.DataType = GetType(String)
        dtMESES.Columns.Add(dcValorMes)

        Dim dcDescripcionBim As New DataColumn("Descripcion")
        dcDescripcionBim.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dcDescripcionBim)
        Dim dcValorBim As New DataColumn("Valor")
        dcValorBim.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dcValorBim)

        Dim dr As DataRow

        dr = dtMESES.NewRow
        dr("Descripcion") = "Enero"
        dr("Valor") = "Enero"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Febrero"
        dr("Valor") = "febrero"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Marzo"
        dr("Valor") = "marzo"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Abril"
        dr("Valor") = "abril"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Mayo"
        dr("Valor") = "mayo"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Junio"
        dr("Valor") = "junio"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Julio"
        dr("Valor") = "julio"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Agosto"
        dr("Valor") = "agosto"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Septiembre"
        dr("Valor") = "septiembre"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Octubre"
        dr("Valor") = "octubre"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Noviembre"
        dr("Valor") = "noviembre"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow
        dr("Descripcion") = "Diciembre"
        dr("Valor") = "diciembre"
        dtMESES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow
        dr("Descripcion") = "Bimestre 1"
        dr("Valor") = "bimestre_1"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow
        dr("Descripcion") = "Bimestre 2"
        dr("Valor") = "bimestre_2"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow
        dr("Descripcion") = "Bimestre 3"
        dr("Valor") = "bimestre_3"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow
        dr("Descripcion") = "Bimestre 4"
        dr("Valor") = "bimestre_4"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow
        dr("Descripcion") = "Bimestre 5"
        dr("Valor") = "bimestre_5"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow
        dr("Descripcion") = "Bimestre 6"
        dr("Valor") = "bimestre_6"
        dtBIMESTRES.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Binds the month or bimester table to the checked list. Any other option leaves the current
    ''' source, while the display and value members are reset every time.
    ''' </summary>
    Private Sub SetMesBim()
        If rbMensual.Checked Then
            lstMesBimAnio.DataSource = dtMESES
        ElseIf rbBimestral.Checked Then
            lstMesBimAnio.DataSource = dtBIMESTRES
        End If

        lstMesBimAnio.DisplayMember = "Descripcion"
        lstMesBimAnio.ValueMember = "Valor"
    End Sub

    ''' <summary>
    ''' Copies the grid's bound table into a new Excel workbook through late-bound COM automation.
    ''' Headers and field names come from the first table style. The Headers and Fields arrays hold
    ''' indexes 0 to 200, and any extra column ends in the Catch block.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim Hoja As Object
        Dim Fila, Columna, ColumnasTotales As Integer
        Dim Headers(200) As String
        Dim Fields(200) As String
        Dim objDataGridColumnStyle As DataGridColumnStyle
        Dim Registro As DataRow
        Dim objDataGridTableStyle As DataGridTableStyle
        Dim Contador As Integer

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Excel cells are 1-based: row 1 holds the headers and data starts on row 2, while the
            ' column index is shifted by one.
            Fila = 1
            Columna = 0
            ColumnasTotales = 0
            If Datos.TableStyles(0) Is Nothing = False Then
                objDataGridTableStyle = Datos.TableStyles(0)
                For Each objDataGridColumnStyle In objDataGridTableStyle.GridColumnStyles
                    Headers(ColumnasTotales) = objDataGridColumnStyle.HeaderText
                    Fields(ColumnasTotales) = objDataGridColumnStyle.MappingName
                    ColumnasTotales += 1
                Next
            End If
            ' Starts Excel by its COM ProgID, so Excel must be installed. Hoja is late-bound, so
            ' every member call on it is resolved at run time.
            Hoja = CreateObject("Excel.Application")
            With Hoja
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For Columna = 0 To ColumnasTotales - 1
                    .Cells(Fila, Columna + 1).Value = Headers(Columna)
                Next
                Fila += 1
                ' The DataSource is cast to DataTable, which SetAcumulados guarantees by binding
                ' dtACUMULADOS. Each cell is read by the style's MappingName.
                For Each Registro In CType(Datos.DataSource, DataTable).Rows
                    Columna = 1
                    Contador = 0
                    For Columna = 0 To ColumnasTotales - 1
                        .Cells(Fila, Columna + 1).Value = Registro(Fields(Columna))
                    Next
                    Fila += 1
                Next
                ' Excel is made visible only after every cell is written. On error the Catch quits
                ' the hidden instance without prompts.
                .Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If Hoja IsNot Nothing Then
                Try
                    Hoja.DisplayAlerts = False
                    Hoja.Quit()
                Catch
                End Try
            End If
        Finally
            If Hoja IsNot Nothing Then
                ' Releases the COM reference in every path; when the export succeeds, the visible
                ' Excel stays open for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Hoja)
            End If
        End Try

    End Sub

    'Regresa la cadena con las claves seleccionadas en el check list box, en formato sql para condicion de IN.
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String, ByVal caracter As String) As String
        ' Starts as a single space, which is returned unchanged when nothing is checked.
        Dim Cadena As String = " "
        Dim Marca As Integer

        If clb.CheckedItems.Count > 0 Then

            Cadena = campo
            With clb.CheckedItems

                For Marca = 0 To .Count - 1
                    ' Selecting each checked item is how its ValueMember value is read through
                    ' SelectedValue, so the list's selection is left on the last checked item.
                    clb.SelectedItem = .Item(Marca)
                    Cadena = Cadena & caracter & clb.SelectedValue.ToString.Trim & caracter & ","
                Next
                ' Drops the trailing comma left by the loop: "'A1','B2'," becomes "'A1','B2'".
                Cadena = Mid(Cadena, 1, Len(Cadena) - 1)
            End With
        End If

        Return Cadena
    End Function
    ''' <summary>
    ''' Writes the current year into txtAnio and selects the bimester containing today. October, for
    ''' example, falls under Case 9, 10 and selects index 4, which is bimester 5.
    ''' </summary>
    Public Function setAnioBimestre()
        txtAnio.Text = Date.Now.Year
        Select Case Date.Now.Month
            Case 1, 2 'Bimestre 1 
                cmbBimestre.SelectedIndex = 0
            Case 3, 4 'Bimestre 2 
                cmbBimestre.SelectedIndex = 1
            Case 5, 6 'Bimestre 3 
                cmbBimestre.SelectedIndex = 2
            Case 7, 8 'Bimestre 4 
                cmbBimestre.SelectedIndex = 3
            Case 9, 10 'Bimestre 5 
                cmbBimestre.SelectedIndex = 4
            Case 11, 12 'Bimestre 6
                cmbBimestre.SelectedIndex = 5
        End Select
    End Function
    ''' <summary>
    ''' Flips the given state, applies it to every item in the list, and relabels the button for the
    ''' next click. The new state is returned because the argument is ByVal.
    ''' </summary>
    Public Function seleccionarTodo(ByVal clb As CheckedListBox, ByVal btn As Button, ByVal lseleccion As Boolean) As Boolean
        Dim i As Integer
        lseleccion = Not lseleccion
        For i = 0 To clb.Items.Count - 1
            clb.SetItemChecked(i, lseleccion)
        Next
        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If
        Return lseleccion
    End Function

    ''' <summary>
    ''' Runs the concept stored procedure with a 500-second command timeout. On any error it shows
    ''' the message and returns an empty DataTable, so SetAcumulados clears the grid and disables
    ''' export.
    ''' </summary>
    Private Function GetAcumuladosXConcepto(ByVal TipoRPT As String, ByVal Anio As Integer, ByVal Mes As String, ByVal Bimestre As String, ByVal Periodo As String, ByVal Conceptos As String) As DataTable
        Dim cmdCommand As SqlCommand
        Dim cnConnection As SqlConnection
        Dim daDataAdapter As SqlDataAdapter
        Dim dtDataTable As New DataTable

        Try
            cnConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnConnection.Open()
            cmdCommand = New SqlCommand
            With cmdCommand
                .Connection = cnConnection
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_RPT_AcumuladosxConcepto_Norberex"
                ' The argument values are sent unchanged, including a Nothing bimestre or period,
                ' and the conceptos fragment is passed as plain text to the procedure.
                .Parameters.Add("@tipo_rpt", TipoRPT)
                .Parameters.Add("@anio", Anio)
                .Parameters.Add("@mes", Mes)
                .Parameters.Add("@bimestre", Bimestre)
                .Parameters.Add("@periodo", Periodo)
                .Parameters.Add("@conceptos", Conceptos)
            End With
            daDataAdapter = New SqlDataAdapter(cmdCommand)
            daDataAdapter.Fill(dtDataTable)

            Return dtDataTable
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXConcepto : " & ex.Message)
            Return New DataTable
        Finally
            If cnConnection IsNot Nothing Then cnConnection.Close()
            If cmdCommand IsNot Nothing Then cmdCommand.Dispose()
            dtDataTable.Dispose()
            If daDataAdapter IsNot Nothing Then daDataAdapter.Dispose()
            If cnConnection IsNot Nothing Then cnConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetAcumuladosXConcepto, with the month/bimester/year procedure. Seleccion
    ''' carries the comma-joined Valor list or "anual".
    ''' </summary>
    Private Function GetAcumuladosXMesBimAnio(ByVal TipoRPT As String, ByVal Anio As Integer, ByVal Seleccion As String, ByVal Conceptos As String) As DataTable
        Dim cmdCommand As SqlCommand
        Dim cnConnection As SqlConnection
        Dim daDataAdapter As SqlDataAdapter
        Dim dtDataTable As New DataTable

        Try
            cnConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnConnection.Open()
            cmdCommand = New SqlCommand
            With cmdCommand
                .Connection = cnConnection
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "[sp_RPT_AcumuladosxMesBimAnio]"
                .Parameters.Add("@tipo_rpt", TipoRPT)
                .Parameters.Add("@anio", Anio)
                .Parameters.Add("@seleccion", Seleccion)
                .Parameters.Add("@conceptos", Conceptos)
            End With
            daDataAdapter = New SqlDataAdapter(cmdCommand)
            daDataAdapter.Fill(dtDataTable)

            Return dtDataTable
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXMesBimAnio : " & ex.Message)
            Return New DataTable
        Finally
            If cnConnection IsNot Nothing Then cnConnection.Close()
            If cmdCommand IsNot Nothing Then cmdCommand.Dispose()
            dtDataTable.Dispose()
            If daDataAdapter IsNot Nothing Then daDataAdapter.Dispose()
            If cnConnection IsNot Nothing Then cnConnection.Dispose()
        End Try
    End Function

    'Function que valida los Keyprees del control de texto que recibe
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short

        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
        Else
            If InStr(ano, Chr(KeyAscii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = KeyAscii
            End If
        End If

    End Function

    'Valida datos requeridos para generación del reporte
    Public Function ValidaDatos() As Boolean

        ValidaDatos = False

        If Not rbPeriodoActual.Checked And Not rbPeriodosAnteriores.Checked Then
            If txtAnio.Text.Length < 4 Then
                MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If
        End If

        If rbMesBimAnio.Checked And (rbMensual.Checked Or rbBimestral.Checked) Then
            If lstMesBimAnio.CheckedItems.Count = 0 Then
                MessageBox.Show("Debe seleccionar un Mes o Bimestre", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If
        End If

        If lstConceptos.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un concepto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        ValidaDatos = True

    End Function

End Class
