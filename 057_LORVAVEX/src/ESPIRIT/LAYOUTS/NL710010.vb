' Loads a worksheet named nomina from an Excel file into a grid and posts it, through
' CLS_CATALOGOS, as payroll for the chosen company, payroll type and period. On load the catalogs
' cascade: the company list fills the payroll-type list, which fills the period list, and later
' selection changes repeat that cascade once lcontinua is set. Browse picks the file, Load copies
' its rows into dtCARGA, and Accept walks dtCARGA staging concept rows and posting employee keys
' before the period is applied. Only origin index 0 is handled; other indexes make Load, Accept
' and the grid setup do nothing.
Imports ProcLorvavex
Imports System.Type
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System.Data.OleDb
Namespace ESPIRIT.LAYOUTS
Public Class NL710010

    Dim TableStyle1 As New DataGridTableStyle
    ''' <summary>
    ''' Holds the loaded sheet rows; its columns are rebuilt by Registro_Innsist and filled by
    ''' Cargar_Innsist, and Afectar_Innsist reads them by name.
    ''' </summary>
    Dim dtCARGA As New DataTable("Resultado")
    Dim dtPERIODOS As DataTable
    Dim dtEMPRESAS As DataTable
    Dim dtTIPONOMINAS As DataTable
    ''' <summary>
    ''' Stays False until NL710010_Load finishes, so the SelectedIndexChanged handlers ignore the
    ''' events raised while the load sets DataSource and SelectedIndex; the load runs the cascade
    ''' and CreaRegistro itself instead.
    ''' </summary>
    Dim lcontinua As Boolean = False

    ''' <summary>
    ''' Company key of the current selection, set by FiltraTipoNomina and reused by FiltraPeriodos
    ''' and by every posting call.
    ''' </summary>
    Dim _filtroempresa As String
    Dim _filtrotiponomina As String


#Region " Windows Form Designer generated code "
    Private Sub NL710010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales()
        cmbOrigen.SelectedIndex = 0
        btnAceptar.Enabled = False
        btnOtra.Enabled = False
        CreaRegistro()
        lcontinua = True
    End Sub
#End Region

#Region "Procedimientos"

    Private Sub SetCatalogosGenerales()
        ' The company list depends on the user's login; an empty or missing result disables the
        ' selectors through HabilitaDesa and skips the payroll-type cascade.
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtEMPRESAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraTipoNomina()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub FiltraTipoNomina()
        ' SelectedValue is the CLAVE_COMPANIA of the chosen row, because ValueMember is set before
        ' SelectedIndex when the list is filled.
        _filtroempresa = cmbEmpresa.SelectedValue
        dtTIPONOMINAS = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim)
        If Not dtTIPONOMINAS Is Nothing AndAlso dtTIPONOMINAS.Rows.Count > 0 Then
            cmbNomina.DataSource = dtTIPONOMINAS
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPeriodos()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub FiltraPeriodos()
        ' The period list gets no ValueMember, so later code uses cmbPeriodos.Text, the displayed
        ' Periodo value, as the period key.
        _filtrotiponomina = cmbNomina.SelectedValue
        dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodos(_filtroempresa, _filtrotiponomina)
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "Periodo"
            cmbPeriodos.SelectedIndex = 0
            HabilitaDesa(True)
        Else
            HabilitaDesa(False)
        End If
    End Sub


#End Region


    Private Sub NL710010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub 'NL710010_KeyDown

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Dim _origen As Integer = cmbOrigen.SelectedIndex

            ' Only index 0 has a posting routine; any other origin leaves the click with no
            ' effect.
            Select Case _origen
                Case 0
                    Afectar_Innsist()
            End Select
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub 'btnAceptar_Click

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        OpenFileDialog1.FileName = txtPath.Text
        OpenFileDialog1.Filter = "Excel Files (*.xls)|*.xls"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        ' Load is enabled only after a file is confirmed; cancelling keeps the previous path and
        ' button state.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtPath.Text = OpenFileDialog1.FileName
            btnCargar.Enabled = True
        Else
            txtPath.Text = txtPath.Text
        End If
    End Sub

    ''' <summary>
    ''' An empty catalog disables the selectors and the file browser, so no new file can be chosen
    ''' until a catalog returns rows. The company selector stays enabled while companies exist.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor OrElse (Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0)
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        cmbOrigen.Enabled = Valor
        btnExaminar.Enabled = Valor
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then FiltraTipoNomina()

    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lcontinua Then FiltraPeriodos()
    End Sub

    Private Sub cmbOrigen_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrigen.SelectedIndexChanged
        If lcontinua Then CreaRegistro()
    End Sub
    Private Sub CreaRegistro()
        Dim _origen As Integer = cmbOrigen.SelectedIndex

        Select Case _origen
            Case 0
                Registro_Innsist()
        End Select

    End Sub
    Private Sub btnCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargar.Click
        Dim _origen As Integer = cmbOrigen.SelectedIndex

        Select Case _origen
            Case 0
                Cargar_Innsist()
        End Select

    End Sub

    Private Sub btnOtra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtra.Click
        dgDatos.DataSource = Nothing
        txtPath.Text = ""
        btnCargar.Enabled = False
        btnAceptar.Enabled = False
        btnOtra.Enabled = False

        Label6.Visible = False
        Label8.Visible = False
        btnNoExisten.Visible = False

        Label5.Text = "Registros leidos : 0"

        ' Re-querying periods also calls HabilitaDesa, which re-enables the selectors and the
        ' browse button for the next file when the period list has rows.
        FiltraPeriodos()
    End Sub
    ''' <summary>
    ''' Lists what the last posting flagged; the button is shown only when
    ''' ValidaExisteErroresInnsist returned True after Accept.
    ''' </summary>
    Private Sub btnNoExisten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNoExisten.Click
        Try
            Dim report As ReportDocument = New LORVAVEX.NL710010_R
            Dim Visor As New CR_VISOR
            Visor.ReporteLogon(report)
            Visor.crvVisor.ReportSource = report
            Visor.ShowDialog()
        Catch Ex As Exception
            MessageBox.Show("btnNoExisten_Click : " & Ex.Message)
        End Try
    End Sub
#Region "Innsist"

    ''' <summary>
    ''' Shows the loaded rows and their count with thousands separators, so 1234 rows read as 1,234;
    ''' an empty or missing table clears the grid and keeps Accept disabled.
    ''' </summary>
    Private Sub verleidos(ByVal DataT As DataTable)
        Label5.Visible = True
        If Not DataT Is Nothing AndAlso DataT.Rows.Count > 0 Then
            dgDatos.DataSource = DataT
            btnAceptar.Enabled = True
            Label5.Text = "Registros leidos : " & Format(DataT.Rows.Count, "#,##0")
        Else
            dgDatos.DataSource = Nothing
            btnAceptar.Enabled = False
            Label5.Text = "Registros leidos : 0"
        End If

    End Sub
    ''' <summary>
    ''' Left-pads a trimmed key with zeros to six characters by taking only the zeros it is short
    ''' of: for "123" the length is 6 - 3 = 3, Mid$ yields "000" and the result is "000123". A
    ''' six-character key gets a zero-length prefix and is unchanged; a longer one gives Mid$ a
    ''' negative length, which raises an ArgumentException.
    ''' </summary>
    Private Function ConvierteClave(ByVal valor As String) As String
        Dim _new As String = "000000"
        Dim _clave = Mid$(_new, 1, Len(_new) - Len(valor.Trim)) & valor.Trim
        Return _clave.Trim
    End Function
    Private Sub Registro_Innsist()
        ' Clears rows and schema so each origin change starts from an empty table with these eight
        ' columns, which Cargar_Innsist fills and Afectar_Innsist reads by name.
        dtCARGA.Clear()
        dtCARGA.Columns.Clear()

        dtCARGA.Columns.Add("id", GetType(Integer))
        dtCARGA.Columns.Add("clave", GetType(String))
        dtCARGA.Columns.Add("descripcion", GetType(String))
        dtCARGA.Columns.Add("perc_unidad", GetType(String))
        dtCARGA.Columns.Add("perc_importe", GetType(String))
        dtCARGA.Columns.Add("exento", GetType(String))
        dtCARGA.Columns.Add("dedu_unidad", GetType(String))
        dtCARGA.Columns.Add("dedu_importe", GetType(String))

        ' Column styles are cleared first so repeated calls from cmbOrigen changes do not stack
        ' duplicate styles; each style's MappingName matches a dtCARGA column.
        TableStyle1.GridColumnStyles.Clear()

        Dim ts1a As New DataGridTextBoxColumn
        ts1a.HeaderText = "Id"
        ts1a.NullText = ""
        ts1a.Width = 25
        ts1a.MappingName = "id"
        ts1a.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ts1a)

        Dim ts1b As New DataGridTextBoxColumn
        ts1b.HeaderText = "clave"
        ts1b.NullText = ""
        ts1b.Width = 50
        ts1b.MappingName = "clave"
        ts1b.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ts1b)

        Dim ts1c As New DataGridTextBoxColumn
        ts1c.HeaderText = "descripcion"
        ts1c.NullText = ""
        ts1c.Width = 400
        ts1c.MappingName = "descripcion"
        ts1c.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ts1c)

        Dim ts1d As New DataGridTextBoxColumn
        ts1d.HeaderText = "perc_unidad"
        ts1d.NullText = ""
        ts1d.Width = 50
        ts1d.MappingName = "perc_unidad"
        ts1d.Alignment = HorizontalAlignment.Left
        ts1d.Format = "##,##0.00"
        TableStyle1.GridColumnStyles.Add(ts1d)

        Dim ts1e As New DataGridTextBoxColumn
        ts1e.HeaderText = "perc_importe"
        ts1e.NullText = ""
        ts1e.Width = 50
        ts1e.MappingName = "perc_importe"
        ts1e.Alignment = HorizontalAlignment.Left
        ts1e.Format = "##,##0.00"
        TableStyle1.GridColumnStyles.Add(ts1e)

        Dim ts1f As New DataGridTextBoxColumn
        ts1f.HeaderText = "exento"
        ts1f.NullText = ""
        ts1f.Width = 50
        ts1f.MappingName = "exento"
        ts1f.Alignment = HorizontalAlignment.Left
        ts1f.Format = "##,##0.00"
        TableStyle1.GridColumnStyles.Add(ts1f)

        Dim ts1g As New DataGridTextBoxColumn
        ts1g.HeaderText = "dedu_unidad"
        ts1g.NullText = ""
        ts1g.Width = 50
        ts1g.MappingName = "dedu_unidad"
        ts1g.Alignment = HorizontalAlignment.Left
        ts1g.Format = "##,##0.00"
        TableStyle1.GridColumnStyles.Add(ts1g)

        Dim ts1h As New DataGridTextBoxColumn
        ts1h.HeaderText = "dedu_importe"
        ts1h.NullText = ""
        ts1h.Width = 50
        ts1h.MappingName = "dedu_importe"
        ts1h.Alignment = HorizontalAlignment.Left
        ts1h.Format = "##,##0.00"
        TableStyle1.GridColumnStyles.Add(ts1h)


    End Sub

    Private Sub Cargar_Innsist()
        Try
            ' Lets the form repaint before the file is read, since the read runs on the UI thread.
            Application.DoEvents()

            ' Only rows are cleared here; the column layout from Registro_Innsist is kept and must
            ' already exist.
            dtCARGA.Clear()

            Dim Cfg As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim MyConnection As OleDbConnection
            Dim MyCommand As OleDbDataAdapter
            Dim DtSource As DataSet

            ' Jet 4.0 with Excel 8.0 reads .xls workbooks, matching the browse filter; with no HDR
            ' setting the provider treats the sheet's first row as column names, so data starts on
            ' the second row.
            MyConnection = New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0; data source=" & txtPath.Text.Trim & "; Extended Properties=Excel 8.0;")
            ' The workbook must contain a sheet named nomina; otherwise Fill throws and the
            ' handler below reports the message.
            MyCommand = New OleDbDataAdapter("select * from [nomina$]", MyConnection)
            DtSource = New DataSet()
            MyCommand.Fill(DtSource, "Excel")

            MyConnection.Close()

            Dim tampo As DataRow
            Dim procesados As Integer = 0
            ' Cells are copied by position, so the sheet needs at least seven columns in the order
            ' clave, descripcion, perc_unidad, perc_importe, exento, dedu_unidad, dedu_importe;
            ' empty cells arrive as DBNull. The id is a 1-based counter in sheet order, shown
            ' later in progress and error messages.
            For Each tampo In DtSource.Tables("Excel").Rows
                procesados += 1

                Dim rowins As DataRow = dtCARGA.NewRow
                rowins("id") = procesados
                rowins("clave") = tampo(0)
                rowins("descripcion") = tampo(1)
                rowins("perc_unidad") = tampo(2)
                rowins("perc_importe") = tampo(3)
                rowins("exento") = tampo(4)
                rowins("dedu_unidad") = tampo(5)
                rowins("dedu_importe") = tampo(6)

                dtCARGA.Rows.Add(rowins)

            Next tampo

            verleidos(dtCARGA)
            btnAceptar.Enabled = dtCARGA.Rows.Count > 0
            btnOtra.Enabled = True
        Catch ex As Exception
            MessageBox.Show("Cargar_Innsist: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks dtCARGA in id order with a two-flag state machine. A blank-clave row advances the
    ''' flags; a keyed row read right after one blank row becomes the employee key, and any other
    ''' keyed row is a concept line sent to CargaNominaTMPInnsist. When a second blank row follows a
    ''' recorded key, the key is posted with its zero-padded form through CargaNominaInnsist and the
    ''' flags reset. Example: blank, 123, blank, P01 posts employee 123 as 000123 at row 3, then
    ''' stages concept P01 at row 4.
    ''' </summary>
    Private Sub Afectar_Innsist()
        Dim drCARGA As DataRow
        Dim oCli As New CLS_CATALOGOS
        Dim _linea As Integer
        Dim _terminado As Boolean = False
        Try
            btnAceptar.Enabled = False
            btnCargar.Enabled = False
            btnOtra.Enabled = False
            Label6.Visible = True
            Label8.Visible = True

            Dim isfirst As Boolean = False
            Dim issecon As Boolean = False

            Dim _EmpleadoClave As String

            Dim _linea2 As Integer = 0

            ' The Innsist work area is initialised once, before any row is staged or posted.
            oCli.InicializaInnsist()

            For Each drCARGA In dtCARGA.Rows
                With oCli
                    _linea = drCARGA("id")

                    Label6.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    .linea = _linea

                    If Not IsDBNull(drCARGA("clave")) Then
                        If isfirst = True And issecon = False Then
                            .CveTrabajador = drCARGA("clave")
                            .DesConcepto = drCARGA("descripcion")
                        Else
                            .CveConcepto = drCARGA("clave")
                            .DesConcepto = drCARGA("descripcion")
                            ' CDbl on an empty amount cell (DBNull) throws, which aborts the whole
                            ' run through the Catch below and shows this row's id.
                            .Perc_Unidad = CDbl(drCARGA("perc_unidad"))
                            .Perc_Importe = CDbl(drCARGA("perc_importe"))
                            .Exento = CDbl(drCARGA("exento"))
                            .Dedu_Unidad = CDbl(drCARGA("dedu_unidad"))
                            .Dedu_Importe = CDbl(drCARGA("dedu_importe"))

                            ' A True result means the staging call failed; Return still runs the
                            ' Finally block, which re-enables Accept because _terminado is False.
                            If .CargaNominaTMPInnsist = True Then
                                MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return

                            End If
                        End If
                    Else
                        ' isfirst and issecon are cleared after an employee is posted, or when a
                        ' block closes with no keyed row in it.
                        If isfirst = False And issecon = False Then
                            isfirst = True
                            .CveTrabajador = ""
                        ElseIf isfirst = True And issecon = False Then
                            issecon = True
                            If .CveTrabajador.Trim = "" Then
                                isfirst = False
                                issecon = False
                            End If
                        End If
                        ' Posting uses the description from the employee's keyed row and the
                        ' period shown in cmbPeriodos; _linea2 counts employees posted so far,
                        ' separately from row ids.
                        If isfirst And issecon And Not .CveTrabajador.Trim = "" Then


                            _EmpleadoClave = ConvierteClave(.CveTrabajador.Trim)

                            _linea2 += 1
                            Label8.Text = "Empleados : " & Format(_linea2, "#,##0")


                            If .CargaNominaInnsist(.CveTrabajador.Trim, _EmpleadoClave.Trim, _filtroempresa.Trim, cmbPeriodos.Text.Trim, .DesConcepto.Trim) = True Then
                                MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return
                            End If

                            isfirst = False
                            issecon = False
                            .CveTrabajador = ""
                        End If
                    End If


                End With
            Next
            ' Called once after the loop, with the company, period text and payroll type chosen on
            ' screen; the error report button then shows only if ValidaExisteErroresInnsist
            ' returns True.
            oCli.AfectaNomiActInnsist(_filtroempresa.Trim, cmbPeriodos.Text.Trim, _filtrotiponomina.Trim)
            btnNoExisten.Visible = CLS_CATALOGOS.ValidaExisteErroresInnsist

            Label3.Visible = False
            btnAceptar.Enabled = False
            _terminado = True
            MessageBox.Show("Carga Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' _linea holds the id of the row being processed when the exception occurred, or 0 if
            ' it came before the first row.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success, failure and early Return: Accept stays enabled for a retry unless
            ' the run finished, while Load and Another file are always re-enabled.
            btnAceptar.Enabled = Not _terminado
            btnCargar.Enabled = True
            btnOtra.Enabled = True
        End Try
    End Sub
#End Region


End Class
End Namespace
