' Loads a spreadsheet of employee account or card numbers for one chosen company, checks each row
' against that company's workers, and writes the accepted values to the database. Load builds the
' in-memory tables and grid style and fills the company list. Picking a file enables Aceptar,
' whose handler reads the sheet and calls llenaTablaExcel. That routine splits the rows into
' accepted ones (dt, shown in the grid) and rejected ones (dtE, shown in Form9). Export is enabled
' only when no row was rejected; Exporta then updates one worker at a time from dtTrabajadores and
' dt, optionally after blanking the chosen field for the whole company. Each export stage writes a
' user log entry through CreaBitacora.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.ZALBENO
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml

Public Class Form10
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the sheet rows that passed validation; it is both the grid source and where Exporta
    ''' reads the values it writes, and its name "Resultado" is what TableStyle1 maps to.
    ''' </summary>
    Dim dt As New DataTable("Resultado")
    ''' <summary>
    ''' One row per rejected sheet row with the reason text; it is handed to Form9 when any row
    ''' fails.
    ''' </summary>
    Dim dtE As New DataTable("ResultadoE")
    Dim dtTotales As New DataTable("Totales")
    Dim dtTotalesError As New DataTable("TotalesError")

    ''' <summary>
    ''' Distinct worker keys from the sheet, built by GroupByTrabajadores; Exporta walks this table,
    ''' so a worker listed twice in the sheet is updated once.
    ''' </summary>
    Dim dtTrabajadores As New DataTable("Trabajadores")
    Dim TableStyle1 As New DataGridTableStyle
    Dim dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Key of the company selected in cmbEmpresa; it filters the validation query and appears in
    ''' the WHERE clause of every UPDATE in Exporta.
    ''' </summary>
    Private FiltroEmpresa As String
    Dim da As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
    Private sql As String
    ''' <summary>
    ''' Stays False until Load has bound the company combo, so SelectedIndexChanged events raised
    ''' during binding don't read SelectedValue early.
    ''' </summary>
    Private lcontinua As Boolean = False

    ''' <summary>
    ''' Text of the next log entry; Exporta sets it just before each CreaBitacora call, which reads
    ''' it.
    ''' </summary>
    Private _descripcion As String


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region



    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Index 0 of cmbCargar is the bank account field, and index 0 of cmbOperacion is the mode
        ' without the blanking pass in Exporta; both action buttons wait for a file and a clean
        ' validation.
        cmbCargar.SelectedIndex = 0
        cmbOperacion.SelectedIndex = 0
        btnAceptar.Enabled = False
        btnexportar.Enabled = False

        ' Clave_Empresa is stored but gets no column style below, so the grid does not display it.
        dt.Columns.Add("Clave_Empresa", GetType(String))
        dt.Columns.Add("Clave_Trabajador", GetType(String))
        dt.Columns.Add("Nombre", GetType(String))
        dt.Columns.Add("Cuenta", GetType(String))
        dt.Columns.Add("Banco", GetType(String))

        dtE.Columns.Add("Clave_Empresa", GetType(String))
        dtE.Columns.Add("Clave_Trabajador", GetType(String))
        dtE.Columns.Add("Nombre", GetType(String))
        dtE.Columns.Add("Error", GetType(String))

        dtTrabajadores.Columns.Add("Clave_Trabajador", GetType(String))

        '******************************************************************************************
        'Formato al DataGrid ----------------------------------------------------------->
        TableStyle1.MappingName = dt.TableName
        ' TableStyle1 is tied to dt by table name, so these colours and the four column styles
        ' apply only while the grid shows dt.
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

        'FORMATO COLUMNAS DE LA TABLA
        Dim ColumnStyle1 As New DataGridTextBoxColumn
        ' Each MappingName must equal a dt column name, or that grid column stays empty.
        ColumnStyle1.HeaderText = "Clave_Trabajador"
        ColumnStyle1.NullText = ""
        ColumnStyle1.Width = 100
        ColumnStyle1.MappingName = "Clave_Trabajador"
        TableStyle1.GridColumnStyles.Add(ColumnStyle1)

        Dim ColumnStyle2 As New DataGridTextBoxColumn
        ColumnStyle2.HeaderText = "Nombre"
        ColumnStyle2.NullText = ""
        ColumnStyle2.Width = 250
        ColumnStyle2.MappingName = "Nombre"
        TableStyle1.GridColumnStyles.Add(ColumnStyle2)

        Dim ColumnStyle3 As New DataGridTextBoxColumn
        ColumnStyle3.HeaderText = "Cuenta"
        ColumnStyle3.NullText = ""
        ColumnStyle3.Width = 150
        ColumnStyle3.MappingName = "Cuenta"
        ColumnStyle3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle3)

        Dim ColumnStyle4 As New DataGridTextBoxColumn
        ColumnStyle4.HeaderText = "Banco"
        ColumnStyle4.NullText = ""
        ColumnStyle4.Width = 60
        ColumnStyle4.MappingName = "Banco"
        ColumnStyle4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle4)

        '****************************************
        DataGrid1.TableStyles.Add(TableStyle1)


        'LLENA COMBO COMPAÑIAS ----------------------------------------------------------->
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO.Login.Trim)

        ' With no companies for the user, the file controls stay disabled and lcontinua stays
        ' False, so nothing can be loaded.
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtCOMPANIAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)
            ' Called directly because the SelectedIndexChanged handler ignores changes until
            ' lcontinua is set on the next line.
            FiltraporEmpresa()
            lcontinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub

    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click
        ' Only .xls files are offered; the chosen path goes into txtarchivo, which btnAceptar
        ' reads.
        oFile.AddExtension = True
        oFile.DefaultExt = "xls"
        oFile.Filter = "Archivo Excel (*.xls)|*.xls"
        oFile.ShowDialog()

        txtarchivo.Text = oFile.FileName

        btnAceptar.Enabled = True
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim dtSales As DataTable
        'Agarra el Nombre de la Hoja
        Dim ds As DataSet

        ' The first table from GetExcelData is taken as the sheet; llenaTablaExcel reads its
        ' columns by position.
        If Not txtarchivo.Text = "" Then
            ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim())
            dtSales = ds.Tables(0)
            llenaTablaExcel(dtSales)
        End If

    End Sub

    ''' <summary>
    ''' Expects sheet columns by position: 0 company key, 1 worker key, 2 account or card number, 3
    ''' bank, plus a column named CLAVE_TRABAJADOR for GroupByTrabajadores. Each sheet row ends up
    ''' in exactly one of dt or dtE.
    ''' </summary>
    Private Sub llenaTablaExcel(ByVal dtexcel As DataTable)
        ' The data layer is built from Config.xml next to the executable; without that file
        ' nothing is read.
        If System.IO.File.Exists(Application.StartupPath & "\Config.xml") Then
            Try
                lblcargando.Visible = True
                pbar.Visible = True
                ' DoEvents lets the label and progress bar paint before the query blocks the UI
                ' thread.
                Application.DoEvents()

                ' Result tables are emptied so a second load does not mix with rows from an
                ' earlier file.
                dt.Clear()
                dtE.Clear()
                dtTotales.Clear()
                dtTotalesError.Clear()

                Dim da As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
                Dim dsPerson As New DataSet("ds")
                Dim ds As New DataSet
                Dim row As DataRow
                Dim rowe As DataRow
                Dim foundr() As DataRow
                Dim ldatos As Boolean

                GroupByTrabajadores(dtexcel)

                '***************************************************************************************************************
                '***************************************************************************************************************
                sql = " SELECT t.cve107, t.txt93, t.txt92, t.txt91, t.cve329, t.cve340, upper(t.cve343) AS cve343  FROM dbENC77 t" & _
                      " WHERE (t.cve340 = '" & FiltroEmpresa.Trim & "') "

                ' The query above loads every worker of the selected company once, and all later
                ' lookups run in memory on that copy; cve343 is upper-cased so the 'NO' tests
                ' below match whatever case is stored.
                da.SetDataAdapter(sql)
                da.DataAdapter.Fill(ds, "dbENC77")

                '***************************************************************************************************************
                '***************************************************************************************************************

                '*Formato Xls *******************************************************
                pbar.Value = 0
                ' One PerformStep per sheet row, so the bar fills when the loop ends.
                pbar.Maximum = dtexcel.Rows.Count
                '********************************************************************

                ldatos = False
                Dim lerror As Boolean = False
                For Each row In dtexcel.Rows

                    ' A row is accepted only if both the worker key and the sheet's company key
                    ' match a loaded worker whose cve343 is not 'NO'. A null cve343 counts as not
                    ' 'NO'. Because only the selected company was loaded, a sheet row naming
                    ' another company fails here.
                    foundr = ds.Tables("dbENC77").Select("(cve107 = '" & row(1) & "') AND (cve340 = '" & row(0) & "') AND (ISNULL(cve343, '') <> 'NO')")

                    If foundr.Length > 0 Then
                        ' Reset for each row; True means the row goes to dtE and its rowe is never
                        ' added to dt.
                        ldatos = False

                        rowe = dt.NewRow()
                        rowe("Clave_Empresa") = row(0)
                        rowe("Clave_Trabajador") = foundr(0)("cve107")
                        ' The name is txt93, txt91 and txt92 in that order, each trimmed and
                        ' joined by single spaces.
                        rowe("Nombre") = foundr(0)("txt93").trim & " " & foundr(0)("txt91").trim & " " & foundr(0)("txt92").trim

                        ' A null account and a blank account get different messages, but both
                        ' reject the row.
                        If IsDBNull(row(2)) Then
                            ldatos = True
                            lerror = True
                            Dim rowerror As DataRow
                            rowerror = dtE.NewRow()
                            rowerror("Clave_Empresa") = row(0)
                            rowerror("Clave_Trabajador") = row(1)
                            rowerror("Nombre") = foundr(0)("txt93").trim & " " & foundr(0)("txt91").trim & " " & foundr(0)("txt92").trim
                            rowerror("Error") = "Campo Cuenta es NULO"
                            dtE.Rows.Add(rowerror)
                        ElseIf row(2).ToString.Trim = String.Empty Then
                            ldatos = True
                            lerror = True

                            Dim rowerror As DataRow
                            rowerror = dtE.NewRow()
                            rowerror("Clave_Empresa") = row(0)
                            rowerror("Clave_Trabajador") = row(1)
                            rowerror("Nombre") = foundr(0)("txt93").trim & " " & foundr(0)("txt91").trim & " " & foundr(0)("txt92").trim
                            rowerror("Error") = "Campo Cuenta es 0"
                            dtE.Rows.Add(rowerror)
                        Else
                            ' The bank is copied as it is, even when empty; only the account
                            ' column is checked.
                            rowe("Cuenta") = row(2)
                            rowe("Banco") = row(3)
                        End If

                    Else

                        ' Unmatched row. The lookups below only choose the reason text; the row is
                        ' rejected either way.
                        ldatos = True
                        lerror = True

                        Dim rowerror As DataRow
                        rowerror = dtE.NewRow()
                        rowerror("Clave_Empresa") = row(0)
                        rowerror("Clave_Trabajador") = row(1)
                        ' Searches by worker key alone, within the selected company's workers.
                        foundr = ds.Tables("dbENC77").Select("cve107 = '" & row(1) & "'")

                        ' The key is not among the selected company's workers at all.
                        If foundr.Length = 0 Then
                            rowerror("Nombre") = ""
                            rowerror("Error") = "Trabajador no Existe en Empresa"
                        Else
                            ' If the worker exists and is not flagged NO, the sheet names
                            ' another company, and the error row says so.
                            foundr = ds.Tables("dbENC77").Select("cve107 = '" & row(1) & "' AND (cve343 = 'NO')")

                            ' The worker exists but is flagged NO.
                            If foundr.Length > 0 Then
                                rowerror("Nombre") = foundr(0)("txt93").trim & " " & foundr(0)("txt91").trim & " " & foundr(0)("txt92").trim
                                rowerror("Error") = "El Trabajador no está Activo"
                            Else
                                foundr = ds.Tables("dbENC77").Select("cve107 = '" & row(1) & "'")
                                rowerror("Nombre") = foundr(0)("txt93").trim & " " & foundr(0)("txt91").trim & " " & foundr(0)("txt92").trim
                                rowerror("Error") = "La Empresa del archivo no corresponde a la Empresa seleccionada"
                            End If
                        End If


                        dtE.Rows.Add(rowerror)
                    End If
                    ' rowe was created with NewRow but is attached only for accepted rows; a
                    ' rejected row's rowe is discarded.
                    If ldatos = False Then
                        dt.Rows.Add(rowe)
                    End If
                    Application.DoEvents()
                    pbar.PerformStep()
                Next
                Me.DataGrid1.DataSource = dt


                ' A single rejected row blocks export of the whole file; the sheet has to be
                ' corrected and loaded again.
                Me.btnexportar.Enabled = Not lerror

                If lerror = True Then
                    ' Form9 is shown modally with the full error table before the progress
                    ' controls are hidden.
                    Dim dialogofrm As New Form9
                    dialogofrm.dtEGeneral = dtE
                    dialogofrm.ShowDialog()
                End If

                '*Formato Xls*********************************************************
                lblcargando.Visible = False
                pbar.Visible = False
                '*********************************************************************


            Catch ex As Exception
                ' Any failure while reading or validating leaves export disabled.
                Me.btnexportar.Enabled = False
                MessageBox.Show("Error en el archivo de Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Else
            MessageBox.Show("Erro grave no existe el archivo : " & Application.StartupPath & "\Config.xml", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub



    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose()
    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        Exporta()
    End Sub

    ''' <summary>
    ''' Opens one connection and reuses it for every command. If cmbOperacion is set to the blanking
    ''' mode, it first blanks the chosen field for the whole company. It then writes each worker's
    ''' value from dt, logging before, during and after the run.
    ''' </summary>
    Private Sub Exporta()
        Dim da As CLS_CapaDeDatos = Nothing
        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()
            da = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim dsPerson As New DataSet("ds")
            Dim foundm() As DataRow

            ' The connection opened here serves every UPDATE below and is closed at the end or in
            ' the Catch block.
            da.SetConnection()
            da.Command.Connection = da.Connection
            da.Command.Connection.Open()

            pbar.Value = 0
            pbar.Maximum = dtTrabajadores.Rows.Count
            lblcargando.Text = "Exportando..."

            ' The blanking pass covers every worker of the company, so workers missing from the
            ' sheet are left with an empty field afterwards.
            If cmbOperacion.SelectedIndex = 1 Then
                _descripcion = "CARGA DE CUENTAS ** DEPURANDO **  Empresa : " & FiltroEmpresa.Trim() & ", Cuentas : " & cmbCargar.Text.ToUpper.Trim
                CreaBitacora()

                da.Command.Parameters.Clear()
                ' cmbCargar picks the target. Modes 0 to 2 update dbENC73 rows joined to dbENC77
                ' through num75 = NUM_DOC, and modes 3 and 4 update dbTRABEXTRA by clave_empresa.
                Select Case cmbCargar.SelectedIndex
                    Case 0
                        'Cuenta Bancaria
                        da.Command.CommandText = "UPDATE N SET N.txt125 = '' " & _
                                               "FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " & _
                                               "WHERE (T.cve340 = ?)"
                    Case 1
                        'Numero de Tarjeta Bancaria
                        da.Command.CommandText = "UPDATE N SET N.numero_tarjeta = '' " & _
                                               "FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " & _
                                               "WHERE (T.cve340 = ?)"
                    Case 2
                        'CuentaCLABE
                        da.Command.CommandText = "UPDATE N SET N.CLABE = '' " & _
                                               "FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " & _
                                               "WHERE (T.cve340 = ?)"

                    Case 3
                        'Cuenta SIVALE
                        da.Command.CommandText = "UPDATE dbTRABEXTRA SET cuenta_sivale = '' WHERE (clave_empresa = ?)"

                    Case 4
                        'Numero de Tarjeta SIVALE
                        da.Command.CommandText = "UPDATE dbTRABEXTRA SET tarjeta_sivale = '' WHERE (clave_empresa = ?)"

                End Select
                ' The single ? placeholder receives the company key.
                AgregaParametro(da.Command, FiltroEmpresa.Trim)
                da.Command.ExecuteNonQuery()
            End If

            _descripcion = "CARGA DE CUENTAS ** INICIO **  Empresa : " & FiltroEmpresa.Trim() & ", Archivo : " & txtarchivo.Text.Trim() & ", Cuentas : " & cmbCargar.Text.ToUpper.Trim
            CreaBitacora()

            ' For each distinct worker, foundm(0) takes the first accepted dt row with that key.
            ' If the sheet lists a worker twice, the first row's values are the ones written.
            For Each rowt As DataRow In dtTrabajadores.Rows
                foundm = dt.Select("(Clave_Trabajador = '" & rowt("Clave_Trabajador").trim() & "')")

                ' Workers with no accepted row in dt are skipped without a log entry.
                If foundm.Length > 0 Then
                    ' OLE DB ? placeholders are positional, so the AgregaParametro calls must
                    ' follow the order of the ? marks. Clearing first keeps the previous worker's
                    ' values out of this command.
                    da.Command.Parameters.Clear()
                    Select Case cmbCargar.SelectedIndex
                        Case 0
                            'Cuenta Bancaria
                            da.Command.CommandText = "UPDATE N SET N.BANCO = ?, N.txt125 = ? " & _
                                                   "FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " & _
                                                   "WHERE (T.cve340 = ?) AND (T.cve107 = ?)"
                            AgregaParametro(da.Command, foundm(0)("Banco").trim)
                            AgregaParametro(da.Command, foundm(0)("Cuenta").trim)
                            AgregaParametro(da.Command, FiltroEmpresa.Trim)
                            AgregaParametro(da.Command, foundm(0)("Clave_Trabajador").trim)

                        Case 1
                            'Numero de Tarjeta Bancaria
                            da.Command.CommandText = "UPDATE N SET N.BANCO = ?, N.numero_tarjeta = ? " & _
                                                   "FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " & _
                                                   "WHERE (T.cve340 = ?) AND (T.cve107 = ?)"
                            ' In modes 0 and 1 the bank is written too, and the sheet's Cuenta
                            ' column supplies the card number in mode 1.
                            AgregaParametro(da.Command, foundm(0)("Banco").trim)
                            AgregaParametro(da.Command, foundm(0)("Cuenta").trim)
                            AgregaParametro(da.Command, FiltroEmpresa.Trim)
                            AgregaParametro(da.Command, foundm(0)("Clave_Trabajador").trim)

                        Case 2
                            'CuentaCLABE
                            da.Command.CommandText = "UPDATE N SET N.CLABE = ? " & _
                                                   "FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC " & _
                                                   "WHERE (T.cve340 = ?) AND (T.cve107 = ?)"
                            ' The CLABE and SIVALE modes write only the Cuenta column; the sheet's
                            ' bank is ignored.
                            AgregaParametro(da.Command, foundm(0)("Cuenta").trim)
                            AgregaParametro(da.Command, FiltroEmpresa.Trim)
                            AgregaParametro(da.Command, foundm(0)("Clave_Trabajador").trim)
                        Case 3
                            'Cuenta SIVALE
                            da.Command.CommandText = "UPDATE dbTRABEXTRA SET cuenta_sivale = ? WHERE (clave_empresa = ?) AND (CLAVE_TRABAJADOR = ?)"
                            AgregaParametro(da.Command, foundm(0)("Cuenta").trim)
                            AgregaParametro(da.Command, FiltroEmpresa.Trim)
                            AgregaParametro(da.Command, foundm(0)("Clave_Trabajador").trim())

                        Case 4
                            'Numero de Tarjeta SIVALE
                            da.Command.CommandText = "UPDATE dbTRABEXTRA SET tarjeta_sivale = ? WHERE (clave_empresa = ?) AND (CLAVE_TRABAJADOR = ?)"
                            AgregaParametro(da.Command, foundm(0)("Cuenta").trim)
                            AgregaParametro(da.Command, FiltroEmpresa.Trim)
                            AgregaParametro(da.Command, foundm(0)("Clave_Trabajador").trim())

                    End Select


                    ' One UPDATE per worker. No transaction is started here, so updates that
                    ' already ran stay in place if a later one fails.
                    da.Command.ExecuteNonQuery()


                    ' Per-worker log entry with the values just written.
                    _descripcion = "CARGA DE CUENTAS, Cargando Cuentas : " & cmbCargar.Text.ToUpper.Trim
                    _descripcion &= ", Empresa : " & FiltroEmpresa.Trim
                    _descripcion &= ", Trabajador : " & foundm(0)("Clave_Trabajador").trim
                    _descripcion &= ", Nombre : " & foundm(0)("Nombre").trim
                    _descripcion &= ", Cuenta : " & foundm(0)("Cuenta").trim
                    CreaBitacora()

                End If

                Application.DoEvents()
                pbar.PerformStep()

            Next
            da.Command.Connection.Close()


            _descripcion = "CARGA DE CUENTAS ** TERMINO **"
            CreaBitacora()

            ' The grid and path are cleared, and the buttons are disabled after the Try block, so
            ' a new file must be loaded before another export.
            Me.DataGrid1.DataSource = Nothing
            txtarchivo.Text = ""

            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Catch ex As Exception
            ' Closes the connection only if it was actually created and opened before the failure.
            If Not da Is Nothing AndAlso Not da.Command Is Nothing AndAlso Not da.Command.Connection Is Nothing AndAlso da.Command.Connection.State = ConnectionState.Open Then
                da.Command.Connection.Close()
            End If
            MessageBox.Show("Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Runs after both success and failure, so the progress controls are always hidden
        ' afterwards.
        lblcargando.Visible = False
        pbar.Visible = False

        btnAceptar.Enabled = False
        btnexportar.Enabled = False
    End Sub
    ''' <summary>
    ''' Creates an unnamed parameter through the command's own provider and appends it; only its
    ''' position ties it to a ? in CommandText.
    ''' </summary>
    Private Sub AgregaParametro(ByVal cmd As System.Data.IDbCommand, ByVal valor As Object)
        Dim p As System.Data.IDbDataParameter = cmd.CreateParameter()
        p.Value = valor
        cmd.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' Adds each worker key not already present, so sheet rows with keys 0012, 0015 and 0012 give
    ''' two rows in dtTrabajadores. The lookup trims the key, but the stored value is the sheet's
    ''' value as it is.
    ''' </summary>
    Private Sub GroupByTrabajadores(ByVal Tabla As DataTable)
        Dim foundr() As DataRow
        Dim rowe As DataRow

        For Each rowt As DataRow In Tabla.Rows
            foundr = dtTrabajadores.Select("CLAVE_TRABAJADOR = '" & rowt("CLAVE_TRABAJADOR").trim() & "'")
            If foundr.Length = 0 Then
                rowe = dtTrabajadores.NewRow()
                rowe("CLAVE_TRABAJADOR") = rowt("CLAVE_TRABAJADOR")
                dtTrabajadores.Rows.Add(rowe)
            End If
        Next

    End Sub

    '***************************************************************************************
    ' Filtro por Empresa
    '***************************************************************************************
    Private Sub FiltraporEmpresa()

        ' SelectedValue is the CLAVE_COMPANIA of the chosen row, because of the ValueMember set in
        ' Load.
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the events raised while Load binds the combo.
        If lcontinua Then
            FiltraporEmpresa()
        End If
    End Sub

    '***************************************************************************************
    'CREA BITACORA
    '***************************************************************************************
    Private Sub CreaBitacora()

        Try
            Dim obj As New CLS_PARAMETROS()
            With obj

                ' Mid keeps the first 2000 characters, so a 2300-character description is cut to
                ' 2000 and a shorter one is unchanged.
                _descripcion = Mid(_descripcion, 1, 2000)

                ' Date and time are stored in separate fields, the time as 24-hour text.
                .Bita_Fecha = CDate(Now().Date)
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' The error is shown but not rethrown, so an export goes on even when a log entry
            ' fails.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    '***************************************************************************************
    'HABILITA CONTROLES
    '***************************************************************************************
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' Toggles only the company combo, the path box and the browse button; Aceptar and export
        ' are enabled elsewhere.
        Me.cmbEmpresa.Enabled = Valor

        Me.txtarchivo.Enabled = Valor
        Me.btnbuscar.Enabled = Valor
    End Sub
End Class
