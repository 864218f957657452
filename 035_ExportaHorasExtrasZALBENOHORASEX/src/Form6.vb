' Loads an Excel sheet of teacher hours per class, checks each row against the teacher and course
' records for the chosen company and payroll type, and writes one hours-and-cost row per teacher
' and class into dbMAESTROSHRS for the period shown in lblperiodo. The flow runs from Load, which
' fills the company, payroll-type and period selectors, to btnbuscar, which picks the file, then
' to llenaTablaExcel, which fills the form-level tables, and finally to Exporta. Exporta depends
' on llenaTablaExcel having run first, because it walks dtTrabajadores and reads the valid rows
' from dt. FiltroEmpresa and lblperiodo are shared across all of these steps. The sql and
' _descripcion fields are reused by whichever method runs next, and _descripcion is always set
' just before CreaBitacora writes it to the log.
Imports LORVAVEX.ESPIRIT
Imports System.Data.OleDb

Partial Public Class Form6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Valid sheet rows, one per accepted Excel row, with the hours multiplied by the course cost;
    ''' it is bound to the grid and is the source of every export.
    ''' </summary>
    Private dt As New DataTable("Resultado")
    ''' <summary>
    ''' One row per rejected Excel row, with the original keys, the hours and a message explaining
    ''' which check failed.
    ''' </summary>
    Private dtE As New DataTable("ResultadoE")
    ''' <summary>
    ''' One row per distinct class key in the sheet; Horas starts at 0 and only accumulates hours
    ''' from rows that pass validation.
    ''' </summary>
    Private dtTotales As New DataTable("Totales")
    ''' <summary>
    ''' Passed to Form7 together with dtTotales and dtE; it is cleared on every load.
    ''' </summary>
    Private dtTotalesError As New DataTable("TotalesError")
    ''' <summary>
    ''' Distinct teacher/class pairs taken from the sheet; Exporta runs one delete-and-insert per
    ''' pair.
    ''' </summary>
    Private dtTrabajadores As New DataTable("Trabajadores")
    Private TableStyle1 As New DataGridTableStyle
    Private dtCOMPANIAS As DataTable
    Private dtTIPOSNOMINA As DataTable
    ''' <summary>
    ''' Key of the selected company, set by FiltraporEmpresa; every query, delete and insert filters
    ''' on it.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Form-level data access, used by GroupByClases and FiltraPeriodos; llenaTablaExcel declares
    ''' its own local da for the Excel adapter, which hides this one inside that method.
    ''' </summary>
    Dim da As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
    Private sql As String
    ''' <summary>
    ''' Stays False while Load binds the combo boxes, so the SelectedIndexChanged handlers fired by
    ''' that binding do not query; it becomes True only after a company list was loaded.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Text of the next log entry; CreaBitacora reads it, so it must be set before each call.
    ''' </summary>
    Dim _descripcion As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Builds the table schemas and the grid style once, then loads the companies allowed for the
    ''' logged-in user; with no companies every input stays disabled.
    ''' </summary>
    Private Sub frmPrincipal_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Both actions stay off until a file is chosen and then loaded.
        btnAceptar.Enabled = False
        btnexportar.Enabled = False
        dt.Columns.Add("Clave_Empresa", GetType(String))
        dt.Columns.Add("Clave_Maestro", GetType(String))
        dt.Columns.Add("Nombre", GetType(String))
        dt.Columns.Add("Clave_Clase", GetType(String))
        dt.Columns.Add("Descripcion", GetType(String))
        dt.Columns.Add("Horas", GetType(Double))
        dt.Columns.Add("Costo", GetType(Double))
        dt.Columns.Add("Total", GetType(Double))
        dtE.Columns.Add("Clave_Empresa", GetType(String))
        dtE.Columns.Add("Clave_Maestro", GetType(String))
        dtE.Columns.Add("Clave_Clase", GetType(String))
        dtE.Columns.Add("Horas", GetType(Double))
        dtE.Columns.Add("Error", GetType(String))
        dtTotales.Columns.Add("Clave_Clase", GetType(String))
        dtTotales.Columns.Add("Descripcion", GetType(String))
        dtTotales.Columns.Add("Horas", GetType(Double))
        dtTrabajadores.Columns.Add("Clave_Maestro", GetType(String))
        dtTrabajadores.Columns.Add("Clave_Clase", GetType(String))
        dtTotalesError.Columns.Add("Clave_Clase", GetType(String))
        dtTotalesError.Columns.Add("Descripcion", GetType(String))
        dtTotalesError.Columns.Add("Horas", GetType(Double))

        ' The style applies only while the grid's DataSource is a table whose name matches, so it
        ' must stay equal to dt.TableName ("Resultado").
        TableStyle1.MappingName = dt.TableName
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Arial", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White
        TableStyle1.RowHeadersVisible = False
        ' crear columnas a gusto
        Dim cStyle1 As New DataGridTextBoxColumn
        cStyle1.HeaderText = "Empresa"
        cStyle1.NullText = ""
        cStyle1.Width = 60
        cStyle1.MappingName = "Clave_Empresa"
        TableStyle1.GridColumnStyles.Add(cStyle1)
        '-----------------
        Dim cStyle2 As New DataGridTextBoxColumn
        cStyle2.HeaderText = "Clave Maestro"
        cStyle2.NullText = ""
        cStyle2.Width = 90
        cStyle2.MappingName = "Clave_Maestro"
        TableStyle1.GridColumnStyles.Add(cStyle2)
        '-----------------
        Dim cStyle3 As New DataGridTextBoxColumn
        cStyle3.HeaderText = "Nombre"
        cStyle3.NullText = ""
        cStyle3.Width = 200
        cStyle3.MappingName = "Nombre"
        cStyle3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cStyle3)
        '-----------------
        Dim cStyle4 As New DataGridTextBoxColumn
        cStyle4.HeaderText = "Clave Clase"
        cStyle4.NullText = ""
        cStyle4.Width = 70
        cStyle4.MappingName = "Clave_Clase"
        cStyle4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cStyle4)
        '------------------
        Dim cStyle5 As New DataGridTextBoxColumn
        cStyle5.HeaderText = "Descripcion"
        cStyle5.NullText = ""
        cStyle5.Width = 100
        cStyle5.MappingName = "Descripcion"
        cStyle5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cStyle5)
        '------------------
        Dim cStyle6 As New DataGridTextBoxColumn
        cStyle6.HeaderText = "Horas"
        cStyle6.NullText = ""
        cStyle6.Width = 40
        cStyle6.MappingName = "Horas"
        cStyle6.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(cStyle6)
        '------------------
        Dim cStyle8 As New DataGridTextBoxColumn
        cStyle8.HeaderText = "Costo"
        cStyle8.NullText = ""
        cStyle8.Width = 50
        cStyle8.MappingName = "Costo"
        cStyle8.Format = "##,##0.00"
        cStyle8.Alignment = HorizontalAlignment.Right
        TableStyle1.GridColumnStyles.Add(cStyle8)
        '------------------
        Dim cStyle7 As New DataGridTextBoxColumn
        cStyle7.HeaderText = "Total"
        cStyle7.NullText = ""
        cStyle7.Width = 60
        cStyle7.MappingName = "Total"
        cStyle7.Format = "##,##0.00"
        cStyle7.Alignment = HorizontalAlignment.Right
        TableStyle1.GridColumnStyles.Add(cStyle7)

        DataGrid1.TableStyles.Add(TableStyle1)

        ' FiltraporEmpresa is called directly here because lcontinua is still False, which makes
        ' the combo events do nothing during this binding.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraporEmpresa()
            lcontinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' The dialog result is not checked; txtarchivo takes whatever FileName holds, and
    ''' btnAceptar_Click only guards against an empty path.
    ''' </summary>
    Private Sub btnbuscar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnbuscar.Click

        Me.oFile.AddExtension = True  ' make sure there's an extension 
        Me.oFile.DefaultExt = "xls" ' make sure default extension is xls 
        Me.oFile.Filter = "Archivo Excel (*.xls)|*.xls" ' set filter 

        Me.oFile.ShowDialog()
        Me.txtarchivo.Text = oFile.FileName

        btnAceptar.Enabled = True


    End Sub

    ''' <summary>
    ''' An empty path does nothing; any other path is handed to the loader, and a bad path is
    ''' reported through its catch block.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        If txtarchivo.Text <> "" Then
            llenaTablaExcel()
        End If
    End Sub

    ''' <summary>
    ''' Reads the sheet, builds the class totals and the teacher/class pairs, loads the
    ''' teacher-course records for the company and payroll type, then sorts every sheet row into dt
    ''' or dtE. Sheet columns are read by position: 0 is the company, 1 the teacher key, 2 the class
    ''' key and 3 the hours. The columns named CLAVE_EMPRESA, CLAVE_MAESTRO and CLAVE_CLASE must
    ''' also exist. Errors are shown in Form7, and the user decides whether to keep the valid rows.
    ''' </summary>
    Private Sub llenaTablaExcel()
        Try

            Dim drE As DataRow
            Dim dr1 As DataRow
            Dim dr As DataRow
            Dim tdr As DataRow()
            Dim tdr2 As DataRow()

            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()

            ' Clearing all five tables makes a second load replace the first one instead of adding
            ' to it.
            dt.Clear()
            dtE.Clear()
            dtTotales.Clear()
            dtTotalesError.Clear()
            dtTrabajadores.Clear()

            Dim da1 As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim ds As New DataSet("ds")

            'Creamos la conexión con el libro de Excel
            Dim cnx As New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & txtarchivo.Text & "; Extended Properties=Excel 8.0;")
            'Nos traemos las filas de la Hoja1 con la columna CLAVE_EMPRESA no vacía
            Dim da As New OleDbDataAdapter("select * from [Hoja1$] WHERE CLAVE_EMPRESA is not NULL", cnx)
            Dim ds1 As New DataSet

            'Llenamos el DataAdapter con las filas de Excel
            da.Fill(ds1, "Excel")
            'y cerramos la conexión
            cnx.Close()

            ' GroupByClases must run before the loop, because the loop adds hours only to
            ' dtTotales rows that already exist.
            GroupByClases(ds1.Tables("Excel"))
            GroupByTrabajadores(ds1.Tables("Excel"))

            ' Returns one row per teacher and assigned course for the selected company and payroll
            ' type, keeping only records with e.MAESTRO = 1. COLLATE makes both sides of each join
            ' compare under the same collation. cve343 is upper-cased so the 'SI'/'NO' filters
            ' below match regardless of how it is stored.
            sql = " SELECT t.cve107, t.txt93, t.txt92, t.txt91, t.cve329, upper(t.cve343) AS cve343, c.clave_curso, c.nombre_curso, c.costo_recursos  " _
                & "FROM dbENC77 t " _
                & "INNER JOIN dbENC73 n ON t.num75 = n.NUM_DOC " _
                & "                INNER JOIN dbTRABEXTRA e ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = e.clave_trabajador AND t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = e.clave_empresa " _
                & "                INNER JOIN dbDET_INSTRUCTORES_CURSOS m ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = m.clave_instructor AND t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = m.clave_empresa " _
                & "                INNER JOIN dbENC_CURSOS c ON c.CLAVE_CURSO COLLATE SQL_Latin1_General_CP1_CI_AS = m.clave_curso AND t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = c.clave_empresa  " _
                & "WHERE (t.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "') AND " _
                & "       (n.cve116 = '" & SqlTexto(cmbNomina.SelectedValue) & "') AND " _
                & "       (e.MAESTRO = 1)"
            da1.SetDataAdapter(sql)
            da1.DataAdapter.Fill(ds1, "dbENC77")

            pbar.Value = 0
            pbar.Maximum = ds1.Tables("Excel").Rows.Count

            ' hayerror describes only the current row, and every branch sets it; hayerrorbt turns
            ' True at the first failing row and stays True.
            Dim hayerror As Boolean = False
            Dim hayerrorbt As Boolean = False

            '  ------------------------------
            ' RECORREMOS EL EXCEL Y BUSCAMOS LOS ERRORES
            '  ------------------------------
            For Each dr1 In ds1.Tables("Excel").Rows()
                ' A row is accepted only if the teacher key, the class key and cve343 = 'SI' all
                ' match a single query row; the filter is built directly from the cell values.
                tdr = ds1.Tables("dbENC77").Select("cve107 = '" & dr1(1) & "' AND (CLAVE_CURSO = '" & dr1(2) & "') AND (cve343 = 'SI')")

                If tdr.Length > 0 Then
                    'NO EXISTE EL ERROR
                    hayerror = False
                    ' DATOS ENCONTRADOS
                    dr = dt.NewRow()
                    ' The row is filled before the hours are checked; it reaches dt only if
                    ' hayerror is still False at the end of the iteration.
                    dr("Clave_Empresa") = dr1(0)
                    dr("Clave_Maestro") = tdr(0)("cve107")
                    dr("Nombre") = tdr(0)("txt93").trim & " " & tdr(0)("txt91").trim & " " & tdr(0)("txt92").trim
                    dr("Clave_Clase") = dr1(2)
                    dr("Descripcion") = tdr(0)("nombre_curso")
                    dr("Horas") = 0
                    dr("Costo") = 0
                    dr("Total") = 0
                    'VALIDAMOS QUE LAS HORAS EXISTAN
                    If IsDBNull(dr1(3)) Then
                        'ERROR HORAS NULAS
                        hayerror = True
                        hayerrorbt = True
                        drE = dtE.NewRow()
                        drE("Clave_Empresa") = dr1(0)
                        drE("Clave_Maestro") = dr1(1)
                        drE("Clave_Clase") = dr1(2)
                        drE("Horas") = dr1(3)
                        drE("Error") = "El numero de horas es NULO"
                        dtE.Rows.Add(drE)
                    Else
                        'VALIDAMOS QUE SEAN DIFERENTE DE 0
                        If (CDbl(dr1(3)) = 0) Then
                            'ERROR HORAS IGUAL A 0
                            hayerror = True
                            hayerrorbt = True
                            drE = dtE.NewRow()
                            drE("Clave_Empresa") = dr1(0)
                            drE("Clave_Maestro") = dr1(1)
                            drE("Clave_Clase") = dr1(2)
                            drE("Horas") = dr1(3)
                            drE("Error") = "El numero de horas es 0"
                            dtE.Rows.Add(drE)
                        Else
                            ' For example, 3 hours with costo_recursos 150 gives Total 450.
                            dr("Horas") = dr1(3)
                            dr("Costo") = tdr(0)("costo_recursos")
                            dr("Total") = dr1(3) * tdr(0)("costo_recursos")

                            'Busca los totales en datatable dtTotales
                            tdr2 = dtTotales.Select("Clave_Clase = '" & dr1(2) & "'")
                            If tdr2.Length > 0 Then
                                tdr2(0)("Descripcion") = tdr(0)("nombre_curso")
                                tdr2(0)("Horas") += dr1(3)
                            End If

                        End If
                    End If

                Else
                    'NO EXISTE PARA TRABAJADOR
                    hayerror = True
                    hayerrorbt = True

                    drE = dtE.NewRow()
                    drE("Clave_Empresa") = dr1(0)
                    drE("Clave_Maestro") = dr1(1)
                    drE("Clave_Clase") = dr1(2)
                    drE("Horas") = dr1(3)
                    'Buscamos si existe la clave del Maestro
                    tdr = ds1.Tables("dbENC77").Select("cve107 = '" & dr1(1) & "'")
                    If tdr.Length = 0 Then
                        drE("Error") = "La clave de Maestro no Existe"
                    Else
                        'Buscamos si esta activo
                        tdr = ds1.Tables("dbENC77").Select("cve107 = '" & dr1(1) & "' AND (cve343 = 'NO')")
                        If tdr.Length > 0 Then
                            drE("Error") = "El Maestro no está activo"
                        Else
                            'Existe la clave la clase del maestro
                            tdr = ds1.Tables("dbENC77").Select("cve107 = '" & dr1(1) & "' AND (CLAVE_CURSO = '" & dr1(2) & "') ")
                            If tdr.Length = 0 Then
                                drE("Error") = "No le corresponde clave de clase"
                            End If
                        End If
                    End If
                    dtE.Rows.Add(drE)
                End If

                ' Several sheet rows for the same teacher and class become separate rows here;
                ' Exporta adds them together.
                If Not hayerror Then
                    dt.Rows.Add(dr)
                End If

                Application.DoEvents()
                pbar.PerformStep()
            Next

            ' Every row that sets hayerror also sets hayerrorbt, so this test is true when any row
            ' failed.
            If hayerror = True Or hayerrorbt = True Then
                Dim frm As New Form7
                frm.dtT = dtTotales
                frm.dtE = dtTotalesError
                frm.dtEGeneral = dtE
                frm.ShowDialog()

                Dim qquer As DialogResult
                qquer = MessageBox.Show("Se encontraron errores en la información, ¿Desea continuar? ", _
                                        "Mensaje", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

                ' On Yes, the valid rows are kept, and export is enabled only if at least one row
                ' is valid.
                If qquer = Windows.Forms.DialogResult.Yes Then
                    DataGrid1.DataSource = dt
                    If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then
                        btnexportar.Enabled = True
                    End If
                Else
                    pbar.Value = 0
                    lblcargando.Visible = False
                    pbar.Visible = False
                    ' hayerrorbt is True on this path, so export stays disabled.
                    btnexportar.Enabled = Not hayerrorbt
                    Exit Sub
                End If

            Else
                DataGrid1.DataSource = dt
                btnexportar.Enabled = Not hayerrorbt
            End If

            lblcargando.Visible = False
            pbar.Visible = False

        Catch ex As Exception
            ' Catches a missing file, a missing Hoja1 sheet or column, and a non-numeric hours
            ' cell; the label and progress bar are not hidden on this path.
            MessageBox.Show("Error en el archivo de Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSalir.Click
        Me.Dispose()
    End Sub

    Private Sub btnexportar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnexportar.Click
        Exporta()
    End Sub

    ''' <summary>
    ''' Opens one connection, logs a start entry, and then for each teacher/class pair that has
    ''' valid rows in dt deletes the existing period row and inserts the summed one, committing both
    ''' in a transaction per pair. Pairs with no valid rows are skipped, so their existing rows are
    ''' left unchanged. Pairs committed before an exception stay written. After the run the buttons
    ''' are disabled, so the file must be loaded again before another export.
    ''' </summary>
    Private Sub Exporta()

        Dim tDr() As DataRow
        Dim Dr As DataRow
        Dim da As CLS_CapaDeDatos = Nothing

        Try

            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()

            da = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim ds As New DataSet("ds")

            da.SetConnection()
            da.Command.Connection = da.Connection
            da.Command.Connection.Open()

            pbar.Value = 0
            pbar.Maximum = dtTrabajadores.Rows.Count
            lblcargando.Text = "Exportando..."

            _descripcion = "MIGRACION MAESTROS - HORAS ** INICIO **  Archivo : " & txtarchivo.Text.Trim

            CreaBitacora()
            ' Reemplazamos los registros de cada maestro y clase
            For Each Dr In dtTrabajadores.Rows
                ' dt holds only rows that passed validation, so a pair whose rows all failed
                ' returns nothing here and is skipped.
                tDr = dt.Select("(Clave_Maestro = '" & Dr("Clave_Maestro").trim & "') AND (clave_clase = '" & Dr("clave_clase").trim & "')")

                If tDr.Length > 0 Then
                    da.Command.Transaction = da.Connection.BeginTransaction()
                    ' Deleting on period, company, teacher and class first means that exporting
                    ' the same file again replaces the row instead of duplicating it.
                    da.Command.CommandText = "DELETE FROM dbMAESTROSHRS" _
                                           & " WHERE (CLAVE_PERIODO = '" & SqlTexto(lblperiodo.Text.Trim) & "') AND" _
                                           & " (CLAVE_EMPRESA = '" & SqlTexto(FiltroEmpresa.Trim) & "') AND" _
                                           & " (CLAVE_MAESTRO = '" & SqlTexto(tDr(0)("Clave_Maestro").trim) & "') AND" _
                                           & " (CLAVE_CLASE = '" & SqlTexto(tDr(0)("clave_clase").trim) & "')"

                    da.Command.ExecuteNonQuery()

                    ' INSERTAMOS EN dbMAESTROSHRS
                    Dim horas As Double = 0
                    Dim total As Double = 0
                    For Each tR As DataRow In tDr
                        horas += CDbl(tR("Horas"))
                        total += CDbl(tR("Total"))
                    Next
                    ' InvariantCulture always writes a period as the decimal separator, so 2.5
                    ' stays 2.5 in the SQL text under any Windows locale.
                    da.Command.CommandText = "INSERT INTO dbMAESTROSHRS(CLAVE_PERIODO,CLAVE_EMPRESA,CLAVE_MAESTRO,CLAVE_CLASE,NUM_HORAS,COSTO,TOTAL)" _
                                           & " VALUES ('" & SqlTexto(lblperiodo.Text.Trim) & "','" & SqlTexto(FiltroEmpresa.Trim) & "','" & SqlTexto(tDr(0)("Clave_Maestro").trim) & "','" & SqlTexto(tDr(0)("clave_clase").trim) & "', " _
                                           & horas.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(tDr(0)("Costo")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & total.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"

                    da.Command.ExecuteNonQuery()
                    da.Command.Transaction.Commit()

                    ' One log entry per exported pair, written after its commit.
                    _descripcion = "MIGRACION MAESTROS - HORAS, Operacion: ACTUALIZAR "
                    _descripcion &= ", Empresa : " & FiltroEmpresa.Trim
                    _descripcion &= ", Periodo : " & lblperiodo.Text.Trim
                    _descripcion &= ", Maestro : " & tDr(0)("Clave_Maestro").trim
                    _descripcion &= ", Clase : " & tDr(0)("clave_clase").trim
                    _descripcion &= ", Horas : " & horas
                    _descripcion &= ", Costo : " & tDr(0)("Costo")
                    _descripcion &= ", Total : " & total

                    CreaBitacora()

                End If

                Application.DoEvents()
                pbar.PerformStep()

            Next

            da.Command.Connection.Close()
            _descripcion = "MIGRACION MAESTROS - HORAS ** TERMINO **"
            CreaBitacora()

            ' Clearing the grid and the path forces a fresh load before the next export.
            DataGrid1.DataSource = Nothing
            txtarchivo.Text = ""
            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Closes the connection only if it is open, because the exception may come from before
            ' the connection was created or opened.
            If da IsNot Nothing AndAlso da.Connection IsNot Nothing AndAlso da.Connection.State <> System.Data.ConnectionState.Closed Then
                da.Connection.Close()
            End If
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' These lines run after both success and failure.
        lblcargando.Visible = False
        pbar.Visible = False
        btnAceptar.Enabled = False
        btnexportar.Enabled = False

    End Sub

    ''' <summary>
    ''' Reads the course catalog for the company and seeds dtTotales with one row per distinct sheet
    ''' class key, using the course name as the description or "** NO EXISTE **" when the catalog
    ''' has no such key. Hours start at 0 and are added later by llenaTablaExcel.
    ''' </summary>
    Private Sub GroupByClases(ByVal Tabla As DataTable)
        Dim dr As DataRow
        Dim drT As DataRow
        Dim tDr() As DataRow


        Dim ds1 As New DataSet("ds")

        ' Uses the form-level da and overwrites the shared sql field.
        sql = " SELECT * FROM dbENC_CURSOS WHERE (CLAVE_EMPRESA = '" & SqlTexto(FiltroEmpresa.Trim) & "') "
        da.SetDataAdapter(sql)
        da.DataAdapter.Fill(ds1, "CatCursos")


        For Each dr In Tabla.Rows()
            ' Unlike GroupByTrabajadores, the class key is not trimmed here, so keys that differ
            ' only by spaces form separate totals.
            tDr = dtTotales.Select("Clave_Clase = '" & dr("CLAVE_CLASE") & "'")


            If tDr.Length = 0 Then
                drT = dtTotales.NewRow()
                drT("Clave_Clase") = dr("CLAVE_CLASE")
                drT("Descripcion") = "** NO EXISTE **"
                drT("Horas") = 0

                Dim tD() As DataRow
                tD = ds1.Tables("CatCursos").Select("CLAVE_CURSO = '" & dr("CLAVE_CLASE") & "'")
                If tD.Length > 0 Then
                    drT("Descripcion") = tD(0)("nombre_curso")
                End If
                dtTotales.Rows.Add(drT)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Collects the distinct teacher/class pairs using trimmed keys: sheet rows T1/C1, T1/C1 and
    ''' T1/C2 give two pairs. The stored values are the untrimmed cells, and Exporta trims them
    ''' again before using them.
    ''' </summary>
    Private Sub GroupByTrabajadores(ByVal Tabla As DataTable)


        Dim dr As DataRow
        Dim dr1 As DataRow
        Dim tDr() As DataRow

        For Each dr In Tabla.Rows()
            tDr = dtTrabajadores.Select("(CLAVE_MAESTRO = '" & dr("CLAVE_MAESTRO").trim & "') AND (CLAVE_CLASE = '" & dr("CLAVE_CLASE").trim & "')")

            If tDr.Length = 0 Then
                dr1 = dtTrabajadores.NewRow()
                dr1("CLAVE_MAESTRO") = dr("CLAVE_MAESTRO")
                dr1("CLAVE_CLASE") = dr("CLAVE_CLASE")
                dtTrabajadores.Rows.Add(dr1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up the period for the selected payroll type and company in the system database named
    ''' by gCONFIG.DbSystem, keeping only header rows whose txt61 equals the detail row's cve64.
    ''' Only the first row is used; with no rows, the labels are cleared and export is disabled,
    ''' because Exporta writes lblperiodo into every row.
    ''' </summary>
    Private Sub FiltraPeriodos()

        Dim ClaveNomina As String = cmbNomina.SelectedValue

        sql = " SELECT E.txt61 AS CLAVE_PERIODO, ejercicio " _
            & " FROM " & gCONFIG.DbSystem & ".dbo.dbENC46 E INNER JOIN " _
            & gCONFIG.DbSystem & ".dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC " _
            & " where (E.txt61 = D.cve64) and " _
            & " (E.cve63 = '" & SqlTexto(ClaveNomina.Trim) & "') and " _
            & " (E.clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) & "') "

        da.SetDataAdapter(sql)
        Dim dts As New DataSet("ds")
        da.DataAdapter.Fill(dts, "Periodo")

        If dts.Tables("Periodo").Rows.Count > 0 Then
            lblperiodo.Text = dts.Tables("Periodo").Rows(0)("CLAVE_PERIODO")
            lblEjercicio.Text = dts.Tables("Periodo").Rows(0)("ejercicio")
        Else
            lblperiodo.Text = ""
            lblEjercicio.Text = ""
            btnexportar.Enabled = False
        End If

    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbNomina.SelectedIndexChanged

        ' Skipped while Load is still binding the selectors.
        If lcontinua Then
            FiltraPeriodos()
        End If

    End Sub

    ''' <summary>
    ''' Sets FiltroEmpresa before anything else, because the payroll-type catalog and FiltraPeriodos
    ''' both read it. Once lcontinua is True, rebinding cmbNomina can also fire its
    ''' SelectedIndexChanged handler, so FiltraPeriodos may run twice; the explicit call covers the
    ''' first load, when that handler does nothing.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        FiltraPeriodos()
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraporEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Writes _descripcion to the user log, together with the date, time, login, executable and
    ''' form name, and the machine name. A failure only shows a message, so the export continues
    ''' even when logging fails.
    ''' </summary>
    Private Sub CreaBitacora()
        Try

            Dim oParam As New CLS_PARAMETROS

            '---------------------------------------
            _descripcion = Mid(_descripcion, 1, 2000)
            '---------------------------------------

            With oParam
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                ' Environ reads the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")

                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Enables or disables all inputs together and always clears the period labels; on a successful
    ''' load, FiltraporEmpresa fills them again right after.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        txtarchivo.Enabled = Valor
        btnbuscar.Enabled = Valor
        lblperiodo.Text = ""
        lblEjercicio.Text = ""
    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can be placed inside a quoted SQL literal: A'B becomes
    ''' A''B. Convert.ToString turns Nothing into an empty string.
    ''' </summary>
    Private Function SqlTexto(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function

End Class
