' Windows Forms dialog that builds a fixed-width text file of employee records and then shows a
' Crystal Reports preview for the same employees. The user picks company and branch in the
' embedded CTRL_PREFILTRO, plus a payroll type, date range and employee type; infoLstEmpleados
' loads the matching rows into lstEmpleados. The payroll-type check on entering the application
' date is what enables Panel6, and so the list. On Accept, validation runs, writeLayout_ writes
' the file, and armaCadenaSQL restricts the report to the checked employees. The dt and row fields
' are shared scratch state that the query methods overwrite, so each method reloads what it needs.
Imports crystaldecisions.crystalreports.engine
Namespace ESPIRIT.LAYOUTS
Public Class NL890010
    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim WithEvents mPREFILTRO As CTRL_PREFILTRO
    Dim lSeleccionado As Boolean = False
    Dim Compania As String
    Dim Sucursal As String
    Dim calleHotel As String
    Dim coloniaHotel As String
    Dim Municipio As String
    Dim Ciudad As String
    Dim Tel_Empresa As String
    Dim Ext_Empresa As String
    Dim Prefijo_Empresa As String
    Dim CP_Empresa As Double


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If mPREFILTRO.validaListas = True Then
                If ValidaFechas_() = True Then
                    If validaCampos_() Then
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        writeLayout_()
                        Dim DocNL890010 As New NL890010_R
                        Dim ReporteVisor As New CR_VISOR
                        ReporteVisor.ReporteLogon(DocNL890010)
                        ' Builds a formula such as {field} in ['A','B'] from the checked items,
                        ' which limits the report to the employees written to the file.
                        DocNL890010.RecordSelectionFormula = armaCadenaSQL("{sp_LAY_AltasSerfin_;1.CLAVE_TRABAJADOR}")
                        DocNL890010.SetParameterValue("@CLAVE_EMPRESA", Compania)
                        DocNL890010.SetParameterValue("@CLAVE_SUCURSALES", Sucursal)
                        DocNL890010.SetParameterValue("@fecha_i", Me.dtpFechaIni.Value)
                        DocNL890010.SetParameterValue("@fecha_f", Me.dtpFechaFin.Value)
                        DocNL890010.SetParameterValue("@tipo_nomina", Me.txtTipoNom.Text.Trim)
                        DocNL890010.SetParameterValue("@tipo_factor", Me.cmbTipoEmpleado.SelectedIndex)
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                        ReporteVisor.crvVisor.ReportSource = DocNL890010
                        ReporteVisor.ShowDialog()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on every exit, including failed validation, so the buttons are never left
            ' disabled.
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' The prefilter control is created at run time, so its event is wired with AddHandler rather
    ''' than Handles. The department list is disabled, leaving only company and branch to filter the
    ''' employees.
    ''' </summary>
    Private Sub NL890010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        mPREFILTRO.campoCia = ""
        mPREFILTRO.campoSuc = ""
        mPREFILTRO.campoDepto = ""
        ' Any change to the prefilter selection refreshes the employee list through the same
        ' handler the date and type controls use.
        AddHandler mPREFILTRO.clb_SelectedIndexChanged, AddressOf CamposyFechas_TextChanged
        ' Setting these values fires CamposyFechas_TextChanged, which copies the end date into the
        ' application date.
        Me.cmbTipoEmpleado.SelectedIndex = 0
        Me.dtpFechaIni.Value = Date.Now
        Me.dtpFechaFin.Value = Date.Now
    End Sub
    Private Sub NL890010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, the same as Tab.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub txtTipoNom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTipoNom.KeyDown
        If e.KeyCode = Keys.F4 Then Ayuda()
    End Sub
    Private Sub txtTipoNom_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTipoNom.DoubleClick
        Ayuda()
    End Sub
    ''' <summary>
    ''' If the dialog is cancelled, a fixed default path is used instead of leaving the box empty.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        Me.sfdDestino.FileName = "AltasSantander.txt"
        Me.sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        Me.sfdDestino.FilterIndex = 1
        Me.sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtPath.Text = Me.sfdDestino.FileName
        Else
            Me.txtPath.Text = "C:\AltasSantander.txt"
        End If
    End Sub
    ''' <summary>
    ''' Changing any filter invalidates the loaded list, so it is reloaded and the select-all toggle
    ''' is reset. Copying the end date into the application date keeps the end-date check in
    ''' ValidaFechas_ from failing by default.
    ''' </summary>
    Private Sub CamposyFechas_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaFin.TextChanged, dtpFechaIni.TextChanged, cmbTipoEmpleado.SelectedIndexChanged
        If sender Is dtpFechaFin Then
            Me.dtpFechaApli.Value = dtpFechaFin.Value
        End If
        infoLstEmpleados(0)
        lSeleccionado = False
        btnSeleccionar.Text = "Seleccionar Todos los Empleados"
    End Sub
    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim i As Integer
        Dim cantItems As Integer = lstEmpleados.Items.Count - 1
        ' Each click flips the flag, and every item is set to match it. Setting Checked first is
        ' overwritten by SetItemChecked, so the final state equals lSeleccionado.
        lSeleccionado = Not lSeleccionado
        For i = 0 To cantItems
            lstEmpleados.SetItemCheckState(i, CheckState.Checked)
            lstEmpleados.SetItemChecked(i, lSeleccionado)
        Next i
        If lSeleccionado Then
            btnSeleccionar.Text = "Deseleccionar Todos los Empleados"
        Else
            btnSeleccionar.Text = "Seleccionar Todos los Empleados"
        End If
    End Sub
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPath.GotFocus, pnlPrefiltro.GotFocus, dtpFechaApli.GotFocus, lstEmpleados.GotFocus, btnAceptar.GotFocus, txtTipoNom.GotFocus, btnSeleccionar.GotFocus, btnExaminar.GotFocus
        If sender Is pnlPrefiltro Then sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        If sender Is txtPath Then sbpMensaje.Text = "Capture la ruta donde se guardara el archivo"
        If sender Is btnExaminar Then sbpMensaje.Text = "Seleccione la ruta donde se guardara el archivo"
        If sender Is txtTipoNom Then sbpMensaje.Text = "<F4> Ayuda de Tipo de Nómina"
        ' Leaving the payroll type for the application date triggers validation; a known type
        ' enables Panel6 and loads the employees.
        If sender Is dtpFechaApli Then
            txtTipoNomComprueba()
            sbpMensaje.Text = "Seleccione la fecha de Aplicación"
        End If
        If sender Is dtpFechaIni Then sbpMensaje.Text = "Seleccione la fecha Inicial"
        If sender Is dtpFechaFin Then sbpMensaje.Text = "Seleccione la fecha Final"
        If sender Is lstEmpleados Then sbpMensaje.Text = "Seleccione los empleados a Consultar"
        If sender Is btnSeleccionar Then sbpMensaje.Text = "Seleccione o Deseleccione todos los Empleados"
        If sender Is btnAceptar Then sbpMensaje.Text = ""
    End Sub
    ''' <summary>
    ''' Writes one header line, one detail line per checked employee and one trailer line. Each
    ''' field is padded with spaces and then cut with Mid to a fixed width, so every detail line has
    ''' the same layout. The StreamWriter opens before the Try block and writes to the path in
    ''' txtPath.
    ''' </summary>
    Private Sub writeLayout_()
        Dim FileWriter As New System.IO.StreamWriter(Me.txtPath.Text)
        ' Sequence counter: the header counts as record 1, so the first employee is record 2.
        Dim CI As Integer = 1
        Try
            ' Header: the constant 100001, the letter E, then the application date as 8 digits in
            ' day, month, year order.
            FileWriter.WriteLine(100001 & "E" & Format(dtpFechaApli.Value, "ddMMyyyy"))
            ' SetDatosEmpresa overwrites dt with company data, so the employee table must be
            ' reloaded after it, not before.
            SetDatosEmpresa(Compania)
            ' Reloaded with the same arguments that filled lstEmpleados; rows are then looked up
            ' by list index, so this query must return rows in the same order as the list.
            dt = CLS_LAYOUTS.GetDataAltasSerfin_(Compania, Sucursal, Me.dtpFechaIni.Value, Me.dtpFechaFin.Value, Me.txtTipoNom.Text, Me.cmbTipoEmpleado.SelectedIndex)
            Dim emp As Integer
            Dim idx As CheckedListBox.CheckedIndexCollection = lstEmpleados.CheckedIndices
            Dim li_id_patronal As String
            Dim li_nombre As String
            Dim li_paterno As String
            Dim li_materno As String
            Dim li_ape_nombre As String
            Dim li_rfc As String
            Dim li_rfc_aux1 As String
            Dim li_rfc_aux2 As String

            Dim li_sexo As String
            Dim li_estado_civil As String
            Dim li_telefono As String
            Dim li_nacionalidad As String
            Dim li_calle_no As String
            Dim li_colonia As String
            Dim li_poblacion As String
            Dim li_cp_clave As String
            Dim li_fecha_ingreso As Date
            Dim li_txt_clabe As String
            Dim li_txt_cuenta As String
            Dim li_nss As String

            Dim li_movimiento As String
            Dim li_SalDiario As Double
            Dim li_depto As String
            Dim li_ImpSalDiario As String
            Dim li_FormatImpSalDiario As String
            Dim li_cantCI As String
            Dim li_CantTrab As String
            Dim li_total_regs As String

            Dim li_salario_integrado As Double

            For emp = 0 To idx.Count - 1
                ' Selecting the checked index turns it into a row position in dt.
                Me.lstEmpleados.SelectedIndex = idx.Item(emp)
                row = Me.dt.Rows(Me.lstEmpleados.SelectedIndex)
                li_fecha_ingreso = CDate(row.Item("fecha_ingreso"))

                ' Pads and cuts the value to 7 characters; for example, "123" becomes "123"
                ' followed by four spaces.
                li_id_patronal = CStr(row.Item("CLAVE_TRABAJADOR").Trim)
                li_id_patronal = li_id_patronal + "       "
                li_id_patronal = Mid(li_id_patronal, 1, 7)
                li_movimiento = CStr(row.Item("movimiento").Trim)

                li_SalDiario = CDbl(row.Item("salario_diario"))
                li_depto = CStr(row.Item("CLAVE_DEPARTAMENTO").Trim)
                li_depto = li_depto + "      "
                li_depto = Mid(li_depto, 1, 6)
                'Reemplaza la Ñ por # para no tronar el TXT
                li_paterno = CStr(row.Item("paterno").Trim)
                li_paterno = li_paterno.Replace("Ñ", "#")
                li_paterno = li_paterno + "                              "
                li_materno = CStr(row.Item("materno").Trim)
                li_materno = li_materno.Replace("Ñ", "#")
                li_materno = li_materno + "                    "
                li_nombre = CStr(row.Item("nombre").Trim)
                li_nombre = li_nombre.Replace("Ñ", "#")
                li_nombre = li_nombre + "                              "
                li_paterno = Mid(li_paterno, 1, 30)
                li_materno = Mid(li_materno, 1, 20)
                li_nombre = Mid(li_nombre, 1, 30)
                If li_paterno.Length < 1 Then
                    li_paterno = li_materno
                    li_materno = "                    "
                End If
                ' Takes the first word of the name: IndexOfAny finds the first space at or after
                ' index 1, and Mid keeps that many characters. For example, "JUAN CARLOS" has its
                ' space at index 4, giving "JUAN"; that word plus the paternal surname is then cut
                ' to 26 characters.
                li_ape_nombre = Mid(li_nombre, 1, li_nombre.IndexOfAny(" ", 1))
                li_ape_nombre = li_ape_nombre & " " & li_paterno
                li_ape_nombre = li_ape_nombre + "                          "
                li_ape_nombre = Mid(li_ape_nombre, 1, 26)
                li_rfc = CStr(row.Item("RFC").Trim)
                li_rfc_aux1 = Mid(li_rfc, 1, 10) ' fecha de nacimiento
                li_rfc_aux2 = Mid(li_rfc, 9, 11)  'nacionalidad
                li_rfc_aux2 = Mid(li_rfc_aux2, 1, 3)

                li_sexo = CStr(row.Item("sexo"))
                li_sexo = Mid(li_sexo, 1, 1)
                li_estado_civil = CStr(row.Item("estado_civil"))
                ' The added space means an empty value still yields one character, keeping the
                ' column width.
                li_estado_civil = li_estado_civil & " "
                li_estado_civil = Mid(li_estado_civil, 1, 1)
                li_telefono = CStr(row.Item("telefono").Trim)
                li_telefono = li_telefono + "         "
                li_telefono = Mid(li_telefono, 1, 8)
                li_nacionalidad = CStr(row.Item("nacionalidad").Trim)
                ' Not padded, so a value shorter than 4 characters makes the line shorter; an
                ' empty value becomes MEXI.
                If li_nacionalidad.Length > 0 Then
                    li_nacionalidad = Mid(li_nacionalidad, 1, 4)
                Else
                    li_nacionalidad = "MEXI"
                End If
                li_calle_no = CStr(row.Item("calle").Trim)
                li_calle_no = li_calle_no & " " & row.Item("numero").Trim
                li_calle_no = li_calle_no + "                                                            "
                li_calle_no = Mid(li_calle_no, 1, 60)
                li_colonia = CStr(row.Item("colonia").Trim)
                li_colonia = li_colonia + "                              "
                li_colonia = Mid(li_colonia, 1, 30)
                li_poblacion = CStr(row.Item("poblacion").Trim)
                li_poblacion = li_poblacion + "                              "
                li_poblacion = Mid(li_poblacion, 1, 30)
                ' The first 20 characters of the population are written twice: once in the
                ' 30-character field and again here.
                li_cp_clave = Mid(li_poblacion, 1, 20)
                ' Despite its name, this field holds the postal code cut to 5 characters, followed
                ' by MEXI and spaces, for 24 characters in total.
                li_nss = CStr(row.Item("CP"))
                li_nss = li_nss + "     "
                li_nss = Mid(li_nss, 1, 5)
                li_nss = li_nss + "MEXI               "
                li_nss = Mid(li_nss, 1, 24)
                ' Monthly amount in cents: daily salary times 30 times 100, rounded by CLng. For
                ' example, 250.50 gives 7515 and then 751500, padded to 18 digits.
                li_salario_integrado = li_SalDiario * 30
                li_salario_integrado = li_salario_integrado * 100
                li_salario_integrado = CDbl(CLng((li_salario_integrado)) / 1)
                li_ImpSalDiario = CLS_LAYOUTS.InsertaCerosEnNumero(li_salario_integrado, 18, 0)
                CI = CI + 1
                li_cantCI = CLS_LAYOUTS.InsertaCerosEnNumero(CI, 5, 0)
                ' The two branches differ only in the five-character code "51422" versus "5142 ",
                ' so the record length is the same in both cases.
                If MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim = "REEF" Then
                    FileWriter.WriteLine(2 & li_cantCI & li_id_patronal & li_depto & li_paterno & li_materno & li_nombre & li_rfc_aux1 & "   " & li_sexo & li_nacionalidad & li_estado_civil & li_ape_nombre & li_calle_no & li_colonia & li_poblacion & li_cp_clave & li_nss & li_telefono & Format(li_fecha_ingreso, "ddMMyyyy") & "51422" & calleHotel & coloniaHotel & Municipio & Ciudad & Format(CP_Empresa, "00000") & "MEXI" & Prefijo_Empresa & Tel_Empresa & Ext_Empresa & li_ImpSalDiario & "                           ")
                Else
                    FileWriter.WriteLine(2 & li_cantCI & li_id_patronal & li_depto & li_paterno & li_materno & li_nombre & li_rfc_aux1 & "   " & li_sexo & li_nacionalidad & li_estado_civil & li_ape_nombre & li_calle_no & li_colonia & li_poblacion & li_cp_clave & li_nss & li_telefono & Format(li_fecha_ingreso, "ddMMyyyy") & "5142 " & calleHotel & coloniaHotel & Municipio & Ciudad & Format(CP_Empresa, "00000") & "MEXI" & Prefijo_Empresa & Tel_Empresa & Ext_Empresa & li_ImpSalDiario & "                           ")
                End If
            Next emp
            ' Trailer sequence and employee count. With 3 employees, CI is 4 after the loop;
            ' adding 1 gives sequence 5, and subtracting 2 gives a count of 3.
            CI = CI + 1
            li_cantCI = CLS_LAYOUTS.InsertaCerosEnNumero(CI, 5, 0)
            CI = CI - 2
            li_CantTrab = CLS_LAYOUTS.InsertaCerosEnNumero(CI, 5, 0)
            FileWriter.WriteLine(3 & li_cantCI & li_CantTrab)
            FileWriter.Close()
            MessageBox.Show("Se ha generado exitosamente el archivo.")
            ' Opens the written file with the program associated with its extension.
            System.Diagnostics.Process.Start(txtPath.Text)
        Catch ex As Exception
            MessageBox.Show("writeLayout_ : " & ex.Message)
        Finally
            ' Closes the file on the error path too, so a failed write does not leave it open.
            FileWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces dt with the payroll-type catalog; ayudaF4x_ returns the chosen row, or Nothing if
    ''' no choice was made, and in that case the text box is left as it was.
    ''' </summary>
    Function Ayuda()
        dt = CLS_CATALOGOS.GetCatalogoTiposNomina()

        row = PROCNASA.Funciones.ayudaF4x_(dt, Me.txtTipoNom.Text, "Ayuda de Tipos de Nómina", "CLAVE_NOMINA", "Clave de Nómina", _
                                            "descripcion", "Tipo de Nómina", "", "", "", "")
        If Not row Is Nothing Then
            Me.txtTipoNom.Text = row.Item("CLAVE_NOMINA").trim
            Me.lblTipoNom.Text = row.Item("descripcion").trim
        End If
    End Function
    ''' <summary>
    ''' With opcion 0, the list reloads only while Panel6 is enabled and both prefilter values are
    ''' non-empty; otherwise it is cleared. With opcion 1, it is always cleared. Compania is read
    ''' for every call, and the select-all toggle is always reset.
    ''' </summary>
    Function infoLstEmpleados(ByVal opcion As Integer)
        Compania = (mPREFILTRO.clbClaves("Compania"))
        If opcion = 0 And (Me.Panel6.Enabled = True) Then
            If Compania <> String.Empty Then
                Sucursal = (mPREFILTRO.clbClaves("Sucursal"))

                If Sucursal <> String.Empty Then
                    dt = CLS_LAYOUTS.GetDataAltasSerfin_(Compania, Sucursal, Me.dtpFechaIni.Value, Me.dtpFechaFin.Value, Me.txtTipoNom.Text, Me.cmbTipoEmpleado.SelectedIndex)
                    ' DisplayMember shows the full name, and ValueMember supplies the key that
                    ' armaCadenaSQL reads through SelectedValue.
                    Me.lstEmpleados.DataSource = dt
                    Me.lstEmpleados.DisplayMember = "nombre_completo"
                    Me.lstEmpleados.ValueMember = "CLAVE_TRABAJADOR"
                Else
                    LimpiaDTBloquePANEL()
                End If
            Else
                LimpiaDTBloquePANEL()
            End If
        ElseIf opcion = 1 Then
            LimpiaDTBloquePANEL()
        End If
        lSeleccionado = False
        Me.btnSeleccionar.Text = "Seleccionar Todos los Empleados"
    End Function
    ''' <summary>
    ''' Clears whatever table dt currently points to, rebinds the list to it and disables Panel6.
    ''' The list then stays empty until txtTipoNomComprueba enables the panel again.
    ''' </summary>
    Function LimpiaDTBloquePANEL()
        If dt IsNot Nothing Then
            dt.Clear()
        End If
        lstEmpleados.DataSource = dt
        Panel6.Enabled = False
        txtTipoNom.Text = ""
    End Function
    ''' <summary>
    ''' Returns True only when the payroll type exists. Single quotes are doubled before the value
    ''' is placed in the query text.
    ''' </summary>
    Function txtTipoNomComprueba() As Boolean
        If txtTipoNom.Text = "" Then
            lblTipoNom.Text = ""
            txtTipoNom.Focus()
            MessageBox.Show("Se necesita capturar el Tipo de Nómina", _
            "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            infoLstEmpleados(1)
            Return False
        Else
            '***TipoNom***
            dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
              "select cve63, txt60 FROM dbenc46 where cve63 = '" & Me.txtTipoNom.Text.Replace("'", "''") & "'",
              MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                lblTipoNom.Text = ""
                txtTipoNom.Focus()
                MessageBox.Show("El Tipo de Nómina no se encuentra Registrado", _
                "Presione el botón para continuar", _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtTipoNom.Text = ""
                Panel6.Enabled = False
                infoLstEmpleados(1)
                Return False
            Else
                ' The list reloads only when moving from disabled to enabled; if the panel is
                ' already enabled, the current list is kept.
                If Panel6.Enabled = False Then
                    Panel6.Enabled = True
                    lblTipoNom.Text = dt.Rows(0).Item(1).trim
                    infoLstEmpleados(0)
                End If
                lSeleccionado = False
                Me.btnSeleccionar.Text = "Seleccionar Todos los Empleados"
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' An end date before the start date, or after the application date, fails; equal dates pass.
    ''' Resetting both dates to now fires the change handler, which reloads the list and copies the
    ''' end date into the application date.
    ''' </summary>
    Function ValidaFechas_() As Boolean
        If DateTime.Compare(dtpFechaFin.Value, dtpFechaIni.Value) < 0 Then
            dtpFechaIni.Value = Date.Now
            dtpFechaFin.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", _
                        "Presione el botón para continuar", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf DateTime.Compare(dtpFechaFin.Value, dtpFechaApli.Value) > 0 Then
            dtpFechaIni.Value = Date.Now
            dtpFechaFin.Value = Date.Now
            MessageBox.Show("La Fecha de Aplicación debe ser posterior a la Fecha Final", _
                        "Presione el botón para continuar", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Moves focus to the select-all button so the user can fix the problem directly.
    ''' </summary>
    Private Function validaCampos_() As Boolean
        If lstEmpleados.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            MessageBox.Show("Seleccione por lo menos un Empleado", _
            "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' For each checked item, it selects that item so SelectedValue returns its key, quotes it and
    ''' appends a comma. The last comma is removed before the closing bracket. At least one item
    ''' must be checked; validaCampos_ ensures this before the call.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String) As String
        Dim toStr As String = ""
        Dim i As Integer
        Dim nombres As CheckedListBox.CheckedItemCollection = lstEmpleados.CheckedItems
        toStr = campo & " in ["
        Dim cantItems As Integer = nombres.Count - 1
        For i = 0 To cantItems
            lstEmpleados.SelectedItem = nombres.Item(i)
            toStr += "'" + lstEmpleados.SelectedValue.ToString.Trim + "',"
        Next i
        toStr = Mid(toStr, 1, Len(toStr) - 1)
        toStr += "]"
        armaCadenaSQL = toStr
    End Function
    ''' <summary>
    ''' Fills the company fields that every detail line repeats, each padded and cut to its fixed
    ''' width: street 60, colonia 30, municipality 30, city 20, phone 8, extension 5, prefix 6. The
    ''' compania value is added directly after IN, so it must already be in list form.
    ''' </summary>
    Function SetDatosEmpresa(ByVal compania As String)
        Dim sSQL As String
        sSQL = "SELECT R.txt323, R.txt324, R.txt321, R.txt320, R.num154, R.txt330, R.txt331, R.txt332" & _
                " FROM dbENC7 S INNER JOIN dbENC102 E ON S.cve349 = E.cve153" & _
                " INNER JOIN dbENC128 R ON S.txt163 = R.cve13" & _
                " WHERE E.cve153 in " & compania
        dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSQL, MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)

        ' The first row is used; an empty result throws, and the exception is caught in
        ' writeLayout_.
        row = dt.Rows(0)


        ' For this form key, the street and colonia are fixed strings; otherwise they come from
        ' the query.
        If MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim = "THEREEF" Then
            calleHotel = "CALLE EJEMPLO 100"
            calleHotel += "                                                            "
            calleHotel = Mid(calleHotel, 1, 60)
            coloniaHotel = "COL. MODELO"
            coloniaHotel += "                                                                                "
            coloniaHotel = Mid(coloniaHotel, 1, 30)
        Else
            calleHotel = row.Item("txt323").trim
            calleHotel += "                                                            "
            calleHotel = Mid(calleHotel, 1, 60)
            coloniaHotel = row.Item("txt324").trim
            coloniaHotel += "                                                                                "
            coloniaHotel = Mid(coloniaHotel, 1, 30)
        End If
        Municipio = row.Item("txt321").trim
        Municipio += "                                                                                "
        Municipio = Mid(Municipio, 1, 30)
        Ciudad = row.Item("txt320").trim
        Ciudad += "                                                                                "
        Ciudad = Mid(Ciudad, 1, 20)
        ' Later written with Format "00000", which zero-pads to five digits; for example, 6500
        ' becomes 06500.
        CP_Empresa = row.Item("num154")
        CP_Empresa &= "     "
        CP_Empresa = Mid(CP_Empresa, 1, 5)
        ' The same form key switches phone, extension and prefix to fixed values.
        If MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim = "THEREEF" Then
            Tel_Empresa = "5550100"
            Tel_Empresa += "        "
            Tel_Empresa = Mid(Tel_Empresa, 1, 8)
            Ext_Empresa = "1234"
            Ext_Empresa += "     "
            Ext_Empresa = Mid(Ext_Empresa, 1, 5)
            Prefijo_Empresa = "1000"
            Prefijo_Empresa += "      "
            Prefijo_Empresa = Mid(Prefijo_Empresa, 1, 6)
        Else
            Tel_Empresa = row.Item("txt330").trim
            Tel_Empresa += "        "
            Tel_Empresa = Mid(Tel_Empresa, 1, 8)
            Ext_Empresa = row.Item("txt331").trim
            Ext_Empresa += "     "
            Ext_Empresa = Mid(Ext_Empresa, 1, 5)
            Prefijo_Empresa = row.Item("txt332").trim
            Prefijo_Empresa += "      "
            Prefijo_Empresa = Mid(Prefijo_Empresa, 1, 6)
        End If
    End Function
End Class
End Namespace 'LORVAVEX.ESPIRIT.LAYOUTS
