' Loads worker account numbers from an Excel sheet, checks each row against the worker table of
' the selected company, and writes the valid accounts into one of five account fields. Load builds
' the tables, the grid style and the company list, browsing picks the file, and Aceptar runs
' llenaTablaExcel. That method fills dt with accepted rows, dtE with rejected rows and their
' reasons, and dtTrabajadores with the distinct worker keys. Export is enabled only when no row
' was rejected; Exporta then walks dtTrabajadores, finds each worker in dt and runs one UPDATE per
' worker, logging every step through CreaBitacora. FiltroEmpresa scopes both the validation query
' and every UPDATE.
Imports System.Data.OleDb
Imports System.IO
Imports LORVAVEX.ZALBENO

Public Class Form8
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Rows that passed validation. It is the grid's data source, and Exporta reads each worker's
    ''' account from it.
    ''' </summary>
    Private dt As New DataTable("Resultado")
    ''' <summary>
    ''' Rejected rows, each with a text reason in Error. The whole table is handed to Form9 when any
    ''' row fails.
    ''' </summary>
    Private dtE As New DataTable("ResultadoE")
    Private dtTotales As New DataTable("Totales")
    Private dtTotalesError As New DataTable("TotalesError")
    ''' <summary>
    ''' Distinct worker keys from the loaded sheet, filled by GroupByTrabajadores. Exporta loops
    ''' over this table, so each worker is updated once.
    ''' </summary>
    Private dtTrabajadores As New DataTable("Trabajadores")
    Private TableStyle1 As New DataGridTableStyle
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Company key taken from cmbEmpresa.SelectedValue. It filters the worker query and every
    ''' export UPDATE.
    ''' </summary>
    Private FiltroEmpresa As String
    Private da As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
    Private sql As String
    ''' <summary>
    ''' Binding the company list raises SelectedIndexChanged during Load. This flag stays False
    ''' until binding is finished, so those early events are ignored.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Text of the next log entry. It must be set before each CreaBitacora call, which reads it and
    ''' truncates it.
    ''' </summary>
    Private _descripcion As String

    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbCargar.SelectedIndex = 0
        cmbOperacion.SelectedIndex = 0
        Me.btnAceptar.Enabled = False
        Me.btnexportar.Enabled = False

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

        ' The style maps to dt by table name ("Resultado"). Clave_Empresa gets no column style, so
        ' the grid shows only the four styled columns.
        TableStyle1.MappingName = dt.TableName
        TableStyle1.AlternatingBackColor = System.Drawing.Color.GhostWhite
        TableStyle1.BackColor = System.Drawing.Color.GhostWhite
        TableStyle1.ForeColor = System.Drawing.Color.MidnightBlue
        TableStyle1.GridLineColor = System.Drawing.Color.RoyalBlue
        TableStyle1.HeaderBackColor = System.Drawing.Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Arial", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = System.Drawing.Color.Lavender
        TableStyle1.LinkColor = System.Drawing.Color.Teal
        TableStyle1.SelectionBackColor = System.Drawing.Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = System.Drawing.Color.White
        TableStyle1.RowHeadersVisible = False

        Dim ColumnStyle_Clave_Trabajador As New DataGridTextBoxColumn
        ColumnStyle_Clave_Trabajador.HeaderText = "Clave_Trabajador"
        ColumnStyle_Clave_Trabajador.NullText = ""
        ColumnStyle_Clave_Trabajador.Width = 100
        ColumnStyle_Clave_Trabajador.MappingName = "Clave_Trabajador"

        TableStyle1.GridColumnStyles.Add(ColumnStyle_Clave_Trabajador)

        Dim ColumnStyle_Nombre As New DataGridTextBoxColumn
        ColumnStyle_Nombre.HeaderText = "Nombre"
        ColumnStyle_Nombre.NullText = ""
        ColumnStyle_Nombre.Width = 250
        ColumnStyle_Nombre.MappingName = "Nombre"

        TableStyle1.GridColumnStyles.Add(ColumnStyle_Nombre)

        Dim ColumnStyle_Cuenta As New DataGridTextBoxColumn
        ColumnStyle_Cuenta.HeaderText = "Cuenta"
        ColumnStyle_Cuenta.NullText = ""
        ColumnStyle_Cuenta.Width = 150
        ColumnStyle_Cuenta.MappingName = "Cuenta"
        ColumnStyle_Cuenta.Alignment = HorizontalAlignment.Left

        TableStyle1.GridColumnStyles.Add(ColumnStyle_Cuenta)

        Dim ColumnStyle_Banco As New DataGridTextBoxColumn
        ColumnStyle_Banco.HeaderText = "Banco"
        ColumnStyle_Banco.NullText = ""
        ColumnStyle_Banco.Width = 150
        ColumnStyle_Banco.MappingName = "Banco"
        ColumnStyle_Banco.Alignment = HorizontalAlignment.Left

        TableStyle1.GridColumnStyles.Add(ColumnStyle_Banco)

        Me.DataGrid1.TableStyles.Add(TableStyle1)


        ' Companies available to the logged-in user. When none come back, the company box, file
        ' path and browse button stay disabled, and lcontinua stays False.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtCOMPANIAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraporEmpresa()
            lcontinua = True
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' The Aceptar button is enabled even when the dialog is cancelled. btnAceptar_Click then does
    ''' nothing unless the path text is non-empty.
    ''' </summary>
    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click
        Me.oFile.AddExtension = True
        Me.oFile.DefaultExt = "xls"
        Me.oFile.Filter = "Archivo Excel (*.xls)|*.xls"
        Me.oFile.ShowDialog()
        Me.txtarchivo.Text = Me.oFile.FileName

        Me.btnAceptar.Enabled = True
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If Me.txtarchivo.Text <> "" Then
            llenaTablaExcel()
        End If
    End Sub

    Private Sub llenaTablaExcel()
        ' The data layer that runs the worker query is built from Config.xml, so loading stops
        ' with a message when that file is missing.
        If Not File.Exists(Application.StartupPath & "\Config.xml") Then
            MessageBox.Show("Erro grave no existe el archivo : " & Application.StartupPath & "\Config.xml", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Try
            Me.lblcargando.Visible = True
            Me.pbar.Visible = True
            Application.DoEvents()
            ' All result tables are cleared so that a reload shows only the current file's rows.
            Me.dt.Clear()
            Me.dtE.Clear()
            Me.dtTotales.Clear()
            Me.dtTotalesError.Clear()
            Dim elda As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim elds As New DataSet("ds")
            ' The ACE OLEDB provider with Excel 8.0 properties reads .xls workbooks. The first
            ' sheet row supplies the column names.
            Dim oConn As OleDbConnection = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & Me.txtarchivo.Text & "; Extended Properties=Excel 8.0;")
            ' Only sheet Hoja1 is read, and rows with an empty CLAVE_EMPRESA are skipped. The loop
            ' below reads columns by position: 0 is company, 1 is worker and 2 is account.
            Dim da As OleDbDataAdapter = New OleDbDataAdapter("select * from [Hoja1$] WHERE CLAVE_EMPRESA is not NULL", oConn)
            Dim ds As DataSet = New DataSet()

            da.Fill(ds, "Excel")
            oConn.Close()

            Me.GroupByTrabajadores(ds.Tables("Excel"))
            ' Loads every worker of the selected company. cve343 is uppercased so the status tests
            ' below are case-insensitive.
            sql = " SELECT t.cve107, t.txt93, t.txt92, t.txt91, t.cve329, t.cve340, upper(t.cve343) AS cve343  FROM dbENC77 t " & _
                  " WHERE (t.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "') "

            elda.SetDataAdapter(sql)
            elda.DataAdapter.Fill(ds, "dbENC77")

            Me.pbar.Value = 0
            Me.pbar.Maximum = ds.Tables("Excel").Rows.Count

            Dim drr As DataRow
            Dim drrR As DataRow
            Dim dRows() As DataRow
            Dim RowCasted_Error, RowCasted_Ok As Boolean

            RowCasted_Error = False
            RowCasted_Ok = False

            For Each drr In ds.Tables("Excel").Rows
                ' A row is accepted here only if the worker exists, the sheet's company equals the
                ' record's company, and the status is not NO. A NULL status counts as active.
                ' Quotes in the keys are doubled by Comillas so they fit inside the filter
                ' literal.
                dRows = ds.Tables("dbENC77").Select("(cve107 = '" & Comillas(drr(1)) & "') AND (cve340 = '" & Comillas(drr(0)) & "') AND (ISNULL(cve343, '') <> 'NO')")
                If dRows.Length > 0 Then
                    RowCasted_Error = False
                    drrR = dt.NewRow()

                    drrR("Clave_Empresa") = drr(0)
                    drrR("Clave_Trabajador") = dRows(0)("cve107")
                    drrR("Nombre") = dRows(0)("txt93").trim & " " & dRows(0)("txt91").trim & " " & dRows(0)("txt92").trim

                    ' A blank account cell comes back as DBNull. drrR is then replaced by an error
                    ' row, and the half-built dt row is dropped because RowCasted_Error is True.
                    If IsDBNull(drr(2)) Then
                        RowCasted_Error = True
                        RowCasted_Ok = True
                        drrR = dtE.NewRow()
                        drrR("Clave_Empresa") = drr(0)
                        drrR("Clave_Trabajador") = drr(1)
                        drrR("Nombre") = dRows(0)("txt93").trim & " " & dRows(0)("txt91").trim & " " & dRows(0)("txt92").trim
                        drrR("Error") = "Campo Cuenta es NULO"
                        dtE.Rows.Add(drrR)

                    Else
                        ' CDbl rejects zero accounts, such as "0" or "0.0". Non-numeric text makes
                        ' CDbl throw, which ends the load through the Catch block.
                        If CDbl(drr(2)) = 0 Then
                            RowCasted_Error = True
                            RowCasted_Ok = True
                            drrR = dtE.NewRow()
                            drrR("Clave_Empresa") = drr(0)
                            drrR("Clave_Trabajador") = drr(1)
                            drrR("Nombre") = dRows(0)("txt93").trim & " " & dRows(0)("txt91").trim & " " & dRows(0)("txt92").trim
                            drrR("Error") = "Campo Cuenta es 0"
                            dtE.Rows.Add(drrR)
                        Else
                            drrR("Cuenta") = drr(2)
                        End If
                    End If

                Else
                    ' RowCasted_Ok is never reset inside the loop, so after the loop it means at
                    ' least one row failed.
                    RowCasted_Error = True
                    RowCasted_Ok = True
                    drrR = dtE.NewRow()
                    drrR("Clave_Empresa") = drr(0)
                    drrR("Clave_Trabajador") = drr(1)
                    ' This lookup ignores company and status and only tells whether the worker key
                    ' exists at all among the loaded workers.
                    dRows = ds.Tables("dbENC77").Select("cve107 = '" & Comillas(drr(1)) & "'")
                    If dRows.Length = 0 Then
                        drrR("Nombre") = ""
                        drrR("Error") = "Trabajador no Existe en Empresa"
                    Else
                        ' Reached when the worker exists for the selected company but is inactive
                        ' or the sheet names a different company. cve343 was uppercased in the
                        ' query, so 'no' also matches.
                        dRows = ds.Tables("dbENC77").Select("cve107 = '" & Comillas(drr(1)) & "' AND (cve343 = 'NO')")
                        If dRows.Length > 0 Then
                            drrR("Nombre") = dRows(0)("txt93").trim & " " & dRows(0)("txt91").trim & " " & dRows(0)("txt92").trim
                            drrR("Error") = "El Trabajador no está Activo"
                        Else
                            ' The worker exists and is not marked NO, so the mismatch must be the
                            ' company in the sheet. For example, a sheet row with company 02 fails
                            ' the first filter when the record says 01.
                            dRows = ds.Tables("dbENC77").Select("cve107 = '" & Comillas(drr(1)) & "'")
                            drrR("Nombre") = dRows(0)("txt93").trim & " " & dRows(0)("txt91").trim & " " & dRows(0)("txt92").trim
                            drrR("Error") = "La Empresa del archivo no corresponde al Trabajador"
                        End If
                    End If
                    dtE.Rows.Add(drrR)
                End If

                ' Only rows that passed every check reach dt. Error rows were already added to
                ' dtE.
                If Not RowCasted_Error Then
                    dt.Rows.Add(drrR)
                End If

                Application.DoEvents()
                Me.pbar.PerformStep()
            Next

            Me.DataGrid1.DataSource = dt
            ' One rejected row blocks the whole export. For example, with 50 valid rows and 1
            ' error, the export button stays disabled.
            Me.btnexportar.Enabled = Not RowCasted_Ok


            If RowCasted_Ok Then
                Dim fakj As New Form9
                fakj.dtEGeneral = dtE
                fakj.ShowDialog()
            End If
            Me.lblcargando.Visible = False
            Me.pbar.Visible = False
        Catch ex As Exception
            MessageBox.Show("Error en el archivo de Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose()
    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        Me.Exporta()
    End Sub

    Private Sub Exporta()
        Dim elda As CLS_CapaDeDatos = Nothing
        Try
            Me.lblcargando.Visible = True
            Me.pbar.Visible = True
            Application.DoEvents()

            elda = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim elds As New DataSet("ds")

            elda.SetConnection()
            ' One connection is opened and reused for the clearing statement and every per-worker
            ' UPDATE. It is closed after the loop or in the Catch block. Each statement runs on
            ' its own, so updates already done stay applied if a later one fails.
            elda.Command.Connection = elda.Connection
            elda.Command.Connection.Open()

            Me.pbar.Value = 0
            Me.pbar.Maximum = dtTrabajadores.Rows.Count
            Me.lblcargando.Text = "Exportando..."
            ' With the second operation selected, the chosen account field is first blanked for
            ' every worker of the company, and only then are the sheet's values written.
            If cmbOperacion.SelectedIndex = 1 Then
                _descripcion = "CARGA DE CUENTAS ** DEPURANDO **  Empresa : " & FiltroEmpresa.Trim & ", Cuentas : " & cmbCargar.Text.ToUpper.Trim
                CreaBitacora()
                ' cmbCargar picks the target. Indexes 0 to 2 write a column of dbENC73, joined to
                ' the worker through num75 = NUM_DOC; indexes 3 and 4 write a column of
                ' dbTRABEXTRA keyed by company and worker.
                Select Case cmbCargar.SelectedIndex
                    Case 0
                        elda.Command.CommandText = "UPDATE N SET N.txt125 = '' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "')"
                    Case 1
                        elda.Command.CommandText = "UPDATE N SET N.numero_tarjeta = '' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "')"
                    Case 2
                        elda.Command.CommandText = "UPDATE N SET N.CLABE = '' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "')"
                    Case 3
                        elda.Command.CommandText = "UPDATE dbTRABEXTRA SET cuenta_sivale = '' WHERE (clave_empresa = '" & Comillas(FiltroEmpresa.Trim) & "')"
                    Case 4
                        elda.Command.CommandText = "UPDATE dbTRABEXTRA SET tarjeta_sivale = '' WHERE (clave_empresa = '" & Comillas(FiltroEmpresa.Trim) & "')"
                End Select
                elda.Command.ExecuteNonQuery()
            End If
            _descripcion = "CARGA DE CUENTAS ** INICIO **  Empresa : " & FiltroEmpresa.Trim & ", Archivo : " & Me.txtarchivo.Text.Trim & ", Cuentas : " & cmbCargar.Text.ToUpper.Trim
            CreaBitacora()
            Dim drr As DataRow
            Dim dRows() As DataRow

            For Each drr In dtTrabajadores.Rows
                'Genera los comando SQL para actualizar a los trabajadores
                dRows = dt.Select("(Clave_Trabajador = '" & Comillas(drr("Clave_Trabajador").trim) & "')")
                If dRows.Length > 0 Then
                    Select Case cmbCargar.SelectedIndex
                        Case 0
                            elda.Command.CommandText = "UPDATE N SET N.txt125 = '" & dRows(0)("Cuenta").trim.Replace("'", "''") & "' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "')" & _
                                                       " AND (T.cve107 = '" & dRows(0)("Clave_Trabajador").trim.Replace("'", "''") & "')"
                        Case 1
                            elda.Command.CommandText = "UPDATE N SET N.numero_tarjeta = '" & dRows(0)("Cuenta").trim.Replace("'", "''") & "' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "')" & _
                                                       " AND (T.cve107 = '" & dRows(0)("Clave_Trabajador").trim.Replace("'", "''") & "')"
                        Case 2
                            elda.Command.CommandText = "UPDATE N SET N.CLABE = '" & dRows(0)("Cuenta").trim.Replace("'", "''") & "' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '" & Comillas(FiltroEmpresa.Trim) & "')" & _
                                                       " AND (T.cve107 = '" & dRows(0)("Clave_Trabajador").trim.Replace("'", "''") & "')"
                        Case 3
                            elda.Command.CommandText = "UPDATE dbTRABEXTRA SET cuenta_sivale = '" & dRows(0)("Cuenta").trim.Replace("'", "''") & "' WHERE (clave_empresa = '" & Comillas(FiltroEmpresa.Trim) & "')" & _
                                                       " AND (CLAVE_TRABAJADOR = '" & dRows(0)("Clave_Trabajador").trim.Replace("'", "''") & "')"
                        Case 4
                            elda.Command.CommandText = "UPDATE dbTRABEXTRA SET tarjeta_sivale = '" & dRows(0)("Cuenta").trim.Replace("'", "''") & "' WHERE (clave_empresa = '" & Comillas(FiltroEmpresa.Trim) & "')" & _
                                                       " AND (CLAVE_TRABAJADOR = '" & dRows(0)("Clave_Trabajador").trim.Replace("'", "''") & "')"
                    End Select
                    elda.Command.ExecuteNonQuery()
                    _descripcion = "CARGA DE CUENTAS, Cargando Cuentas : " & cmbCargar.Text.ToUpper.Trim
                    ' One log entry is written per updated worker, with company, worker, name and
                    ' the account written.
                    _descripcion &= ", Empresa : " & FiltroEmpresa.Trim & ", Trabajador : " & dRows(0)("Clave_Trabajador").trim & ", Nombre : " & dRows(0)("Nombre").trim & ", Cuenta : " & dRows(0)("Cuenta").trim
                    CreaBitacora()
                End If

                Application.DoEvents()
                Me.pbar.PerformStep()
            Next

            elda.Command.Connection.Close()
            _descripcion = "CARGA DE CUENTAS ** TERMINO **"
            CreaBitacora()
            ' The grid and path are cleared, and both buttons are disabled below, so a file must
            ' be loaded and validated again before another export.
            Me.DataGrid1.DataSource = Nothing
            Me.txtarchivo.Text = ""
            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            If elda IsNot Nothing AndAlso elda.Connection IsNot Nothing Then elda.Connection.Close()
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
        Me.lblcargando.Visible = False
        Me.pbar.Visible = False
        Me.btnAceptar.Enabled = False
        Me.btnexportar.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds the distinct worker list for export. For example, sheet rows for workers 123, 456 and
    ''' 123 leave two rows, 123 and 456. The first occurrence's value is the one stored.
    ''' </summary>
    Private Sub GroupByTrabajadores(ByVal Tabla As DataTable)
        Dim drr As DataRow
        Dim dRows() As DataRow
        Dim drrNew As DataRow
        For Each drr In Tabla.Rows
            dRows = dtTrabajadores.Select("CLAVE_TRABAJADOR = '" & Comillas(drr("CLAVE_TRABAJADOR")).Trim & "'")
            If dRows.Length = 0 Then
                drrNew = dtTrabajadores.NewRow
                drrNew("CLAVE_TRABAJADOR") = drr("CLAVE_TRABAJADOR")
                dtTrabajadores.Rows.Add(drrNew)
            End If
        Next
    End Sub


#Region " Funciones "
    Private Sub FiltraporEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside an SQL or DataTable filter literal, for
    ''' example O'Brien becomes O''Brien. Nothing and DBNull give an empty string.
    ''' </summary>
    Private Shared Function Comillas(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' A new company invalidates the validation done against the old one, so export is disabled
    ''' until a file is loaded again.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraporEmpresa()
            Me.btnexportar.Enabled = False
        End If
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim bita As New CLS_PARAMETROS
            ' The log description is cut to its first 2000 characters.
            _descripcion = Mid(_descripcion, 1, 2000)
            With bita
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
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
    ''' Turns the company box, the file path and the browse button on or off together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.txtarchivo.Enabled = Valor
        Me.btnbuscar.Enabled = Valor
    End Sub
#End Region

End Class
