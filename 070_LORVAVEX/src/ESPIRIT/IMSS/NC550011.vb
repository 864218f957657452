' Recalculates the integrated daily wage for one company, employer registration and worker type,
' and lets the user apply it, export it to Excel or print a report. The caller must set the public
' properties before the form loads, since Load and every action call Trim on them. Load builds the
' grid columns and fills dtSUELDOS through CLS_IMSS.CalculaSDI; that table and the mVARIABILIDAD
' instance are then shared by filtering, applying, exporting and printing. Each action first
' writes an audit entry through CreaBitacora, which reads the text the handler just put in
' _descripcion.
Imports LORVAVEX.IMSS
Namespace ESPIRIT.IMSS
Public Class NC550011

    Dim _NomEmp As String
    Dim _CveEmpresa As String
    Dim _fecha_aplica As Date
    Dim _fecha_dia As Date
    Dim _regpat As String
    Dim _TipoTrab As String

    ''' <summary>
    ''' Audit text built by each action handler just before it calls CreaBitacora, which truncates
    ''' and stores it.
    ''' </summary>
    Dim _descripcion As String
    ''' <summary>
    ''' Created in SetCalculaSDI_ and reused by the apply and print buttons, so those need Load to
    ''' have run first.
    ''' </summary>
    Dim mVARIABILIDAD As CLS_IMSS

    ''' <summary>
    ''' Working table bound to dgDatos and dgDatosDx; the key filter, F4 help, apply checks and
    ''' Excel export all read it.
    ''' </summary>
    Dim dtSUELDOS As DataTable
    Dim dtValidacionVariable As DataTable

    Dim lContinua As Boolean = True
    Dim lContinua2 As Boolean = False

    Public Property NomEmp() As String
        Get
            Return _NomEmp
        End Get
        Set(ByVal Value As String)
            _NomEmp = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Public Property FechaAplicacion() As Date
        Get
            Return _fecha_aplica
        End Get
        Set(ByVal Value As Date)
            _fecha_aplica = Value
        End Set
    End Property

    Public Property Fecha_dia() As Date
        Get
            Return _fecha_dia
        End Get
        Set(ByVal Value As Date)
            _fecha_dia = Value
        End Set
    End Property

    Public Property regpat() As String
        Get
            Return _regpat
        End Get
        Set(ByVal Value As String)
            _regpat = Value
        End Set
    End Property

    Public Property TipoTrab() As String
        Get
            Return _TipoTrab
        End Get
        Set(ByVal Value As String)
            _TipoTrab = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Eventos"

    ''' <summary>
    ''' Runs once, after the properties are set. _NomEmp.Trim is outside any Try, so a Nothing name
    ''' makes Load throw.
    ''' </summary>
    Private Sub NC410010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Visible = False
        btnAfectar.Enabled = True
        Label4.Text = _NomEmp.Trim
        ' Setting index 0 raises SelectedIndexChanged, which makes the apply button visible.
        cmbMovimientos.SelectedIndex = 0
        lContinua2 = True
        ' Column styles are added before the data is bound, so the grid uses them from its first
        ' display.
        SetTableStyle_()
        SetCalculaSDI_()
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensajes.Text = "<F4> Ayuda Trabajadores"
    End Sub

    ''' <summary>
    ''' F4 opens the worker lookup; a chosen worker's key is written into txtClave, which refilters
    ''' the grid.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim sFil As String
        If txtClave.Text.Trim = "" Then
            sFil = ""
        Else
            ' Quotes in the key are doubled and * % [ ] are wrapped in [] so the RowFilter
            ' expression stays valid. The trailing * makes it a prefix match, so "A1" becomes
            ' CLAVE_TRABAJADOR LIKE 'A1*'. An empty box clears the filter and shows every row.
            sFil = "CLAVE_TRABAJADOR LIKE '" + EscapaLike_(txtClave.Text) + "*'"
        End If
        ' Nothing is filtered while dtSUELDOS is not loaded.
        If dtSUELDOS Is Nothing Then Exit Sub
        dtSUELDOS.DefaultView.RowFilter = sFil

        Dim n As Integer = dtSUELDOS.DefaultView.Count
        ' Selects the first matching row; when nothing matches, nothing is selected.
        If n > 0 Then
            dgDatos.Select(0)
        Else
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it without applying or logging anything.
        Me.Dispose(True)
    End Sub

    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Try
            ' Only a Yes answer does anything. The button then stays disabled for this form, even
            ' if the call below fails.
            If MessageBox.Show("Desea realizar la afectación de Sueldo Integrado ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                btnAfectar.Enabled = False

                _descripcion = "Calculo Salario Integrado : AFECTA"
                _descripcion += ", Empresa: " + _CveEmpresa.Trim
                _descripcion += ", Registro Patronal: " + _regpat.Trim
                _descripcion += ", Tipo Trabajador: " + _TipoTrab.Trim
                _descripcion += ", Dia Calculo : " + _fecha_dia.ToShortDateString
                _descripcion += ", Fecha Aplica : " + _fecha_aplica.ToShortDateString
                ' The audit entry is written before the wage is applied, so it exists even when
                ' AfectaSalarioIntegrado throws. In that case the Catch shows the error and no
                ' Excel file is made.
                CreaBitacora()

                mVARIABILIDAD.AfectaSalarioIntegrado(_CveEmpresa.Trim, _fecha_aplica)
                MessageBox.Show("Variabilidad efectuada con exito.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                MessageBox.Show("Se procede a generar el archivo de EXCEL")
                GeneraExcel()
            End If
        Catch ex As Exception
            MessageBox.Show("AfectacionVariabilidad_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 of that row and the whole
    ''' row is selected, so the grid always highlights full rows.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim oCurrent As DataGridCell

        ' DataGridCell is a structure, so the undeclared oCurrent is a usable zero value and needs
        ' no New.
        With oCurrent
            .RowNumber = dgDatos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgDatos.CurrentCell = oCurrent
        dgDatos.Select(oCurrent.RowNumber)
    End Sub

#End Region

#Region "Procedimientos"

    ''' <summary>
    ''' Adds one read-only text column per dtSUELDOS field to the designer's first table style; the
    ''' grid matches columns by MappingName, so these names must match the columns CalculaSDI
    ''' returns. If no table style exists, TableStyles(0) throws and the Catch reports it.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim oTextCol As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With dgDatos.TableStyles(0)
                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "CLAVE_TRABAJADOR"
                oTextCol.HeaderText = "Clave"
                oTextCol.Alignment = HorizontalAlignment.Left
                oTextCol.Width = 60
                oTextCol.NullText = ""
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "Nombre"
                oTextCol.HeaderText = "Nombre"
                oTextCol.Alignment = HorizontalAlignment.Left
                oTextCol.NullText = ""
                oTextCol.Width = 260
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "fecha_ingreso"
                oTextCol.HeaderText = "Ingreso"
                oTextCol.Alignment = HorizontalAlignment.Center
                oTextCol.Width = 76
                oTextCol.NullText = ""
                oTextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "ANTIGUEDAD"
                oTextCol.HeaderText = "ANTIGUEDAD"
                oTextCol.Alignment = HorizontalAlignment.Left
                oTextCol.NullText = ""
                oTextCol.Width = 80
                ' "#0" shows seniority with no decimals, for example 3.6 as 4.
                oTextCol.Format = "#0"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "TIPO"
                oTextCol.HeaderText = "TIPO"
                oTextCol.Alignment = HorizontalAlignment.Left
                oTextCol.NullText = ""
                oTextCol.Width = 40
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "FACTOR"
                oTextCol.HeaderText = "Factor"
                oTextCol.Alignment = HorizontalAlignment.Right
                oTextCol.NullText = "0"
                oTextCol.Width = 46
                ' Four decimals, for example a factor of 1.0452 shows as "1.0452"; a null factor
                ' shows "0".
                oTextCol.Format = "#0.0000"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "SUELDO_DIARIO"
                oTextCol.HeaderText = "Sueldo Diario"
                oTextCol.Alignment = HorizontalAlignment.Right
                oTextCol.NullText = "0"
                oTextCol.Width = 66
                ' Thousands separator with two decimals, for example 12345.6 shows as "12,345.60".
                oTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "VARIABLE"
                oTextCol.HeaderText = "Variable"
                oTextCol.Alignment = HorizontalAlignment.Right
                oTextCol.NullText = "0"
                oTextCol.Width = 66
                oTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "SDI_ACTUAL"
                oTextCol.HeaderText = "SDI Actual"
                oTextCol.Alignment = HorizontalAlignment.Right
                oTextCol.NullText = "0"
                oTextCol.Width = 66
                oTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "SDI_NUEVO"
                oTextCol.HeaderText = "SDI Nuevo"
                oTextCol.Alignment = HorizontalAlignment.Right
                oTextCol.NullText = "0"
                oTextCol.Width = 70
                oTextCol.Format = "##,##0.00"
                .GridColumnStyles.Add(oTextCol)

                oTextCol = New DataGridTextBoxColumn
                oTextCol.MappingName = "AFECTADO"
                oTextCol.HeaderText = "Afectado"
                oTextCol.Alignment = HorizontalAlignment.Left
                oTextCol.NullText = ""
                oTextCol.Width = 60
                .GridColumnStyles.Add(oTextCol)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadores_()
        Dim oDRow As DataRow
        ' The lookup searches dtSUELDOS by full name or key and returns the chosen row, or Nothing
        ' if the user cancels.
        oDRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtSUELDOS, "", "Catalogo Trabajadores", "nombre_completo", "Nombre", "clave_trabajador", "Clave", "", "", "", "")
        If Not oDRow Is Nothing Then
            Me.txtClave.Text = Trim(oDRow("CLAVE_TRABAJADOR"))
        End If
    End Sub

    Private Sub SetCalculaSDI_()
        Try
            mVARIABILIDAD = New CLS_IMSS
            ' Recomputes the wages for the company, registration and worker type as of _fecha_dia,
            ' using _fecha_aplica as the effective date.
            dtSUELDOS = mVARIABILIDAD.CalculaSDI(_CveEmpresa.Trim, _regpat.Trim, _TipoTrab.Trim, _fecha_aplica, _fecha_dia)

            ' Clearing the DataSource first makes the grid drop any earlier binding before it
            ' takes the new table.
            dgDatos.DataSource = Nothing
            dgDatos.DataSource = dtSUELDOS
            If dtSUELDOS.DefaultView.Count > 0 Then
                dgDatos.Select(0)
                ' A row with FACTOR = 0 or AFECTADO = 'Revisar' blocks applying: each shows its
                ' own warning label and disables btnAfectar. Both checks run only when the table
                ' has rows.
                Dim dTrab As DataRow() = dtSUELDOS.Select("FACTOR = 0")
                Dim dTrabx As DataRow() = dtSUELDOS.Select("AFECTADO = 'Revisar'")
                If dTrab.Length > 0 Then
                    lblMensaje.Visible = True
                    btnAfectar.Enabled = False
                End If
                If dTrabx.Length > 0 Then
                    Label5.Visible = True
                    btnAfectar.Enabled = False
                End If
            End If

            ' Counts the rows in the default view, so any RowFilter already set would change this
            ' number.
            Label2.Text = "Empleados : " & dtSUELDOS.DefaultView.Count

        Catch ex As Exception
            MessageBox.Show("SetVariabilidad : " & ex.Message)
        End Try
    End Sub

#End Region
    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click

        ' The Excel export gets the same audit detail as applying, with the action named as an
        ' Excel export.
        _descripcion = "Calculo Salario Integrado : Generar EXCEL"
        _descripcion += ", Empresa: " + _CveEmpresa.Trim
        _descripcion += ", Registro Patronal: " + _regpat.Trim
        _descripcion += ", Tipo Trabajador: " + _TipoTrab.Trim
        _descripcion += ", Dia Calculo : " + _fecha_dia.ToShortDateString
        _descripcion += ", Fecha Aplica : " + _fecha_aplica.ToShortDateString
        CreaBitacora()

        GeneraExcel()
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click

        _descripcion = "VARIABILIDAD Operacion : Reporte"
        _descripcion += ", Empresa: " + _CveEmpresa.Trim
        _descripcion += ", Registro Patronal: " + _regpat.Trim
        CreaBitacora()

        ' The report comes from mVARIABILIDAD, which SetCalculaSDI_ created during Load.
        mVARIABILIDAD.ReporteVariablesAplicadas()

    End Sub

    Private Sub GeneraExcel()
        ' dtSUELDOS is bound to the second grid only for export, so the file holds the same rows
        ' the form computed.
        dgDatosDx.DataSource = dtSUELDOS
        ' Turning off auto width keeps each column at its own width instead of squeezing all of
        ' them into the grid's width.
        GridView1.OptionsView.ColumnAutoWidth = False
        LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(dgDatosDx)

    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS

            ' Mid is 1-based, so this keeps characters 1 to 4000; shorter text is left unchanged.
            _descripcion = Mid(_descripcion, 1, 4000) ' Si Supera 4000 trunca hasta esa cantidad
            With mPARAMETROS
                .Bita_Fecha = Now.Date
                ' A 24-hour time, for example 14:05:09, stored apart from the date.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcion
                ' Records the machine name from the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraMovimientos(ejercicio As Integer, bimestre As Integer, Registros As String, CveEmp As String, Mov As Integer)
        ' Replaces dtSUELDOS with the movements of the given year, bimester, registrations and
        ' company, and rebinds the grid the same way SetCalculaSDI_ does.
        dtSUELDOS = CLS_IMSS.GetMovimientoBimestre(ejercicio, bimestre, Registros.Trim, CveEmp.Trim, Mov)
        ' AllowNew = False keeps the grid from showing a blank row for adding new entries.
        dtSUELDOS.DefaultView.AllowNew = False

        dgDatos.DataSource = Nothing
        dgDatos.DataSource = dtSUELDOS
        If dtSUELDOS.DefaultView.Count > 0 Then
            dgDatos.Select(0)
        End If
        Label2.Text = "Empleados : " & dtSUELDOS.DefaultView.Count
    End Sub

    Private Sub cmbMovimientos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMovimientos.SelectedIndexChanged
        ' The third option (index 2) hides the apply button; any other option shows it.
        btnAfectar.Visible = IIf(cmbMovimientos.SelectedIndex = 2, False, True)
        If lContinua2 Then
        End If
    End Sub
End Class
End Namespace
