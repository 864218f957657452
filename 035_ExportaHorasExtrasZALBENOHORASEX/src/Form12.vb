' Loads a spreadsheet of bank accounts per worker, checks each row against the worker catalog of
' the selected company, and writes the accepted accounts to the database. The load handler builds
' the in-memory tables and the grid style and fills the company list. Choosing a file and
' accepting it runs llenaTablaExcel, which puts valid rows in dt, rejected rows in dtE and
' distinct worker keys in dtTrabajadores. Export is enabled only when no row was rejected. Exporta
' then walks dtTrabajadores, finds each worker in dt, issues one UPDATE per worker and logs every
' stage through CreaBitacora.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

Partial Public Class Form12

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the rows that passed validation. The grid shows it, and Exporta reads the account and
    ''' bank values from it.
    ''' </summary>
    Private dt As New DataTable("Resultado")
    ''' <summary>
    ''' Holds one row per rejected spreadsheet row, with the reason in Error. It is handed to Form9
    ''' when anything fails.
    ''' </summary>
    Private dtE As New DataTable("ResultadoE")
    Private dtTotales As New DataTable("Totales")
    Private dtTotalesError As New DataTable("TotalesError")
    ''' <summary>
    ''' Distinct worker keys from the spreadsheet. Exporta iterates over these rather than over dt.
    ''' </summary>
    Private dtTrabajadores As New DataTable("Trabajadores")
    Private TableStyle1 As New DataGridTableStyle
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Company key taken from cmbEmpresa. It filters the catalog query and appears in the WHERE
    ''' clause of every UPDATE.
    ''' </summary>
    Private FiltroEmpresa As String
    Private sql As String
    ''' <summary>
    ''' Stays False until the company combo is bound, so cmbEmpresa_SelectedIndexChanged ignores the
    ''' events raised while binding.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Shared with CreaBitacora: callers set the text here and then call it, so the order of
    ''' assignment and call matters.
    ''' </summary>
    Private _descripcion As String
    Private dtdbENC77 As DataTable
    ''' <summary>
    ''' Text of the SQL statement built in Exporta and passed to CLS_CATALOGOS.AfectaCargaMPD.
    ''' </summary>
    Private _scrip As String

    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbCargar.SelectedIndex = 0
        cmbOperacion.SelectedIndex = 0
        btnAceptar.Enabled = False
        btnexportar.Enabled = False

        ' dt and dtE both carry Clave_Empresa, but the grid style below defines no column for it,
        ' so it is stored without being shown.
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

        ' Datagrid de Origen
        TableStyle1.MappingName = dt.TableName
        ' The style is tied to dt through the table name "Resultado" assigned just above, so the
        ' DataGrid applies it only while bound to dt.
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

        Dim Col0 As New DataGridTextBoxColumn
        Col0.HeaderText = "Clave_Trabajador"
        Col0.NullText = ""
        Col0.Width = 100
        Col0.MappingName = "Clave_Trabajador"
        TableStyle1.GridColumnStyles.Add(Col0)

        Dim Col1 As New DataGridTextBoxColumn
        Col1.HeaderText = "Nombre"
        Col1.NullText = ""
        Col1.Width = 250
        Col1.MappingName = "Nombre"
        TableStyle1.GridColumnStyles.Add(Col1)

        Dim Col2 As New DataGridTextBoxColumn
        Col2.HeaderText = "Cuenta"
        Col2.NullText = ""
        Col2.Width = 150
        Col2.MappingName = "Cuenta"
        Col2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col2)

        Dim Col3 As New DataGridTextBoxColumn
        Col3.HeaderText = "Banco"
        Col3.NullText = ""
        Col3.Width = 60
        Col3.MappingName = "Banco"
        Col3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col3)

        DataGrid1.TableStyles.Add(TableStyle1)

        ' The company list depends on the login. If it is empty, the company combo, path box and
        ' browse button are disabled and FiltroEmpresa is never set, so no file can be loaded.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraporEmpresa()

            ' Set only after the explicit FiltraporEmpresa call, so SelectedIndexChanged events
            ' raised by setting DataSource and SelectedIndex above are skipped.
            lcontinua = True
        Else

            HabilitaDesa(False)
        End If

    End Sub

    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click
        oFile.AddExtension = True
        oFile.DefaultExt = "xls"
        oFile.Filter = "Archivo Excel (*.xls)|*.xls"
        ' If the dialog is cancelled, FileName keeps its previous value (empty the first time) and
        ' Aceptar is still enabled. btnAceptar_Click does nothing for an empty path.
        oFile.ShowDialog()
        txtarchivo.Text = oFile.FileName
        btnAceptar.Enabled = True
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If txtarchivo.Text <> "" Then

            Dim dtResultado As DataTable
            Dim dsResultado As DataSet
            ' Only the first table of the returned DataSet is used. llenaTablaExcel reads its
            ' columns by position (0 company key, 1 worker key, 2 account, 3 bank).
            ' GroupByTrabajadores also needs a column named CLAVE_TRABAJADOR.
            dsResultado = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
            dtResultado = dsResultado.Tables(0)
            llenaTablaExcel(dtResultado)
        End If
    End Sub

    ''' <summary>
    ''' Validates every spreadsheet row against the worker catalog and sorts it into dt or dtE. It
    ''' also rebuilds dtTrabajadores and enables export only if nothing was rejected.
    ''' </summary>
    Private Sub llenaTablaExcel(ByVal dtexcel As DataTable)

        Dim drTRABAEXTRA As DataRow
        Dim drError As DataRow
        Dim Registros() As DataRow
        Dim lerror As Boolean
        Dim hayerror As Boolean
        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()

            ' All result tables are emptied first, so each file load starts fresh and never mixes
            ' with a previous one.
            dt.Clear()
            dtE.Clear()
            dtTotales.Clear()
            dtTotalesError.Clear()
            dtTrabajadores.Clear()
            GroupByTrabajadores(dtexcel)
            dtdbENC77 = CLS_CATALOGOS.GetCatalogoTrabajadoresMPD("F", FiltroEmpresa.Trim, "")

            pbar.Value = 0
            pbar.Maximum = dtexcel.Rows.Count

            lerror = False
            hayerror = False

            ' Rows whose company cell is empty are skipped silently, but they still advance the
            ' progress bar.
            For Each dr As DataRow In dtexcel.Rows
                If dr(0).ToString <> String.Empty Then
                    ' A row is accepted only when both keys match one catalog row. Example:
                    ' company "01" with worker "123" needs a row where cve107 = '123' and cve340 =
                    ' '01'.
                    Registros = dtdbENC77.Select("(cve107 = '" & dr(1) & "') AND (cve340 = '" & dr(0) & "')")
                    If Registros.Length > 0 Then

                        ' lerror is reset for each row and decides at the end of the row whether
                        ' drTRABAEXTRA is added to dt.
                        lerror = False
                        drTRABAEXTRA = dt.NewRow
                        drTRABAEXTRA("Clave_Empresa") = dr(0)
                        drTRABAEXTRA("Clave_Trabajador") = Registros(0)("cve107")
                        drTRABAEXTRA("Nombre") = Registros(0)("txt93").trim & " " & Registros(0)("txt91").trim & " " & Registros(0)("txt92").trim

                        ' A DBNull account and a blank or whitespace-only account are reported
                        ' with different messages. In both cases the name is filled from the
                        ' catalog and the row is kept out of dt.
                        If IsDBNull(dr(2)) Then
                            lerror = True
                            hayerror = True
                            drError = dtE.NewRow
                            drError("Clave_Empresa") = dr(0)
                            drError("Clave_Trabajador") = dr(1)
                            drError("Nombre") = Registros(0)("txt93").trim & " " & Registros(0)("txt91").trim & " " & Registros(0)("txt92").trim
                            drError("Error") = "Campo Cuenta es NULO"
                            dtE.Rows.Add(drError)
                        Else
                            If dr(2).ToString.Trim = String.Empty Then
                                lerror = True
                                hayerror = True
                                drError = dtE.NewRow
                                drError("Clave_Empresa") = dr(0)
                                drError("Clave_Trabajador") = dr(1)
                                drError("Nombre") = Registros(0)("txt93").trim & " " & Registros(0)("txt91").trim & " " & Registros(0)("txt92").trim
                                drError("Error") = "Campo Cuenta es 0"
                                dtE.Rows.Add(drError)
                            Else
                                drTRABAEXTRA("Cuenta") = dr(2)
                                ' The bank value is copied as read, with no check for null or
                                ' blank.
                                drTRABAEXTRA("Banco") = dr(3)
                            End If
                        End If
                    Else
                        ' The keys did not match together. The lookups below narrow the reason for
                        ' the rejection.
                        lerror = True
                        hayerror = True
                        drError = dtE.NewRow
                        drError("Clave_Empresa") = dr(0)
                        drError("Clave_Trabajador") = dr(1)

                        ' Searches by worker key alone, without the company condition, to tell an
                        ' unknown worker from one filed under another company key.
                        Registros = dtdbENC77.Select("cve107 = '" & dr(1) & "'")
                        If Registros.Length = 0 Then
                            drError("Nombre") = ""
                            drError("Error") = "Trabajador no Existe en Empresa"
                        Else
                            ' A worker found under another company key is reported as such, unless
                            ' marked inactive.
                            drError("Nombre") = Registros(0)("txt93").trim & " " & Registros(0)("txt91").trim & " " & Registros(0)("txt92").trim
                            drError("Error") = "Clave de Empresa no corresponde al Trabajador"
                            ' This check runs after the company-mismatch message is set, so when
                            ' it matches it overwrites both the name and the error text.
                            Registros = dtdbENC77.Select("cve107 = '" & dr(1) & "' AND (cve343 = 'NO')")
                            If Registros.Length > 0 Then
                                drError("Nombre") = Registros(0)("txt93").trim & " " & Registros(0)("txt91").trim & " " & Registros(0)("txt92").trim
                                drError("Error") = "El Trabajador no está Activo"
                            End If
                        End If

                        dtE.Rows.Add(drError)
                    End If

                    If Not lerror Then
                        dt.Rows.Add(drTRABAEXTRA)
                    End If
                End If

                Application.DoEvents()
                pbar.PerformStep()
            Next

            DataGrid1.DataSource = dt

            ' A single rejected row disables export for the whole file, and all rejections are
            ' shown together in Form9.
            btnexportar.Enabled = Not hayerror

            If hayerror Then
                Dim Form9 As New Form9
                Form9.dtEGeneral = dtE
                Form9.ShowDialog()
            End If

            lblcargando.Visible = False
            pbar.Visible = False
        Catch ex As Exception
            ' Any failure while loading is reported here, including a missing CLAVE_TRABAJADOR
            ' column, which GroupByTrabajadores reads by name.
            MessageBox.Show("Error en el archivo de Excel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Dispose()
    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        Exporta()
    End Sub

    ''' <summary>
    ''' Writes the accounts in dt to the database for the selected company. It logs a start entry,
    ''' one entry per updated worker and an end entry. The progress bar counts dtTrabajadores, not
    ''' dt.
    ''' </summary>
    Private Sub Exporta()
        Dim drU() As DataRow
        Try
            lblcargando.Visible = True
            pbar.Visible = True
            Application.DoEvents()
            pbar.Value = 0
            pbar.Maximum = dtTrabajadores.Rows.Count
            lblcargando.Text = "Exportando..."

            ' When cmbOperacion index 1 is chosen, the target column is first blanked for every
            ' worker of the company. Workers absent from the file therefore end up with an empty
            ' value, while index 0 overwrites only the workers listed.
            If cmbOperacion.SelectedIndex = 1 Then
                _descripcion = "CARGA DE CUENTAS ** DEPURANDO **  Empresa : " & FiltroEmpresa.Trim _
                     & ", Cuentas : " & cmbCargar.Text.ToUpper.Trim
                CreaBitacora()
                ' The cmbCargar index selects the target column, and this mapping must stay
                ' aligned with the per-worker Select Case below: 0 txt125, 1 numero_tarjeta, 2
                ' CLABE, 3 and 4 two columns of dbTRABEXTRA.
                Select Case cmbCargar.SelectedIndex
                    Case 0
                        _scrip = "UPDATE N SET N.txt125 = '' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC" _
                            & " WHERE (T.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "')"
                    Case 1
                        _scrip = "UPDATE N SET N.numero_tarjeta = '' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC" _
                          & " WHERE (T.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "')"
                    Case 2
                        _scrip = "UPDATE N SET N.CLABE = '' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC" _
                           & " WHERE (T.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "')"
                    Case 3
                        _scrip = "UPDATE dbTRABEXTRA SET cuenta_sivale = '' WHERE (clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) _
                            & "')"
                    Case 4
                        _scrip = "UPDATE dbTRABEXTRA SET tarjeta_sivale = '' WHERE (clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) _
                            & "')"
                End Select
                CLS_CATALOGOS.AfectaCargaMPD(_scrip)
            End If

            _descripcion = "CARGA DE CUENTAS ** INICIO **  Empresa : " & FiltroEmpresa.Trim _
                & ", Archivo : " & txtarchivo.Text.Trim _
                & ", Cuentas : " & cmbCargar.Text.ToUpper.Trim
            CreaBitacora()

            ' If a worker appears in several spreadsheet rows, only the first matching dt row
            ' (drU(0)) is written.
            For Each drTRaba As DataRow In dtTrabajadores.Rows
                drU = dt.Select("(Clave_Trabajador = '" & drTRaba("Clave_Trabajador").trim & "')")
                If drU.Length > 0 Then
                    Select Case cmbCargar.SelectedIndex
                        Case 0
                            ' Cases 0 and 1 also write BANCO, case 2 writes only CLABE, and cases
                            ' 3 and 4 update dbTRABEXTRA by company and worker key. Every embedded
                            ' value passes through SqlTexto.
                            _scrip = "UPDATE N SET N.BANCO = '" & SqlTexto(drU(0)("Banco")).Trim _
                                & "', N.txt125 = '" & SqlTexto(drU(0)("Cuenta").trim) _
                                & "' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC" _
                                & " WHERE (T.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "')" _
                                & " AND (T.cve107 = '" & SqlTexto(drU(0)("Clave_Trabajador").trim) & "')"
                        Case 1
                            _scrip = "UPDATE N SET N.BANCO = '" & SqlTexto(drU(0)("Banco")).Trim _
                                & "', N.numero_tarjeta = '" & SqlTexto(drU(0)("Cuenta").trim) _
                                & "' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC" _
                                & " WHERE (T.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "')" _
                                & " AND (T.cve107 = '" & SqlTexto(drU(0)("Clave_Trabajador").trim) & "')"
                        Case 2
                            _scrip = "UPDATE N SET N.CLABE = '" & SqlTexto(drU(0)("Cuenta").trim) _
                             & "' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC" _
                             & " WHERE (T.cve340 = '" & SqlTexto(FiltroEmpresa.Trim) & "')" _
                             & " AND (T.cve107 = '" & SqlTexto(drU(0)("Clave_Trabajador").trim) & "')"
                        Case 3
                            _scrip = "UPDATE dbTRABEXTRA SET cuenta_sivale = '" & SqlTexto(drU(0)("Cuenta").trim) _
                            & "' WHERE (clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) _
                            & "') AND (CLAVE_TRABAJADOR = '" & SqlTexto(drU(0)("Clave_Trabajador").trim) & "')"
                        Case 4
                            _scrip = "UPDATE dbTRABEXTRA SET tarjeta_sivale = '" & SqlTexto(drU(0)("Cuenta").trim) _
                            & "' WHERE (clave_empresa = '" & SqlTexto(FiltroEmpresa.Trim) _
                            & "') AND (CLAVE_TRABAJADOR = '" & SqlTexto(drU(0)("Clave_Trabajador").trim) & "')"
                    End Select
                    ' Each worker is a separate call. An exception jumps to the Catch, which stops
                    ' the loop and skips the TERMINO log entry.
                    CLS_CATALOGOS.AfectaCargaMPD(_scrip)

                    _descripcion = "CARGA DE CUENTAS, Cargando Cuentas : " & cmbCargar.Text.ToUpper.Trim
                    _descripcion &= ", Empresa : " & FiltroEmpresa.Trim
                    _descripcion &= ", Trabajador : " & drU(0)("Clave_Trabajador").trim
                    _descripcion &= ", Nombre : " & drU(0)("Nombre").trim
                    _descripcion &= ", Cuenta : " & drU(0)("Cuenta").trim
                    ' This per-worker log entry is written only for workers actually found in dt.
                    CreaBitacora()
                End If
                Application.DoEvents()
                pbar.PerformStep()
            Next

            _descripcion = "CARGA DE CUENTAS ** TERMINO **"
            CreaBitacora()

            ' Only the grid binding and the path are cleared. The rows in dt stay until the next
            ' load clears them.
            DataGrid1.DataSource = Nothing
            txtarchivo.Text = ""
            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Runs after both success and failure. Both buttons are disabled, so a file must be chosen
        ' and loaded again before another export.
        lblcargando.Visible = False
        pbar.Visible = False
        btnAceptar.Enabled = False
        btnexportar.Enabled = False
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a SQL string literal. For example, O'Neil
    ''' becomes O''Neil. Convert.ToString turns Nothing and DBNull into an empty string.
    ''' </summary>
    Private Shared Function SqlTexto(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Collects the distinct worker keys of the spreadsheet into dtTrabajadores. Rows with a DBNull
    ''' key are skipped.
    ''' </summary>
    Private Sub GroupByTrabajadores(ByVal Tabla As DataTable)
        Dim drTrabajador As DataRow
        Dim Registros() As DataRow

        For Each dr As DataRow In Tabla.Rows
            If IsDBNull(dr("CLAVE_TRABAJADOR")) Then Continue For
            ' The lookup compares the trimmed key, so "123 " and "123" count as one worker. The
            ' stored value is untrimmed, and Exporta trims it again when matching dt.
            Registros = dtTrabajadores.Select("CLAVE_TRABAJADOR = '" & dr("CLAVE_TRABAJADOR").trim & "'")
            If Registros.Length = 0 Then
                drTrabajador = dtTrabajadores.NewRow
                drTrabajador("CLAVE_TRABAJADOR") = dr("CLAVE_TRABAJADOR")
                dtTrabajadores.Rows.Add(drTrabajador)
            End If
        Next
    End Sub

    Private Sub FiltraporEmpresa()
        ' SelectedValue is the CLAVE_COMPANIA of the chosen row, because that column is the
        ' combo's ValueMember.
        FiltroEmpresa = cmbEmpresa.SelectedValue
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraporEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Writes one log record with the current _descripcion, the date, the 24-hour time, the login,
    ''' the executable path with this form's name, and the machine name.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim BITACORA As New CLS_PARAMETROS
            ' Mid cuts the text to at most 2000 characters before it is stored.
            _descripcion = Mid(_descripcion, 1, 2000)
            With BITACORA
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' Logging failures are shown but not rethrown, so an export continues even when a log
            ' entry cannot be written.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables together the three controls needed to pick a company and a file.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        txtarchivo.Enabled = Valor
        btnbuscar.Enabled = Valor

    End Sub

End Class
