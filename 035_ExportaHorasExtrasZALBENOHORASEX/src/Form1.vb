' Imports overtime figures from an Excel sheet, checks them against the company's worker records,
' and writes them as header and detail documents (dbENC196/dbDET196), logging each step. On load,
' the form builds the in-memory table schemas and fills the company combo. FiltraporEmpresa then
' sets FiltroEmpresa, the payroll combo, the period and fiscal-year labels (through
' FiltraPeriodos) and the screen lock (TomaBloqueos). Accept runs CargaTemporal, which must
' succeed before llenaTablaExcel builds the form-level tables. Export reads those same tables, so
' it has to follow a successful Accept for the same file, company and period.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02
Imports Microsoft.VisualBasic.CompilerServices
Public Class Form1

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#Region " Inicio "


    ''' <summary>
    ''' One row per sheet row whose worker is active and whose week is present. It is bound to
    ''' DataGrid1 through TableStyle1, and Exporta reads it per worker to build the detail rows.
    ''' </summary>
    Dim dt As New DataTable("Resultado")
    ''' <summary>
    ''' One row per rejected sheet row, holding its key, week and reason. If it has any rows, export
    ''' asks for confirmation. It is handed to Form3 as dtEGeneral, and its distinct keys become
    ''' dtTrabajadoresError.
    ''' </summary>
    Dim dtE As New DataTable("ResultadoE")
    ''' <summary>
    ''' A single-row table of week-split totals for active workers, handed to Form3 as dtT;
    ''' dtTotalesError has the same shape for workers whose cve343 is 'NO'.
    ''' </summary>
    Dim dtTotales As New DataTable("Totales")
    Dim dtTotalesError As New DataTable("TotalesError")
    ''' <summary>
    ''' Distinct Clave values from the sheet, built by GroupByTrabajadores. Exporta walks this list
    ''' and skips any key that also appears in dtTrabajadoresError.
    ''' </summary>
    Dim dtTrabajadores As New DataTable("Trabajadores")
    Dim dtTrabajadoresError As New DataTable("TrabajadoresError")
    ''' <summary>
    ''' Distinct sheet weeks, kept as text. llenaTablaExcel uses them to sum each worker's rows week
    ''' by week.
    ''' </summary>
    Dim dtSemanas As New DataTable("Semanas")
    ''' <summary>
    ''' Per-key sums, over all weeks, for keys that have errors and no cve343 = 'NO' row in dbENC77.
    ''' </summary>
    Dim dtTotalesTrabNoExisten As New DataTable("TrabNoExisten")
    Dim TableStyle1 As New DataGridTableStyle
    Dim dtCOMPANIAS As DataTable
    Dim dtTIPOSNOMINA As DataTable
#End Region

#Region " Load "

    ''' <summary>
    ''' Order matters here: the schemas and grid style must exist before any fill. lcontinua becomes
    ''' True only after the first FiltraporEmpresa. This stops the SelectedIndexChanged handlers,
    ''' fired by setting DataSource and SelectedIndex, from filtering before the form is ready.
    ''' </summary>
    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Show()
        gPARAMS02.LoadParametrosSistema()
        ' Export stays disabled until CargaTemporal validates a file without errors.
        btnexportar.Enabled = False
        dt.Columns.Add("Clave", System.Type.GetType("System.String"))
        dt.Columns.Add("Nombre", System.Type.GetType("System.String"))
        ' Semana is Int32 here but String in dtE and dtSemanas. A null week can therefore be
        ' stored in the error table, while dt only ever receives rows whose week is present.
        dt.Columns.Add("Semana", System.Type.GetType("System.Int32"))
        dt.Columns.Add("TiempoExtra", System.Type.GetType("System.Double"))
        dt.Columns.Add("Descansos", System.Type.GetType("System.Double"))
        dt.Columns.Add("Festivos", System.Type.GetType("System.Double"))
        dt.Columns.Add("HorasNoc", System.Type.GetType("System.Double"))

        dtE.Columns.Add("Clave", System.Type.GetType("System.String"))
        dtE.Columns.Add("Semana", System.Type.GetType("System.String"))
        dtE.Columns.Add("Error", System.Type.GetType("System.String"))

        dtTotalesError.Columns.Add("HorasDobles", System.Type.GetType("System.Double"))
        dtTotalesError.Columns.Add("HorasTriples", System.Type.GetType("System.Double"))
        dtTotalesError.Columns.Add("Descansos", System.Type.GetType("System.Double"))
        dtTotalesError.Columns.Add("Festivos", System.Type.GetType("System.Double"))
        dtTotalesError.Columns.Add("TurnosDobles", System.Type.GetType("System.Double"))
        dtTotalesError.Columns.Add("HorasNoc", System.Type.GetType("System.Double"))

        dtTotales.Columns.Add("HorasDobles", System.Type.GetType("System.Double"))
        dtTotales.Columns.Add("HorasTriples", System.Type.GetType("System.Double"))
        dtTotales.Columns.Add("Descansos", System.Type.GetType("System.Double"))
        dtTotales.Columns.Add("Festivos", System.Type.GetType("System.Double"))
        dtTotales.Columns.Add("TurnosDobles", System.Type.GetType("System.Double"))
        dtTotales.Columns.Add("HorasNoc", System.Type.GetType("System.Double"))

        dtTrabajadores.Columns.Add("Clave", System.Type.GetType("System.String"))
        dtTrabajadoresError.Columns.Add("Clave", System.Type.GetType("System.String"))
        dtSemanas.Columns.Add("Semana", System.Type.GetType("System.String"))

        dtTotalesTrabNoExisten.Columns.Add("Clave", System.Type.GetType("System.String"))
        dtTotalesTrabNoExisten.Columns.Add("TiempoExtra", System.Type.GetType("System.Double"))
        dtTotalesTrabNoExisten.Columns.Add("Descansos", System.Type.GetType("System.Double"))
        dtTotalesTrabNoExisten.Columns.Add("Festivos", System.Type.GetType("System.Double"))
        dtTotalesTrabNoExisten.Columns.Add("HorasNoc", System.Type.GetType("System.Double"))

        Dim ColListas As DataGridTextBoxColumn
        ' The style binds to the table name "Resultado", so it applies only while
        ' DataGrid1.DataSource is dt.
        TableStyle1.MappingName = dt.TableName
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White
        TableStyle1.RowHeadersVisible = False
        'Agrega las columnas al datagrid

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "Clave"
        ColListas.NullText = "XXXX"
        ColListas.Width = 60
        ColListas.MappingName = "Clave"
        TableStyle1.GridColumnStyles.Add(ColListas)

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "Nombre Empleado"
        ColListas.NullText = "XXXX"
        ColListas.Width = 180
        ColListas.MappingName = "Nombre"
        TableStyle1.GridColumnStyles.Add(ColListas)

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "Semana"
        ColListas.NullText = "XXXX"
        ColListas.Width = 55
        ColListas.MappingName = "Semana"
        ColListas.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(ColListas)

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "Horas Extra"
        ' The numeric columns show 0 for null cells; the text columns show XXXX.
        ColListas.NullText = "0"
        ColListas.Width = 60
        ColListas.MappingName = "TiempoExtra"
        ColListas.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(ColListas)

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "Descansos"
        ColListas.NullText = "0"
        ColListas.Width = 67
        ColListas.MappingName = "Descansos"
        ColListas.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(ColListas)

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "Festivos"
        ColListas.NullText = "0"
        ColListas.Width = 60
        ColListas.MappingName = "Festivos"
        ColListas.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(ColListas)

        ColListas = New DataGridTextBoxColumn
        ColListas.HeaderText = "HorasNoc"
        ColListas.NullText = "0"
        ColListas.Width = 60
        ColListas.MappingName = "HorasNoc"
        ColListas.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(ColListas)

        DataGrid1.TableStyles.Add(TableStyle1)

        ' Companies are loaded for the logged-in user. If the list is empty, every input is
        ' disabled and lcontinua stays False, so the combo handlers do nothing.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting the first company before FiltraporEmpresa gives FiltroEmpresa a value for
            ' the payroll, period and lock queries.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraporEmpresa()
            lcontinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub
#End Region

#Region "Botones"

    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click

        ' ShowDialog's result is not checked, so txtarchivo takes whatever FileName the dialog
        ' holds afterwards.
        oFile.AddExtension = True
        oFile.DefaultExt = "xls"
        oFile.Filter = "Archivo Excel (*.xls)|*.xls"
        oFile.ShowDialog()
        txtarchivo.Text = oFile.FileName
    End Sub
    ''' <summary>
    ''' Validation by CargaTemporal comes first; the result tables are built only when it reports no
    ''' bad rows.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If txtarchivo.Text = "" Then Exit Sub
        If Not CargaTemporal() = True Then Exit Sub
        Call llenaTablaExcel()
    End Sub
    ''' <summary>
    ''' Rereads the workbook and rebuilds the groupings. It then loads the dbENC77 workers for the
    ''' selected company and payroll type, sorts every sheet row into dt or dtE, and computes the
    ''' two totals rows. The results are shown in DataGrid1 and in the modal Form3. Sheet columns
    ''' are read by position: 0 Clave, 1 Semana, 2 extra time, 3 rest days, 4 holidays, 5 night
    ''' hours.
    ''' </summary>
    Private Sub llenaTablaExcel()
        Dim dta As DataRow, dtt As DataRow, drtr As DataRow
        Dim dt_144 As System.Data.DataSet
        Dim dac As System.Data.OleDb.OleDbDataAdapter
        Dim dbc As System.Data.OleDb.OleDbConnection
        Dim daL As CLS_CapaDeDatos
        Dim drt() As DataRow, drrtr() As DataRow, drr() As DataRow
        Dim dtrow As DataRow, drrseem As DataRow
        Dim HorasDob As Double, Desc2 As Double, Festivos2 As Double, HorasNoc2 As Double
        Dim HorasTrip As Double, TurnosDobles As Double, HorasDobles As Double, Desc As Double, Festivos As Double, HorasNoc As Double
        Dim odetalle As Form3
        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()
            dt.Clear()
            dtE.Clear()
            dtTotales.Clear()
            dtTotalesError.Clear()
            dtTrabajadores.Clear()
            dtTrabajadoresError.Clear()
            dtSemanas.Clear()
            daL = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            ' The ACE provider with Excel 8.0 reads the .xls workbook at the path the user chose.
            dbc = New System.Data.OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & txtarchivo.Text & "; Extended Properties=Excel 8.0;")
            ' Only sheet Hoja1 is read, and rows whose Clave is null are dropped.
            ' GroupByTrabajadores and GroupBySemanas also need headers named Clave and Semana.
            dac = New System.Data.OleDb.OleDbDataAdapter("select * from [Hoja1$] WHERE Clave is not NULL", dbc)
            dt_144 = New System.Data.DataSet

            ' Fill opens and closes the closed connection by itself; the Close afterwards just
            ' makes sure it is shut.
            dac.Fill(dt_144, "Excel")
            dbc.Close()

            GroupByTrabajadores(dt_144.Tables("Excel"))
            GroupBySemanas(dt_144.Tables("Excel"))

            ''Carga Trabajadores de Espirit dbENC77
            sql = " SELECT t.cve107, t.txt93, t.txt92, t.txt91, t.cve329, upper(t.cve343) as cve343  FROM dbENC77 t inner join dbENC73 n ON t.num75 = n.NUM_DOC " & _
            " WHERE (t.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "') and  (n.cve116 = '" & SqlTexto(cmbNomina.SelectedValue) & "') "

            ' cve343 is upper-cased in the query, so the 'SI' and 'NO' filters below match
            ' whatever case is stored.
            daL.SetDataAdapter(sql)
            daL.DataAdapter.Fill(dt_144, "dbENC77")

            pbar.Value = 0
            pbar.Maximum = dt_144.Tables("Excel").Rows.Count
            lblcargando.Text = "Cargando..."

            ' bNoExiste decides whether the row built for dt is actually added; any error for the
            ' row sets it to True.
            Dim bNoExiste As Boolean = False
            For Each dta In dt_144.Tables("Excel").Rows
                ' A row counts as valid when its key matches cve107 on a dbENC77 row with cve343 =
                ' 'SI', which the error texts below treat as active.
                drt = dt_144.Tables("dbENC77").Select("cve107 = '" & dta(0) & "'" & " AND (cve343 = 'SI')")
                'si existe el trabajador y esta ACTIVO 
                If drt.Length > 0 Then
                    'buscar la semana si no existe dejar este registro y sacar un error de que no existesemana y el trabajador
                    dtt = dt.NewRow
                    dtt("Clave") = drt(0)("cve107")
                    ' The name is built as txt93, txt91 and txt92 joined with spaces, then trimmed
                    ' again as a whole.
                    dtt("Nombre") = drt(0)("txt93").trim & " " & drt(0)("txt91").trim & " " & drt(0)("txt92")
                    dtt("Nombre") = dtt("Nombre").trim
                    dtt("Semana") = dta(1)
                    dtt("TiempoExtra") = IIf(IsDBNull(dta(2)), 0, dta(2))
                    dtt("Descansos") = IIf(IsDBNull(dta(3)), 0, dta(3))
                    dtt("Festivos") = IIf(IsDBNull(dta(4)), 0, dta(4))
                    dtt("HorasNoc") = IIf(IsDBNull(dta(5)), 0, dta(5))
                    bNoExiste = False
                    ' An active worker whose row has no week goes to dtE instead of dt.
                    If IsDBNull(dta(1)) Then
                        bNoExiste = True
                        drtr = dtE.NewRow
                        drtr("Clave") = dta(0)
                        drtr("Semana") = dta(1)
                        drtr("Error") = "No existe la semana"
                        dtE.Rows.Add(drtr)
                    End If
                Else
                    'Si no existe, buscar si existe con estatus NO
                    drt = dt_144.Tables("dbENC77").Select("cve107 = '" & dta(0) & "'" & " AND cve343 = 'NO'")
                    bNoExiste = True
                    drtr = dtE.NewRow
                    drtr("Clave") = dta(0)
                    drtr("Semana") = dta(1)
                    If drt.Length > 0 Then
                        drtr("Error") = "El trabajador no está activo"
                    Else
                        drtr("Error") = "No existe el Trabajador"
                    End If
                    dtE.Rows.Add(drtr)
                End If
                If bNoExiste = False Then dt.Rows.Add(dtt)
                Application.DoEvents()
                pbar.PerformStep()
            Next 'dta
            ' Second pass over active workers. For each distinct week, the worker's sheet rows are
            ' summed, and the extra-time sum is split at 9 into the running totals. The totals are
            ' locals that start at 0 and are never reset between workers, so they accumulate over
            ' all workers and weeks.
            For Each dta In dtTrabajadores.Rows
                drrtr = dt_144.Tables("dbENC77").Select("cve107 = '" & dta(0) & "' AND cve343 = 'SI'")
                If drrtr.Length > 0 Then
                    For Each drrseem In dtSemanas.Rows
                        drr = dt_144.Tables("Excel").Select("clave ='" & dta("Clave") & "' AND semana = '" & drrseem("Semana") & "'")
                        ' The per-week sums restart for each worker and week combination.
                        HorasDob = 0 : Desc2 = 0 : Festivos2 = 0 : HorasNoc2 = 0
                        For Each dtrow In drr
                            HorasDob += IIf(IsDBNull(dtrow(2)), 0, dtrow(2))
                            Desc2 += IIf(IsDBNull(dtrow(3)), 0, dtrow(3))
                            Festivos2 += IIf(IsDBNull(dtrow(4)), 0, dtrow(4))
                            HorasNoc2 += IIf(IsDBNull(dtrow(5)), 0, dtrow(5))
                        Next
                        ' Example: rows of 5 and 7 hours in one week give HorasDob 12. HorasTrip
                        ' gets 9 and the remaining 3 go to TurnosDobles under form GFX whenever
                        ' cve329 is not null. Otherwise the 3 go to TurnosDobles when cve329 is
                        ' "SA" and to HorasDobles for any other value. A null cve329 drops the 3
                        ' in both branches. Rest days, holidays and night hours are always added
                        ' in full.
                        If gPARAMS02.ClaveFormulario.ToUpper.Trim = "GFX" Then
                            If HorasDob > 9 Then
                                HorasTrip += 9
                                If Not IsDBNull(drrtr(0)("cve329")) = True Then
                                    TurnosDobles += HorasDob - 9
                                End If
                            Else
                                HorasTrip += HorasDob
                            End If
                            Desc += Desc2
                            Festivos += Festivos2
                            HorasNoc += HorasNoc2

                        Else
                            If HorasDob > 9 Then
                                HorasTrip += 9
                                If Not IsDBNull(drrtr(0)("cve329")) = True Then
                                    If drrtr(0)("cve329").Trim = "SA" Then
                                        TurnosDobles += HorasDob - 9
                                    Else
                                        HorasDobles += HorasDob - 9
                                    End If
                                End If
                            Else
                                HorasTrip += HorasDob
                            End If
                            Desc += Desc2
                            Festivos += Festivos2
                            HorasNoc += HorasNoc2

                        End If
                    Next drrseem
                End If
            Next dta
            ' The running variables go into the columns as follows: HorasTrip into HorasDobles,
            ' TurnosDobles into HorasTriples, and HorasDobles into TurnosDobles. Form3 reads them
            ' under these column names.
            dtt = dtTotales.NewRow
            dtt("HorasDobles") = HorasTrip
            dtt("HorasTriples") = TurnosDobles
            dtt("Descansos") = Desc
            dtt("Festivos") = Festivos
            dtt("TurnosDobles") = HorasDobles
            dtt("HorasNoc") = HorasNoc
            dtTotales.Rows.Add(dtt)

            'Revisar la tabla de errores
            HorasTrip = 0 : TurnosDobles = 0 : HorasDobles = 0 : Desc = 0 : Festivos = 0 : HorasNoc = 0
            'Agrupar por clave en la tabla de errores        
            GroupByTrabajadoresConError(dtE)
            ' Keys with any error row and a cve343 = 'NO' worker get the same week split. It
            ' always uses the non-GFX rule, whatever ClaveFormulario is. Every other error key
            ' falls to the Else branch, including active workers whose only fault was a missing
            ' week.
            For Each dta In dtTrabajadoresError.Rows
                drrtr = dt_144.Tables("dbENC77").Select("cve107 = '" & dta(0) & "' AND cve343 = 'NO'")
                If drrtr.Length > 0 Then
                    'Ciclarse por Trabajador por Semana 
                    For Each drrseem In dtSemanas.Rows
                        drr = dt_144.Tables("Excel").Select("clave ='" & dta("Clave") & "' AND semana = '" & drrseem("Semana") & "'")
                        HorasDob = 0 : Desc2 = 0 : Festivos2 = 0 : HorasNoc2 = 0
                        'Ciclarse por Row de Excel 
                        For Each dtrow In drr
                            HorasDob += IIf(IsDBNull(dtrow(2)), 0, dtrow(2))
                            Desc2 += IIf(IsDBNull(dtrow(3)), 0, dtrow(3))
                            Festivos2 += IIf(IsDBNull(dtrow(4)), 0, dtrow(4))
                            HorasNoc2 += IIf(IsDBNull(dtrow(5)), 0, dtrow(5))
                        Next dtrow
                        If HorasDob > 9 Then
                            HorasTrip += 9
                            If Not IsDBNull(drrtr(0)("cve329")) = True Then
                                If drrtr(0)("cve329").Trim = "SA" Then
                                    TurnosDobles += HorasDob - 9
                                Else
                                    HorasDobles += HorasDob - 9
                                End If
                            End If
                        Else
                            HorasTrip += HorasDob
                        End If
                        Desc += Desc2
                        Festivos += Festivos2
                        HorasNoc += HorasNoc2

                    Next drrseem 'Semanas
                Else
                    'No Existen en espirit, o sea HXP
                    drr = dt_144.Tables("Excel").Select("clave ='" & dta("Clave") & "'")
                    ' In this branch the rows are summed across all weeks at once, without the
                    ' split at 9.
                    HorasDob = 0 : Desc2 = 0 : Festivos2 = 0 : HorasNoc2 = 0
                    For Each dtrow In drr
                        HorasDob += IIf(IsDBNull(dtrow(2)), 0, dtrow(2))
                        Desc2 += IIf(IsDBNull(dtrow(3)), 0, dtrow(3))
                        Festivos2 += IIf(IsDBNull(dtrow(4)), 0, dtrow(4))
                        HorasNoc2 += IIf(IsDBNull(dtrow(5)), 0, dtrow(5))
                    Next dtrow
                    drtr = dtTotalesTrabNoExisten.NewRow
                    drtr("Clave") = dta("Clave")
                    drtr("TiempoExtra") = HorasDob
                    drtr("Descansos") = Desc2
                    drtr("Festivos") = Festivos2
                    drtr("HorasNoc") = HorasNoc2
                    dtTotalesTrabNoExisten.Rows.Add(drtr)
                End If
            Next dta 'Trabajador

            ' Same column mapping as the dtTotales row, using the totals restarted to 0 before
            ' this pass.
            drtr = dtTotalesError.NewRow
            drtr("HorasDobles") = HorasTrip
            drtr("HorasTriples") = TurnosDobles
            drtr("Descansos") = Desc
            drtr("Festivos") = Festivos
            drtr("TurnosDobles") = HorasDobles
            drtr("HorasNoc") = HorasNoc
            dtTotalesError.Rows.Add(drtr)

            ' The grid is bound only after every table is complete. Form3 receives the tables
            ' through its fields, and ShowDialog blocks until it closes.
            DataGrid1.DataSource = dt
            odetalle = New Form3
            odetalle.dtT = dtTotales
            odetalle.dtE = dtTotalesError
            odetalle.dtEGeneral = dtE
            odetalle.ShowDialog()
            lblcargando.Visible = False
            pbar.Visible = False
        Catch ex As Exception
            MessageBox.Show("Error en el archivo de Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose()
    End Sub


    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click

        ' Rows in dtE only trigger a warning; the workers behind them are skipped anyway inside
        ' Exporta.
        If dtE.Rows.Count > 0 Then
            If MessageBox.Show("Existen errores en la captura ¿Desea continuar?", "Aviso", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                Exporta()
            End If
        Else
            Call Exporta()
        End If
    End Sub
    ''' <summary>
    ''' For each worker with no error row, this writes one dbENC196 header per worker and period,
    ''' and one dbDET196 detail per week row in dt. If a header for that worker and period already
    ''' exists, its details are deleted and inserted again. Otherwise a new NUM_DOC is taken from
    ''' the block counter and a header is inserted. Log entries mark the start, each worker and the
    ''' end.
    ''' </summary>
    Private Sub Exporta()
        Dim daL As CLS_CapaDeDatos
        Dim ds As DataSet
        Dim drt() As DataRow
        Dim drq() As DataRow
        Dim drRow As DataRow, dtrow As DataRow
        Dim num_doc As Integer

        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()

            daL = New CLS_CapaDeDatos(Application.StartupPath + "\Config.xml")
            ds = New DataSet("ds")
            ' This snapshot of the company's existing headers is loaded once before the loop.
            ' Headers inserted during the loop are not in it, which works because dtTrabajadores
            ' holds each key only once.
            daL.SetDataAdapter("SELECT * FROM dbENC196 WHERE (clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) & "')")
            daL.DataAdapter.Fill(ds, "Enc196")

            ' All commands below share one explicitly opened connection, closed after the loop or
            ' in the Catch.
            daL.SetConnection()
            daL.Command.Connection = daL.Connection
            daL.Command.Connection.Open()

            pbar.Value = 0
            ' The bar's maximum counts every worker, but it steps only for those actually
            ' exported.
            pbar.Maximum = dtTrabajadores.Rows.Count
            lblcargando.Text = "Exportando..."

            _descripcion = "MIGRACION TIEMPO EXTRA ** INICIO **  Archivo : " & txtarchivo.Text.Trim
            CreaBitacora()


            For Each drRow In dtTrabajadores.Rows
                'Si el trabajador no esta en la tabla de errores entonces actualizarlo
                drq = dtTrabajadoresError.Select("Clave = '" & drRow("Clave") & "'")
                If drq.Length = 0 Then

                    'Buscar si existe en la tabla de tipopoliza con la fecha que nos pasaron
                    drt = ds.Tables("Enc196").Select("cve312 = '" & drRow("Clave") & "' AND cve313 = '" & lblperiodo.Text & "'")
                    If drt.Length > 0 Then

                        _descripcion = "MIGRACION TIEMPO EXTRA, Operacion: ACTUALIZAR "
                        'Recuperar el numero actual de la poliza a insertar
                        num_doc = drt(0)("NUM_DOC")

                        ' The same adapter is reused with new SQL. The previous CVE_ENC table is
                        ' cleared first, so Rows(0) belongs to this NUM_DOC.
                        daL.DataAdapter.SelectCommand.CommandText = "SELECT CVE_ENC FROM dbENC196 WHERE NUM_DOC = " & num_doc
                        If Not ds.Tables("CVE_ENC") Is Nothing Then ds.Tables("CVE_ENC").Clear()
                        daL.DataAdapter.Fill(ds, "CVE_ENC")

                        ' Deleting every detail of the document first turns the inserts below into
                        ' a full replacement.
                        daL.Command.CommandText = "DELETE from dbDET196 WHERE NUM_DOC = " & num_doc
                        daL.Command.ExecuteNonQuery()

                        Dim drp() As DataRow
                        drp = dt.Select("Clave = '" & drRow("Clave") & "'")

                        For Each dtrow In drp
                            ' Week and fiscal year go in unquoted. The amounts go through
                            ' SqlNumero so the decimal separator is always a dot, and the date is
                            ' written as MM/dd/yyyy.
                            daL.Command.CommandText = "INSERT INTO dbDET196 (CVE_BLOQ, CVE_ENC, NUM_DOC, FHA_ALTA, num303, num304, num314, num315, ejercicio, extra_fijos) VALUES (" & _
                            "196, " & ds.Tables("CVE_ENC").Rows(0)("CVE_ENC") & ", " & num_doc & ", '" & Date.Now.ToString("MM/dd/yyyy") & "', " & dtrow("Semana") & ", " & SqlNumero(dtrow("TiempoExtra")) & ", " & _
                            SqlNumero(dtrow("Descansos")) & ", " & SqlNumero(dtrow("Festivos")) & ", " & lblEjercicio.Text & ", " & SqlNumero(dtrow("HorasNoc")) & ")"
                            daL.Command.ExecuteNonQuery()
                        Next

                        ' dtrow is declared outside the loop and keeps the last element after it.
                        ' The log therefore records only the last week's values, and there is at
                        ' least one because every row of a worker without errors is in dt.
                        _descripcion += ", Empresa : " & cmbEmpresa.SelectedValue.ToString.Trim
                        _descripcion += ", Trabajador : " & drRow("Clave").Trim
                        _descripcion += ", NUM_DOC : " & num_doc
                        _descripcion += ", Periodo : " & lblperiodo.Text.Trim
                        _descripcion += ", Semana : " & dtrow("Semana")
                        _descripcion += ", Ejercicio : " & lblEjercicio.Text.Trim
                        _descripcion += ", Tiempos Extras : " & dtrow("TiempoExtra")
                        _descripcion += ", Descansos : " & dtrow("Descansos")
                        _descripcion += ", Festivos : " & dtrow("Festivos")
                        _descripcion += ", HorasNoc : " & dtrow("HorasNoc")

                        CreaBitacora()
                    Else
                        _descripcion = "MIGRACION TIEMPO EXTRA, Operacion: INSERTAR "
                        'Obtener el FOL_ACTUAL de la definicion de bloques
                        daL.DataAdapter.SelectCommand.CommandText = "SELECT FOL_ACT FROM dbCONF_BLOQ WHERE CVE_BLOQ = 196"
                        ' FOL_ACT is read as the new NUM_DOC and then written back plus one. For
                        ' example, a stored 120 becomes header 120 and leaves 121 in dbCONF_BLOQ.
                        If Not ds.Tables("NUM_DOC") Is Nothing Then ds.Tables("NUM_DOC").Clear()
                        daL.DataAdapter.Fill(ds, "NUM_DOC")
                        num_doc = CInt(ds.Tables("NUM_DOC").Rows(0)("FOL_ACT"))


                        'Actualizar el fol_act 
                        daL.Command.CommandText = "UPDATE dbCONF_BLOQ SET FOL_ACT = " & ds.Tables("NUM_DOC").Rows(0)("FOL_ACT") + 1 & " WHERE CVE_BLOQ = 196"
                        daL.Command.ExecuteNonQuery()

                        'Insertar el encabezado de la poliza
                        daL.Command.CommandText = "INSERT INTO dbENC196 (CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, cve312, cve313, clave_empresa, cont_enc) VALUES (" & _
                        "196, " & num_doc & ", '" & Date.Now.ToString("MM/dd/yyyy") & "', 'USRSIS', '" & SqlTexto(drRow("Clave")) & "', '" & SqlTexto(lblperiodo.Text) & "', '" & SqlTexto(FiltroEmpresa.Trim) & "',0)"
                        ' The header is inserted with the fixed user 'USRSIS' and cont_enc 0. Its
                        ' generated CVE_ENC is then read back by NUM_DOC for the detail rows.
                        daL.Command.ExecuteNonQuery()
                        'Recupera el ultimo CVE_ENC insertado para ese numdoc
                        daL.DataAdapter.SelectCommand.CommandText = "SELECT CVE_ENC FROM dbENC196 WHERE NUM_DOC = " & num_doc
                        ' The table is cleared before refilling so Rows(0) always holds the header
                        ' just inserted.
                        If Not ds.Tables("NUM3") Is Nothing Then ds.Tables("NUM3").Clear()
                        daL.DataAdapter.Fill(ds, "NUM3")

                        Dim drp() As DataRow
                        drp = dt.Select("Clave = '" & drRow("Clave") & "'")

                        For Each dtrow In drp
                            daL.Command.CommandText = "INSERT INTO dbDET196 (CVE_BLOQ, CVE_ENC, NUM_DOC, FHA_ALTA, num303, num304, num314, num315, ejercicio, extra_fijos) VALUES (" & _
                             "196, " & ds.Tables("NUM3").Rows(0)("CVE_ENC") & ", " & num_doc & ", '" & Date.Now.ToString("MM/dd/yyyy") & "', " & dtrow("Semana") & ", " & SqlNumero(dtrow("TiempoExtra")) & ", " & _
                            SqlNumero(dtrow("Descansos")) & ", " & SqlNumero(dtrow("Festivos")) & ", " & lblEjercicio.Text & ", " & SqlNumero(dtrow("HorasNoc")) & ")"
                            daL.Command.ExecuteNonQuery()

                        Next


                        _descripcion += ", Empresa : " & cmbEmpresa.SelectedValue.ToString.Trim
                        _descripcion += ", Trabajador : " & drRow("Clave").Trim
                        _descripcion += ", NUM_DOC : " & num_doc
                        _descripcion += ", Periodo : " & lblperiodo.Text.Trim
                        _descripcion += ", Semana : " & dtrow("Semana")
                        _descripcion += ", Ejercicio : " & lblEjercicio.Text.Trim
                        _descripcion += ", Tiempos Extras : " & dtrow("TiempoExtra")
                        _descripcion += ", Descansos : " & dtrow("Descansos")
                        _descripcion += ", Festivos : " & dtrow("Festivos")
                        _descripcion += ", HorasNoc : " & dtrow("HorasNoc")
                        CreaBitacora()

                    End If

                    Application.DoEvents()
                    pbar.PerformStep()
                End If
            Next 'drRow
            daL.Command.Connection.Close()


            ' The end entry is written only when the loop finishes. On failure the Catch shows the
            ' error and writes no closing entry.
            _descripcion = "MIGRACION TIEMPO EXTRA ** TERMINO **"
            CreaBitacora()

            ' A successful export clears the grid and the path, so a new file must be chosen
            ' before running again.
            DataGrid1.DataSource = Nothing
            txtarchivo.Text = ""
            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' daL stays Nothing when the failure comes before it is created, which is why it is
            ' checked before closing.
            If Not daL Is Nothing AndAlso Not daL.Connection Is Nothing Then daL.Connection.Close()
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' The progress indicators are hidden after both success and failure.
        lblcargando.Visible = False
        pbar.Visible = False
    End Sub
#End Region

#Region "Procedimientos y Funciones "

    ''' <summary>
    ''' Recreates the dtCargaTemporal table and inserts every sheet row into it, tagged with the
    ''' current period. A row whose values fail to convert or insert is reported and flagged, but
    ''' the loop goes on. Returns True and enables export only when no row failed. An outer
    ''' exception returns the Boolean default, False.
    ''' </summary>
    Private Function CargaTemporal() As Boolean
        Dim drRow As DataRow
        Dim Campo As String = ""
        Dim bError As Boolean = False
        Dim Clave As String = ""

        Dim dt_144 As System.Data.DataSet
        Dim dac As System.Data.OleDb.OleDbDataAdapter
        Dim dbc As System.Data.OleDb.OleDbConnection
        Dim DaEx As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")

        Try
            lblcargando.Visible = True
            lblcargando.Text = "Validando..."
            pbar.Visible = True
            Application.DoEvents()
            ' dtTrabajadores and dtSemanas are not cleared here. Grouping skips keys already
            ' present, and llenaTablaExcel clears and rebuilds them anyway.
            dt.Clear()
            dtE.Clear()
            dtTotales.Clear()
            dtTotalesError.Clear()

            DaEx.SetConnection()
            DaEx.Command.Connection = DaEx.Connection
            DaEx.Command.Connection.Open()
            ' DROP fails when the table does not exist yet; that error is swallowed so the CREATE
            ' below always runs.
            Try
                DaEx.Command.CommandType = CommandType.Text
                DaEx.Command.CommandText = "DROP TABLE dtCargaTemporal"
                DaEx.Command.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            Campo = "CREATE TABLE [dbo].[dtCargaTemporal] ( "
            Campo += "ID int,"
            Campo += "PERIODO nvarchar(10),"
            Campo += "CLAVE_TRABAJADOR nvarchar(10),"
            Campo += "SEMANA INT,"
            Campo += "TIEMPO NUMERIC(18,2),"
            Campo += "DESCANSO NUMERIC(18,2),"
            Campo += "FESTIVO NUMERIC(18,2),"
            Campo += "HORASNOC NUMERIC(18,2))"

            DaEx.Command.CommandType = CommandType.Text
            DaEx.Command.CommandText = Campo
            DaEx.Command.ExecuteNonQuery()

            dbc = New System.Data.OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & txtarchivo.Text & "; Extended Properties=Excel 8.0;")
            dac = New System.Data.OleDb.OleDbDataAdapter("select * from [Hoja1$] WHERE Clave is not NULL", dbc)
            dt_144 = New System.Data.DataSet

            dac.Fill(dt_144, "Excel")
            dbc.Close()

            GroupByTrabajadores(dt_144.Tables("Excel"))
            GroupBySemanas(dt_144.Tables("Excel"))

            ' i gives each inserted row a 1-based ID in sheet order, counting only rows with a
            ' Clave.
            Dim i As Integer = 0
            pbar.Value = 0
            pbar.Maximum = dt_144.Tables("Excel").Rows.Count

            For Each drRow In dt_144.Tables("Excel").Rows
                Clave = drRow(0)
                i = i + 1
                Campo = "INSERT INTO dtCargaTemporal (ID, PERIODO, CLAVE_TRABAJADOR, SEMANA, TIEMPO, DESCANSO, FESTIVO, HORASNOC) VALUES (" & i & ",'" & SqlTexto(lblperiodo.Text.Trim) & "','" & SqlTexto(Clave) & "',"
                Try
                    ' CDbl throws on a null or non-numeric week. The row is then reported, so
                    ' sheets with blank weeks never pass validation.
                    Campo += SqlNumero(drRow(1)) & ","

                    ' Null or zero values are written as a literal 0. Text that cannot convert to
                    ' a number throws and flags the row.
                    If Not IsDBNull(drRow(2)) AndAlso Not CDbl(drRow(2)) = 0 Then
                        Campo += SqlNumero(drRow(2)) & ","
                    Else
                        Campo += "0,"
                    End If

                    If Not IsDBNull(drRow(3)) AndAlso Not CDbl(drRow(3)) = 0 Then
                        Campo += SqlNumero(drRow(3)) & ","
                    Else
                        Campo += "0,"
                    End If

                    If Not IsDBNull(drRow(4)) AndAlso Not CDbl(drRow(4)) = 0 Then
                        Campo += SqlNumero(drRow(4)) & ","
                    Else
                        Campo += "0,"
                    End If

                    If Not IsDBNull(drRow(5)) AndAlso Not CDbl(drRow(5)) = 0 Then
                        Campo += SqlNumero(drRow(5)) & ")"
                    Else
                        Campo += "0)"
                    End If

                    DaEx.Command.CommandType = CommandType.Text
                    DaEx.Command.CommandText = Campo
                    DaEx.Command.ExecuteNonQuery()
                Catch ex As Exception
                    ' A message appears for each failing row, and bError keeps export disabled
                    ' after the loop.
                    bError = True
                    MessageBox.Show("Valores incorrectos en el trabajador : " & Clave, "Validacion Archivo - ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                pbar.PerformStep()
            Next

            If Not bError Then
                MessageBox.Show("Validacion OK", "Validacion Archivo", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                MessageBox.Show("Se presentaron errores, revice el archivo e intente mas tarde", "Validacion Archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            btnexportar.Enabled = Not bError
            lblcargando.Visible = False
            pbar.Visible = False

            Return Not bError

        Catch ex As Exception
            MessageBox.Show("CargaTemporal: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Finally closes the database connection on every path, including the early Return.
            If Not DaEx.Connection Is Nothing Then DaEx.Connection.Close()
        End Try

    End Function


    ''' <summary>
    ''' Appends each new Clave after a Select check, so the result holds one row per distinct key in
    ''' the order first seen. Existing rows stay, so callers clear the table first when they need a
    ''' fresh list.
    ''' </summary>
    Private Sub GroupByTrabajadores(ByVal Tabla As DataTable)
        Dim drRow As DataRow
        Dim drsT() As DataRow

        For Each dtirow As DataRow In Tabla.Rows
            drsT = dtTrabajadores.Select("Clave = '" & dtirow("Clave") & "'")
            If drsT.Length = 0 Then
                drRow = dtTrabajadores.NewRow
                drRow("Clave") = dtirow("Clave")
                dtTrabajadores.Rows.Add(drRow)
            End If
        Next 'Trabajador
    End Sub
    ''' <summary>
    ''' Same distinct grouping for Semana. The value is compared as quoted text, so 3 and "3" count
    ''' as the same week.
    ''' </summary>
    Private Sub GroupBySemanas(ByVal Tabla As DataTable)
        Dim drRow As DataRow
        Dim drsT() As DataRow

        For Each dtirow As DataRow In Tabla.Rows
            drsT = dtSemanas.Select("Semana = '" & dtirow("Semana") & "'")
            If drsT.Length = 0 Then
                drRow = dtSemanas.NewRow
                drRow("Semana") = dtirow("Semana")
                dtSemanas.Rows.Add(drRow)
            End If
        Next 'Semana
    End Sub

    ''' <summary>
    ''' Lists each key in the error table once; Exporta uses it to skip workers and llenaTablaExcel
    ''' uses it for the error totals.
    ''' </summary>
    Private Sub GroupByTrabajadoresConError(ByVal Tabla As DataTable)
        Dim drRow As DataRow
        Dim drsT() As DataRow

        For Each dtirow As DataRow In Tabla.Rows
            drsT = dtTrabajadoresError.Select("Clave = '" & dtirow("Clave") & "'")
            If drsT.Length = 0 Then
                drRow = dtTrabajadoresError.NewRow
                drRow("Clave") = dtirow("Clave")
                dtTrabajadoresError.Rows.Add(drRow)
            End If
        Next 'Trabajador
    End Sub
    ''' <summary>
    ''' Finds the period for the selected payroll type and company in the system database. It joins
    ''' the dbENC46 header to its dbDET46 detail where txt61 equals cve64 and takes the first row.
    ''' The period text becomes PERIODO in CargaTemporal and cve313 in Exporta; the fiscal year goes
    ''' into every detail row.
    ''' </summary>
    Private Sub FiltraPeriodos()
        Dim tnom As String
        Dim ds As DataSet

        tnom = cmbNomina.SelectedValue
        sql = " SELECT E.txt61 AS CLAVE_PERIODO, ejercicio  FROM " & gCONFIG.DbSystem & ".dbo.dbENC46 E INNER JOIN " & gCONFIG.DbSystem & ".dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC " & _
        " where (E.txt61 = D.cve64) and  (E.cve63 = '" & SqlTexto(tnom.Trim) & "') and  (E.clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) & "') "
        da.SetDataAdapter(sql)
        ds = New DataSet("ds")
        da.DataAdapter.Fill(ds, "Periodo")
        If ds.Tables("Periodo").Rows.Count > 0 Then
            lblperiodo.Text = ds.Tables("Periodo").Rows(0)("CLAVE_PERIODO")
            lblEjercicio.Text = ds.Tables("Periodo").Rows(0)("ejercicio")
        Else
            ' With no period found, both labels are blanked and export is disabled.
            lblperiodo.Text = ""
            lblEjercicio.Text = ""
            btnexportar.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal; for example
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlTexto(ByVal Valor As Object) As String
        Return Convert.ToString(Valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Invariant culture keeps the dot as the decimal separator, so 7.5 never turns into "7,5" and
    ''' splits a VALUES list. CDbl throws on DBNull or non-numeric text, and callers rely on that to
    ''' flag bad rows.
    ''' </summary>
    Private Function SqlNumero(ByVal Valor As Object) As String
        Return CDbl(Valor).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private da As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
    ''' <summary>
    ''' Query text shared by llenaTablaExcel and FiltraPeriodos; each overwrites it before use.
    ''' </summary>
    Dim sql As String

    ''' <summary>
    ''' The selected company key, set only by FiltraporEmpresa and used by every company-filtered
    ''' query and by the lock check.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Stays False until the first company load finishes, so the combo handlers ignore changes made
    ''' while data sources are being bound.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lcontinua = True Then FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' FiltraPeriodos is called directly because during load lcontinua is still False and the
    ''' payroll handler does nothing. TomaBloqueos runs last so a lock overrides the enabled states
    ''' left by earlier steps.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        FiltraPeriodos()
        TomaBloqueos()

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua = True Then FiltraporEmpresa()

    End Sub

    ''' <summary>
    ''' Text of the next log entry. Exporta builds it and CreaBitacora sends it.
    ''' </summary>
    Private _descripcion As String
    ''' <summary>
    ''' Writes one user-log entry with date, time, login, executable path plus form name, machine
    ''' name and the description, trimmed to its first 2000 characters. Errors are shown but not
    ''' rethrown, so a failed log write does not stop an export.
    ''' </summary>
    Private Sub CreaBitacora()
        Dim o As CLS_PARAMETROS
        Try

            o = New CLS_PARAMETROS
            _descripcion = Mid(_descripcion, 1, 2000)

            With o
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables every input together. Export is always left disabled and the period
    ''' labels are blanked, so a fresh validation is needed.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        txtarchivo.Enabled = Valor
        btnbuscar.Enabled = Valor
        btnAceptar.Enabled = Valor
        btnexportar.Enabled = False
        lblperiodo.Text = ""
        lblEjercicio.Text = ""

    End Sub
    ''' <summary>
    ''' Asks whether this screen is locked for the current company. The company combo is not touched
    ''' here, so a locked user can still pick another company and be checked again.
    ''' </summary>
    Private Sub TomaBloqueos()
        Dim bloqueo As Boolean
        Dim FORMAS As String

        FORMAS = "FORM11"
        bloqueo = CLS_CATALOGOS.GetBloqueoByPantalla(FiltroEmpresa.Trim, FORMAS)

        cmbNomina.Enabled = Not bloqueo
        txtarchivo.Enabled = Not bloqueo
        btnbuscar.Enabled = Not bloqueo
        btnAceptar.Enabled = Not bloqueo
        btnexportar.Enabled = False
        lblperiodo.Enabled = Not bloqueo
        lblEjercicio.Enabled = Not bloqueo

        If bloqueo = True Then
            MessageBox.Show("Pantalla Bloqueada por el Administrador.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub


#End Region

End Class
