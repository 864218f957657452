' Drives a form that collects a company, branch and txtRegPatronal value, a date range and a
' movement type, and checks each against database tables. It then writes one fixed-layout text
' line per record returned by CLS_LAYOUTS.GetDataTramitanet_, followed by a trailer line, and
' finally shows the NL820010_R report for the same filters. Focus handlers validate fields in
' entry order: company before branch, branch before the dates, path and txtRegPatronal, and
' txtRegPatronal before the type. F4 or a double-click on the three key fields opens a lookup
' through Ayudas_. The fields dt and row are scratch state shared by every query and by the layout
' loop.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.LAYOUTS
Public Class NL820010
    Inherits System.Windows.Forms.Form

    Dim da As DataHelper
    ''' <summary>
    ''' Overwritten by every query in the form, so its contents only hold until the next lookup or
    ''' validation.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Also serves as the For Each variable in writeLayout_, so after a layout run it holds the
    ''' last data row.
    ''' </summary>
    Dim row As DataRow
    ''' <summary>
    ''' Set in writeLayout_ from the first dbENC128 row. Its first five characters go into every
    ''' detail line, and the whole trimmed value goes into the trailer.
    ''' </summary>
    Dim guia As String

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil. Every query in the form builds its text through this helper.
    ''' </summary>
    Private Function Sql_(ByVal valor As String) As String
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Validates the key fields and date range, writes the layout file through writeLayout_, and
    ''' then opens the report viewer with the same company, branch, movement type and dates as
    ''' parameters.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        '###############
        '### Varriables 
        '###############
        Dim rptReporte As NL820010_R
        Dim frmVisor As CR_VISOR

        Dim tipoMovimiento As String

        ' Only txtRegPatronal is checked for empty here; the company and branch are expected to
        ' have been checked by the focus handlers on the way in.
        If txtRegPatronal.Text = "" Then
            txtRegPatronal.Focus()
            MessageBox.Show("Se necesita capturar el Registro Patronal")
            Exit Sub
        Else
            ' Confirms that the branch, txtRegPatronal and company combination exists as a single
            ' dbenc7 row. When there is no match, the three related fields are cleared so the user
            ' must re-enter them.
            dt = SqlHelper.ExecuteDatatable("select txt163 from dbenc7 where cve16 = '" & Sql_(txtSucursal.Text) & "' and txt163 = '" & Sql_(txtRegPatronal.Text) & "' and cve349 = '" & Sql_(txtEmpresa.Text) & "' ORDER BY CVE16", gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                txtSucursal.Focus()
                MessageBox.Show("El Registro Patronal no existe y/o la sucursal no existe")
                txtSucursal.Text = ""
                lblSucursal.Text = ""
                txtRegPatronal.Text = ""
            Else
                ' Any exception from file writing or the report lands in the Catch, and the
                ' Finally re-enables both buttons whether or not generation succeeded.
                Try
                    If ValidaFechas_() = True Then

                        ' The buttons stay disabled while the file and report are produced, so a
                        ' second click cannot start a parallel run.
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False

                        Cursor.Current = Cursors.WaitCursor

                        ' Maps the combo position to the code used by both the data query and the
                        ' report: 0 to A, 1 to R, 2 to B, 3 to M.
                        If cmbTipo.SelectedIndex = 0 Then
                            tipoMovimiento = "A"
                        ElseIf cmbTipo.SelectedIndex = 1 Then
                            tipoMovimiento = "R"
                        ElseIf cmbTipo.SelectedIndex = 2 Then
                            tipoMovimiento = "B"
                        ElseIf cmbTipo.SelectedIndex = 3 Then
                            tipoMovimiento = "M"
                        End If

                        ' The file is written before the report is built, so a failure while
                        ' writing still reaches the Catch below. That failure is reported by
                        ' writeLayout_ itself and does not stop the report.
                        writeLayout_(tipoMovimiento)

                        rptReporte = New NL820010_R
                        frmVisor = New CR_VISOR

                        ' Logon is applied to the report before its parameters are set and before
                        ' it is bound to the viewer.
                        frmVisor.ReporteLogon(rptReporte)

                        rptReporte.SetParameterValue("@CLAVE_COMPANIA", txtEmpresa.Text.Trim)
                        rptReporte.SetParameterValue("@CLAVE_SUCURSAL", txtSucursal.Text.Trim)
                        rptReporte.SetParameterValue("@tipo_movimiento", tipoMovimiento)
                        rptReporte.SetParameterValue("@fecha_i", dtpFechaIni.Value)
                        rptReporte.SetParameterValue("@fecha_f", dtpFechaFin.Value)

                        Cursor.Current = Cursors.Default

                        frmVisor.crvVisor.ReportSource = rptReporte
                        frmVisor.ShowDialog()

                    End If
                Catch ex As Exception
                    ' Prefixes the message with the handler name so the failing step can be told
                    ' apart from the writeLayout_ message.
                    MessageBox.Show("btnAceptar_Click : " & ex.Message)
                Finally
                    btnAceptar.Enabled = True
                    btnCancelar.Enabled = True
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' F4 on any of the three key fields opens the matching lookup; index 0 is company, 1 is branch
    ''' and 2 is txtRegPatronal.
    ''' </summary>
    Private Sub txtCampos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEmpresa.KeyDown, txtSucursal.KeyDown, txtRegPatronal.KeyDown
        If e.KeyCode = Keys.F4 Then
            If sender Is txtEmpresa Then
                Ayudas_(0)
            ElseIf sender Is txtSucursal Then
                Ayudas_(1)
            ElseIf sender Is txtRegPatronal Then
                Ayudas_(2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A double-click gives the same lookups as F4.
    ''' </summary>
    Private Sub txtCampos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpresa.DoubleClick, txtSucursal.DoubleClick, txtRegPatronal.DoubleClick
        If sender Is txtEmpresa Then
            Ayudas_(0)
        ElseIf sender Is txtSucursal Then
            Ayudas_(1)
        ElseIf sender Is txtRegPatronal Then
            Ayudas_(2)
        End If
    End Sub

    ''' <summary>
    ''' Turns Enter into a forward Tab, so pressing Enter walks the fields in tab order and fires
    ''' each field's GotFocus validation.
    ''' </summary>
    Private Sub TRAMITANET_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Starting at index 0 means the movement type is A unless the user changes it.
    ''' </summary>
    Private Sub TRAMITANET_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbTipo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Restricts the save dialog to .txt files. A cancelled dialog still leaves a fixed default
    ''' path in txtPath, so txtPath is not left empty.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If (sfdDestino.ShowDialog() = DialogResult.OK) Then
            txtPath.Text = sfdDestino.FileName
        Else
            txtPath.Text = "C:\Garverix.txt"
        End If

    End Sub

    ''' <summary>
    ''' Each field's focus event checks the field that precedes it, queries the database for that
    ''' value, fills the matching description label, and updates the status-bar hint.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpresa.GotFocus, txtSucursal.GotFocus, dtpFechaIni.GotFocus, dtpFechaFin.GotFocus, txtPath.GotFocus, txtRegPatronal.GotFocus, cmbTipo.GotFocus
        If sender Is txtEmpresa Then
            sbpMensaje.Text = "<F4> Ayuda de Empresa"
        ElseIf sender Is txtSucursal Then
            ' Entering the branch requires a company. An unknown company clears everything that
            ' depends on it, down to txtRegPatronal.
            If txtEmpresa.Text = "" Then
                txtEmpresa.Focus()
                MessageBox.Show("Se necesita capturar la Empresa")
            Else
                dt = SqlHelper.ExecuteDatatable("select TXT204 from dbenc102 where cve153 = '" & Sql_(txtEmpresa.Text) & "'", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtEmpresa.Focus()
                    MessageBox.Show("La clave de la empresa no existe")
                    txtEmpresa.Text = ""
                    lblEmpresa.Text = ""
                    txtSucursal.Text = ""
                    lblSucursal.Text = ""
                    txtRegPatronal.Text = ""
                Else
                    ' The company description comes from TXT204 of the first matching dbenc102
                    ' row.
                    lblEmpresa.Text = dt.Rows(0)("TXT204")
                End If
            End If
            sbpMensaje.Text = "<F4> Ayuda de Sucursal"
        ElseIf sender Is dtpFechaIni Then
            If txtSucursal.Text = "" Then
                txtSucursal.Focus()
                MessageBox.Show("Se necesita capturar la Sucursal")
            Else
                ' The date pickers, the path box and txtRegPatronal all re-run this same branch
                ' lookup, so the branch label is refreshed however the user reaches those fields.
                dt = SqlHelper.ExecuteDatatable("select TXT12 from dbenc7 where cve349 = '" & Sql_(txtEmpresa.Text) & "' and cve16 = '" & Sql_(txtSucursal.Text) & "'", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtSucursal.Focus()
                    MessageBox.Show("La clave de la sucursal no existe")
                    txtSucursal.Text = ""
                    lblSucursal.Text = ""
                    txtRegPatronal.Text = ""
                Else
                    lblSucursal.Text = dt.Rows(0)("TXT12")
                End If
            End If

            sbpMensaje.Text = "Seleccione la fecha Inicial"
        ElseIf sender Is dtpFechaFin Then
            sbpMensaje.Text = "Seleccione la fecha Final"
        ElseIf sender Is txtPath Then
            If txtSucursal.Text = "" Then
                txtSucursal.Focus()
                MessageBox.Show("Se necesita capturar la Sucursal")
            Else
                dt = SqlHelper.ExecuteDatatable("select TXT12 from dbenc7 where cve349 = '" & Sql_(txtEmpresa.Text) & "' and cve16 = '" & Sql_(txtSucursal.Text) & "'", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtSucursal.Focus()
                    MessageBox.Show("La clave de la sucursal no existe")
                    txtSucursal.Text = ""
                    lblSucursal.Text = ""
                    txtRegPatronal.Text = ""
                Else
                    lblSucursal.Text = dt.Rows(0)("TXT12")
                End If
            End If

            sbpMensaje.Text = "Seleccione la ruta donde se guardara el archivo"
        ElseIf sender Is txtRegPatronal Then
            If txtSucursal.Text = "" Then
                txtSucursal.Focus()
                MessageBox.Show("Se necesita capturar la Sucursal")
            Else
                dt = SqlHelper.ExecuteDatatable("select TXT12 from dbenc7 where cve349 = '" & Sql_(txtEmpresa.Text) & "' and cve16 = '" & Sql_(txtSucursal.Text) & "'", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtSucursal.Focus()
                    MessageBox.Show("La clave de la sucursal no existe")
                    txtSucursal.Text = ""
                    lblSucursal.Text = ""
                    txtRegPatronal.Text = ""
                Else
                    lblSucursal.Text = dt.Rows(0)("TXT12")
                End If

                ' Beyond the branch check, txtRegPatronal also requires a path. The hint text here
                ' is set only when a branch was entered.
                If txtPath.Text = "" Then
                    txtPath.Focus()
                    MessageBox.Show("Nesecita capturar la ruta donde se guardara el archivo")
                ElseIf txtSucursal.Text = "" Then
                    txtSucursal.Focus()
                    MessageBox.Show("Se necesita capturar la Sucursal")
                End If

                sbpMensaje.Text = "<F4> Ayuda de Registro Patronal"
            End If
        ElseIf sender Is cmbTipo Then
            If txtRegPatronal.Text = "" Then
                txtRegPatronal.Focus()
                MessageBox.Show("Se necesita capturar el Registro Patronal")
            Else
                ' Repeats the combination check used by btnAceptar, so a bad txtRegPatronal is
                ' caught before the type is chosen.
                dt = SqlHelper.ExecuteDatatable("select txt163 from dbenc7 where cve16 = '" & Sql_(txtSucursal.Text) & "' and txt163 = '" & Sql_(txtRegPatronal.Text) & "' and cve349 = '" & Sql_(txtEmpresa.Text) & "' ORDER BY CVE16", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtSucursal.Focus()
                    MessageBox.Show("El Registro Patronal no existe")
                    txtSucursal.Text = ""
                    lblSucursal.Text = ""
                    txtRegPatronal.Text = ""
                End If
            End If
            sbpMensaje.Text = "<F4> Eliga una opcion"
        End If
    End Sub

    ''' <summary>
    ''' Clears the status-bar hint because the button has no help text.
    ''' </summary>
    Private Sub btnAceptar_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus
        sbpMensaje.Text = ""
    End Sub

    ''' <summary>
    ''' Shows a lookup list for the chosen field and copies the selected row back into the form.
    ''' Each list is filtered by the fields already entered: branches by company, and txtRegPatronal
    ''' values by company and branch.
    ''' </summary>
    Public Function Ayudas_(ByVal tipoAyuda As Integer)

        If tipoAyuda = 0 Then
            dt = SqlHelper.ExecuteDatatable("select cve153, TXT204 from dbenc102 ORDER BY CVE153", gCONFIG.CONN_STRING_BOOK)
            row = Funciones.ayudaF4x_(dt, txtEmpresa.Text, "Ayuda de Empresas", _
                            "cve153", "Clave Empresa", "TXT204", "Empresa", _
                            "", "", "", "")

            ' Funciones.ayudaF4x_ yields Nothing when no row is chosen; in that case the fields
            ' are left unchanged.
            If Not row Is Nothing Then
                txtEmpresa.Text = row("cve153").TRIM
                lblEmpresa.Text = row("TXT204").TRIM
                ' After a pick, focus moves to the next field in entry order, which also triggers
                ' that field's validation.
                txtSucursal.Focus()
            End If
        ElseIf tipoAyuda = 1 Then

            dt = SqlHelper.ExecuteDatatable("select cve16, TXT12 from dbenc7 where cve349 = '" & Sql_(txtEmpresa.Text.Trim) & "' ORDER BY CVE16", gCONFIG.CONN_STRING_BOOK)
            ' An empty branch list is reported instead of opening an empty lookup.
            If dt.Rows.Count = 0 Then
                MessageBox.Show("La Empresa seleccionada no cuenta con sucursales registradas")
            Else
                row = Funciones.ayudaF4x_(dt, txtSucursal.Text, "Ayuda de Sucursales", _
                                 "cve16", "Clave Sucursal", "TXT12", "Sucursal", _
                                 "", "", "", "")

                If Not row Is Nothing Then
                    txtSucursal.Text = row("cve16").TRIM
                    lblSucursal.Text = row("TXT12").TRIM
                    dtpFechaIni.Focus()
                End If
            End If
        ElseIf tipoAyuda = 2 Then

            dt = SqlHelper.ExecuteDatatable("select txt163, cve16, TXT12 from dbenc7 where cve349 = '" & Sql_(txtEmpresa.Text) & "' and cve16 = '" & Sql_(txtSucursal.Text) & "' ORDER BY CVE16", gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                MessageBox.Show("La sucursal seleccionada no cuenta con registros patronales")
            Else
                row = Funciones.ayudaF4x_(dt, txtRegPatronal.Text, "Ayuda de Registro Patronal", _
                           "txt163", "Registro Patronal", "cve16", "Clave Sucursal", _
                           "TXT12", "Sucursal", "", "")

                If Not row Is Nothing Then
                    ' Only the first 11 characters of txt163 are kept. The same text is later
                    ' written at the start of every layout line.
                    txtRegPatronal.Text = Mid(row("txt163").TRIM, 1, 11)
                    cmbTipo.Focus()
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False when the end date is before the start date, and resets both pickers to now in
    ''' that case. Equal dates pass.
    ''' </summary>
    Public Function ValidaFechas_() As Boolean
        ValidaFechas_ = True

        If dtpFechaFin.Value < dtpFechaIni.Value Then
            dtpFechaIni.Value = Date.Now
            dtpFechaFin.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final")
            ValidaFechas_ = False
        End If
    End Function
    ''' <summary>
    ''' Writes the layout file at txtPath. Each data row becomes one concatenated fixed-order line
    ''' ending in 9, and a trailer line holds the row count and the guia value.
    ''' </summary>
    Private Sub writeLayout_(ByVal opcion As String)

        '###############
        '#### Varrialbes
        '###############
        Dim file As System.IO.StreamWriter
        Dim tipo_movimiento1 As String
        Dim fechaPagoSistema As Date
        Dim clave_trabajador As String
        Dim afiliacion As String
        Dim paterno As String
        Dim materno As String
        Dim nombre As String
        Dim salario_integrado As Double
        Dim salarioStr As String
        Dim tipoTrabajadorStr As String
        Dim tipo_trabajador As Integer
        Dim tipo_salario As Integer
        Dim semana_reducida As String
        Dim fecha_movimiento As Date
        Dim unidad_medica As String
        Dim clave_baja As String
        Dim tipo As String
        Dim curp As String
        Dim linea As String
        Dim digitos As String

        ' The writer is opened before the Try, so a bad path raises straight to btnAceptar's
        ' handler instead of the message below.
        file = New System.IO.StreamWriter(txtPath.Text)

        Try
            ' The lookup runs on CONN_STRING_SIST, unlike the other queries. If it returns no row,
            ' Rows(0) throws and the Catch reports it.
            dt = SqlHelper.ExecuteDatatable("select dbENC128.txt9 from dbENC128 INNER JOIN dbENC7 ON dbENC128.cve13 = dbENC7.txt163 where dbENC7.cve16 = '" & Sql_(txtSucursal.Text) & "' and dbENC7.cve349 = '" & Sql_(txtEmpresa.Text) & "' and dbENC7.txt163 = '" & Sql_(txtRegPatronal.Text) & "'", gCONFIG.CONN_STRING_SIST)
            guia = dt.Rows(0)("txt9").TRIM()

            '#########################################
            '### Recordset y encabezados del layout
            '#########################################
            dt = CLS_LAYOUTS.GetDataTramitanet_(txtEmpresa.Text, txtSucursal.Text, opcion, dtpFechaIni.Value, dtpFechaFin.Value)

            '#######################
            '### Cuerpo del layout
            '#######################
            If Not dt.Rows Is Nothing Then
                For Each row In dt.Rows
                    afiliacion = row("afiliacion")
                    paterno = row("paterno")
                    ' Ñ is replaced by # in all three name parts before they are cut to length.
                    paterno = paterno.Replace("Ñ", "#")
                    materno = row("materno")
                    materno = materno.Replace("Ñ", "#")
                    nombre = row("nombre")
                    nombre = nombre.Replace("Ñ", "#")

                    ' Mid only shortens. It does not pad, so the names are padded to 27
                    ' characters below.
                    paterno = Mid(paterno, 1, 27)
                    materno = Mid(materno, 1, 27)
                    nombre = Mid(nombre, 1, 27)

                    ' When the first surname is empty, the second takes its place and the second
                    ' becomes 27 blanks; e.g. "" and "LOPEZ" become "LOPEZ" followed by 22 spaces,
                    ' then 27 spaces.
                    If paterno.Length < 1 Then
                        paterno = materno
                        materno = "                           "
                    End If
                    paterno = paterno.PadRight(27)
                    materno = materno.PadRight(27)
                    nombre = nombre.PadRight(27)

                    ' The salary is turned into whole hundredths. VB's \ converts the Double to
                    ' Long first, which rounds to nearest, so 123.456 gives 12345.6 and then
                    ' 12346. That figure is passed to InsertaCerosEnNumero with 6 and 0.
                    salario_integrado = row("salario_integrado")
                    salario_integrado = salario_integrado * 100
                    salario_integrado = salario_integrado \ 1
                    salarioStr = CLS_LAYOUTS.InsertaCerosEnNumero(salario_integrado, 6, 0)

                    ' The worker-type digit comes only from the length of the trimmed text:
                    ' exactly 8 characters gives 2, more than 10 gives 3, and any other length
                    ' gives 1.
                    tipoTrabajadorStr = row("tipo_trabajador").TRIM()
                    If tipoTrabajadorStr.Length = 8 Then
                        tipo_trabajador = 2
                    ElseIf tipoTrabajadorStr.Length > 10 Then
                        tipo_trabajador = 3
                    Else
                        tipo_trabajador = 1
                    End If

                    tipo_salario = 2

                    ' A value longer than five characters is replaced by 0, which becomes the text
                    ' "0" in the line.
                    semana_reducida = row("semana_reducida").TRIM()
                    If semana_reducida.Length > 5 Then
                        semana_reducida = 0
                    End If

                    fecha_movimiento = row("fecha_movimiento")

                    ' An empty unit becomes "000"; otherwise the value goes through
                    ' InsertaCerosEnNumero with 3 and 0.
                    unidad_medica = row("unidad_medica").TRIM()
                    If unidad_medica.Length < 1 Then
                        unidad_medica = "000"
                    Else
                        unidad_medica = CLS_LAYOUTS.InsertaCerosEnNumero(unidad_medica, 3, 0)
                    End If

                    ' The code is mapped only when the run is for B and the column is not null: TC
                    ' to 1, RV to 2, AT to 3, D to 4, and any other value to 6. All other cases
                    ' get a single blank.
                    If Not row("CLAVE_BAJA").Equals(DBNull.Value) And opcion = "B" Then
                        clave_baja = row("CLAVE_BAJA").TRIM

                        Select Case clave_baja
                            Case "TC" : clave_baja = "1"
                            Case "RV" : clave_baja = "2"
                            Case "AT" : clave_baja = "3"
                            Case "D" : clave_baja = "4"
                            Case Else : clave_baja = "6"
                        End Select
                    Else
                        clave_baja = " "
                    End If

                    ' Each row's own type chooses the code: B gives 02 and blanks or zeros the
                    ' salary, type, week and unit fields; M gives 07; R or A gives 08; anything
                    ' else stays 00. M, R and A also blank the clave_baja field.
                    tipo_movimiento1 = "00"
                    tipo = row("tipo_movimiento")
                    If tipo.Trim() = "B" Then
                        tipo_movimiento1 = "02"
                        tipo_salario = 0
                        tipo_trabajador = 0
                        semana_reducida = 0
                        unidad_medica = "   "
                        salarioStr = "000000"
                    ElseIf tipo.Trim() = "M" Then
                        tipo_movimiento1 = "07"
                        unidad_medica = "   "
                        clave_baja = " "
                    ElseIf tipo.Trim() = "R" Or tipo.Trim() = "A" Then
                        tipo_movimiento1 = "08"
                        clave_baja = " "
                    End If

                    ' Padded to exactly 10 characters by appending spaces and cutting, e.g. "1234"
                    ' becomes "1234" plus six spaces; longer values are cut to 10.
                    clave_trabajador = row("CLAVE_TRABAJADOR").TRIM()
                    clave_trabajador = clave_trabajador & "          "
                    clave_trabajador = Mid(clave_trabajador, 1, 10)

                    ' Cut to 18 characters with dashes turned into spaces. Shorter values are not
                    ' padded.
                    curp = row("curp")
                    curp = Mid(curp, 1, 18)
                    curp = curp.Replace("-", " ")

                    ' Field order is fixed: txtRegPatronal, first 11 characters of afiliacion,
                    ' three 27-character names, salary, six blanks, type digits, week, date as
                    ' ddMMyyyy, unit, two blanks, movement code, first five characters of guia,
                    ' worker key, clave_baja, curp and a closing 9.
                    linea = txtRegPatronal.Text & Mid(afiliacion, 1, 11) & paterno & materno & nombre & salarioStr & "      " & _
                               tipo_trabajador & tipo_salario & semana_reducida & Format(fecha_movimiento, "ddMMyyyy") & _
                               unidad_medica & "  " & tipo_movimiento1 & Mid(guia, 1, 5) & clave_trabajador & clave_baja & curp & "9"

                    file.WriteLine(linea)
                Next
            End If

            '######################
            '#### Final del layout
            '######################
            digitos = dt.Rows.Count
            ' The count is left-aligned in seven characters, e.g. 250 becomes "250" followed by
            ' four spaces.
            digitos = digitos & "       "
            digitos = Mid(digitos, 1, 7)
            linea = "*************                                                " & digitos & "                                                                 " & guia & "                                                        "
            ' The trailer is cut to 167 characters for fewer than 100 rows, and one fewer for each
            ' extra digit of the count, down to 163 below one million. Mid returns the whole
            ' string when it is already shorter.
            If dt.Rows.Count >= 0 And dt.Rows.Count < 100 Then
                linea = Mid(linea, 1, 167)
            ElseIf dt.Rows.Count >= 100 And dt.Rows.Count < 1000 Then
                linea = Mid(linea, 1, 166)
            ElseIf dt.Rows.Count >= 1000 And dt.Rows.Count < 10000 Then
                linea = Mid(linea, 1, 165)
            ElseIf dt.Rows.Count >= 10000 And dt.Rows.Count < 100000 Then
                linea = Mid(linea, 1, 164)
            ElseIf dt.Rows.Count >= 100000 And dt.Rows.Count < 1000000 Then
                linea = Mid(linea, 1, 163)
            End If
            ' The trailing 9 is appended after the cut, matching the 9 that ends each detail line.
            file.WriteLine(linea & 9)
            file.Close()
            MessageBox.Show("Se ha generado exitosamente el archivo.")
            ' Opens the finished file with whatever program the shell associates with its
            ' extension.
            System.Diagnostics.Process.Start(txtPath.Text)
        Catch ex As Exception
            ' Shown instead of the success message when the dbENC128 lookup, the data query or the
            ' writing fails. The writer is then closed in the Finally.
            MessageBox.Show("WriteLayout_:" & ex.Message)
        Finally
            file.Close()
        End Try
    End Sub


End Class
End Namespace
