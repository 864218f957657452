' Lets the user pick a company, filter its employees by the checked entries in two check lists
' plus two combo boxes, move employees between an available grid and a chosen grid, and then open
' a Crystal report for the selected document type in a viewer dialog. Load fills the catalogs, and
' the company selection then fills both check lists and the employee grids. The lcontinua flag
' stays False until Load finishes, so the change handlers do nothing while controls are being
' bound. btnAceptar_Click reads the chosen grid's table and the CONTRATOS instance, so
' FiltraPorEmpresa must have run first.
Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace ESPIRIT.CAPTURAS
Public Class NC550010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaced with a new instance on every company change; btnAceptar_Click writes the hour and
    ''' day fields into it before calling DocumentosActualizaPropiedades.
    ''' </summary>
    Private CONTRATOS As CLS_CONTRATOS
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Gate for the SelectedIndexChanged and LostFocus handlers; setting SelectedIndex or
    ''' DataSource during Load raises those events, and without this flag they would refilter before
    ''' all controls are ready.
    ''' </summary>
    Dim lcontinua As Boolean = False

    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtDOCUMENTOS As DataTable

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The order matters: the combo indexes and grid styles are set before the catalogs are loaded,
    ''' and lcontinua is set last so only the direct calls below populate the form.
    ''' </summary>
    Private Sub NC550010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnAceptar.Enabled = False
        cmbCategoria.SelectedIndex = 0
        cmbTContrato.SelectedIndex = 0
        SetTableStyle1_()
        SetTableStyle2_()
        SetCatalogosGenerales()
        lcontinua = True
    End Sub
    ''' <summary>
    ''' If the company catalog comes back empty or Nothing, FiltraPorEmpresa is never called, so the
    ''' grids stay unbound and CONTRATOS stays Nothing while most inputs are disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtpBaja.Value = Now
        ' Index 2 gives an empty contract filter in FiltraTrabajadores, so the first load applies
        ' no T.cve343 condition.
        cmbPersonal.SelectedIndex = 2
        FiltraDocumentos()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
        Else
            HabilitaDesa(False)
        End If
    End Sub
    ''' <summary>
    ''' Category index 0 asks the catalog for "DV" documents and any other index asks for "DF"; an
    ''' empty or missing result unbinds and disables the document combo.
    ''' </summary>
    Private Sub FiltraDocumentos()
        dtDOCUMENTOS = Nothing
        If cmbCategoria.SelectedIndex = 0 Then
            dtDOCUMENTOS = CLS_GENERAL.GetCatalogoDocumentosVarios("DV")
        Else
            dtDOCUMENTOS = CLS_GENERAL.GetCatalogoDocumentosVarios("DF")
        End If
        If Not dtDOCUMENTOS Is Nothing Then
            If dtDOCUMENTOS.Rows.Count > 0 Then
                cmbTipoDocumento.Enabled = True
                cmbTipoDocumento.DataSource = dtDOCUMENTOS
                cmbTipoDocumento.DisplayMember = "descripcion"
                cmbTipoDocumento.ValueMember = "clave"
                cmbTipoDocumento.SelectedIndex = 0
            Else
                cmbTipoDocumento.DataSource = Nothing
                cmbTipoDocumento.Enabled = False
            End If
        Else
            cmbTipoDocumento.DataSource = Nothing
            cmbTipoDocumento.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads the branch and department lists for the logged-in user and the selected company,
    ''' checks every entry in both lists, and then reruns the employee query.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        CONTRATOS = New CLS_CONTRATOS
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim(), FiltroEmpresa.Trim())
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim(), FiltroEmpresa.Trim())

        Me.infoLstconceptos(Me.chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        Me.infoLstconceptos(Me.chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
        ' Both buttons are passed in so selecdeselec can flip their captions; with nothing checked
        ' yet after rebinding, this call checks every item.
        Me.selecdeselec(chkSucursales, btnSeleccion2, 1)
        Me.selecdeselec(chkAgrupado, btnSeleccion4, 1)


        FiltraTrabajadores()

    End Sub
    ''' <summary>
    ''' Builds two IN-list filter strings from the checked items, adds a T.cve343 condition from
    ''' cmbPersonal, and queries the employees. The result fills the left grid, and the right grid
    ''' gets an empty copy of the same schema.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim DtEmpleados1 As DataTable
        Dim DtEmpleados2 As DataTable
        Dim campo As String
        campo = "T.cve111"
        Dim local As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        local = Me.chkSucursales.CheckedItems

        Dim sucursal As String
        Dim count As Integer
        Dim filtro_sucursales, filtro_departdtos As String
        Dim fil_contrato As String

        ' For checked values "01" and "07" this produces "(T.cve111 in ('01','07'))"; with nothing
        ' checked it becomes "(T.cve111 in (''))", an empty-string match rather than no filter.
        If local.Count > 0 Then
            filtro_sucursales = "(" & campo & " in ("
            For count = 0 To local.Count - 1
                ' SelectedValue is only reachable through the selected item, so each checked item
                ' is made the selection in turn; as a side effect the list's selection ends on the
                ' last checked item.
                Me.chkSucursales.SelectedItem = local(count)
                sucursal = Me.chkSucursales.SelectedValue.ToString.Trim()
                filtro_sucursales &= "'" & sucursal & "'"
                If count < local.Count - 1 Then
                    filtro_sucursales &= ","
                End If
            Next
            filtro_sucursales &= "))"
        Else
            filtro_sucursales = "(" & campo & " in (''))"
        End If
        campo = "T.cve109"
        local = Me.chkAgrupado.CheckedItems

        Dim depto As String
        If local.Count > 0 Then
            filtro_departdtos = "(" & campo & " in ("
            For count = 0 To local.Count - 1
                Me.chkAgrupado.SelectedItem = local(count)
                depto = Me.chkAgrupado.SelectedValue.ToString.Trim()
                filtro_departdtos &= "'" & depto & "'"
                If count < local.Count - 1 Then
                    filtro_departdtos &= ","
                End If
            Next
            filtro_departdtos &= "))"
        Else
            filtro_departdtos = "(" & campo & " in (''))"
        End If

        ' Index 0 keeps 'SI', index 1 keeps 'NO', and index 2 adds no condition. No other index is
        ' handled, which would leave fil_contrato Nothing.
        If Me.cmbPersonal.SelectedIndex = 0 Then
            fil_contrato = " AND (T.cve343 = 'SI') "
        ElseIf Me.cmbPersonal.SelectedIndex = 1 Then
            fil_contrato = " AND (T.cve343 = 'NO') "
        ElseIf Me.cmbPersonal.SelectedIndex = 2 Then
            fil_contrato = " "
        End If

        DtEmpleados1 = CLS_GENERAL.GetEmpleadosDocsVarios(Me.FiltroEmpresa.Trim, filtro_sucursales.Trim, filtro_departdtos.Trim, fil_contrato.Trim, Me.cmbTContrato.Text.ToUpper)
        DtEmpleados1.DefaultView.Sort = "CLAVE_TRABAJADOR"
        DtEmpleados1.DefaultView.AllowNew = False
        ' Clone copies only the columns, so the chosen grid always starts empty after a requery,
        ' and anything picked earlier is discarded.
        DtEmpleados2 = DtEmpleados1.Clone
        DtEmpleados2.DefaultView.Sort = "CLAVE_TRABAJADOR"
        DtEmpleados2.DefaultView.AllowNew = False

        Me.dgTrabajadores1.DataSource = DtEmpleados1
        Me.dgTrabajadores2.DataSource = DtEmpleados2
        TotalesEmp(DtEmpleados1, DtEmpleados2)
        ' Because the chosen table was just emptied, this always disables Aceptar until an
        ' employee is moved across.
        Me.btnAceptar.Enabled = IIf(DtEmpleados2.Rows.Count = 0, False, True)
    End Sub

    ''' <summary>
    ''' The controls are disabled during the work, and the Finally block turns both buttons back on
    ''' whatever the outcome, including when the report file is missing.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim lcTipoDocumento As String
        Dim lcArchivoDocumento As String
        Dim lcImprimeDocumento, lcImpresora As String
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            lcTipoDocumento = Me.cmbTipoDocumento.SelectedValue
            lcArchivoDocumento = CLS_CONTRATOS.TomaArchivoDocumento(lcTipoDocumento.Trim)
            ' Property "D" decides the printer: when it is "NO", the report's printer name is set
            ' from property "R"; otherwise the report keeps its own setting.
            lcImprimeDocumento = CLS_CONTRATOS.TomaPropiedadDocumento(lcTipoDocumento.Trim, "D")
            lcImpresora = CLS_CONTRATOS.TomaPropiedadDocumento(lcTipoDocumento.Trim, "R")

            If System.IO.File.Exists(lcArchivoDocumento) = True Then
                Dim lcTrabajador, lcLimpiaControles As String
                Dim ldLimpia As Boolean
                ' Category 0 loads every chosen employee into the contract process before showing
                ' the report; category 1 skips the employees and passes only the company key as a
                ' report parameter.
                If cmbCategoria.SelectedIndex = 0 Then
                    ldLimpia = True
                    For Each ldRegistro As DataRow In CType(dgTrabajadores2.DataSource, DataTable).Rows
                        lcTrabajador = ldRegistro("CLAVE_TRABAJADOR")
                        ' Only the first call gets "S" and later calls get "". With three chosen
                        ' employees the flags are "S", "", "". An empty chosen grid makes no call
                        ' at all.
                        lcLimpiaControles = IIf(ldLimpia, "S", "")
                        CLS_CONTRATOS.CargaTrabajadoresContrato(lcTrabajador.Trim, 0, lcLimpiaControles, lcTipoDocumento.Trim)
                        ldLimpia = False
                    Next
                    With CONTRATOS
                        .HraTrabajador = Me.txtHrTrabajador.Text.Trim
                        .HraComida = Me.txtHrComida.Text.Trim
                        .DiasComida = Me.txtDiasComida.Text.Trim
                        .DiasDescanso = Me.txtDiasDescanso.Text.Trim
                        .fechabaja = Me.dtpBaja.Value
                        .ForzarFecha = IIf(chkForzarFecha.Checked = True, "SI", "NO")
                        .DocumentosActualizaPropiedades()
                    End With
                    Dim cr As New CrystalDecisions.CrystalReports.Engine.ReportDocument

                    ' OpenReportByTempCopy makes the engine open a temporary copy of the file, so
                    ' the report file on disk is not held open while the viewer is shown.
                    cr.Load(lcArchivoDocumento, CrystalDecisions.[Shared].OpenReportMethod.OpenReportByTempCopy)
                    If lcImprimeDocumento = "NO" Then
                        cr.PrintOptions.PrinterName = lcImpresora
                    End If
                    Dim visor As New CR_VISOR

                    visor.ReporteLogon(cr)
                    visor.crvVisor.ReportSource = cr
                    ' ShowDialog blocks until the viewer closes, so the report is closed and
                    ' disposed only after the user is done with it.
                    visor.ShowDialog()
                    visor.Dispose()
                    cr.Close()
                    cr.Dispose()
                End If
                If cmbCategoria.SelectedIndex = 1 Then
                    Dim cr As New CrystalDecisions.CrystalReports.Engine.ReportDocument

                    cr.Load(lcArchivoDocumento, CrystalDecisions.[Shared].OpenReportMethod.OpenReportByTempCopy)
                    If lcImprimeDocumento = "NO" Then
                        cr.PrintOptions.PrinterName = lcImpresora
                    End If
                    Dim visor As New CR_VISOR
                    cr.SetParameterValue("@CLAVE_EMPRESA", Me.FiltroEmpresa.Trim)
                    visor.ReporteLogon(cr)
                    visor.crvVisor.ReportSource = cr
                    visor.ShowDialog()
                    visor.Dispose()
                    cr.Close()
                    cr.Dispose()
                End If
            Else
                MessageBox.Show("No existe documento : " & lcArchivoDocumento.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Turns Enter into Tab so pressing Enter moves focus to the next control.
    ''' </summary>
    Private Sub NR9K0010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Routes each keystroke through SoloNumeros and rejects it when that returns 0.
    ''' </summary>
    Private Sub txtDescuento_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Counts the chosen table's DefaultView, so any active RowFilter on it affects the count; zero
    ''' shows a warning and returns False.
    ''' </summary>
    Public Function ValidaEmpleado() As Boolean
        Dim DtEmpleados As DataTable
        Dim FilaDatos As Integer

        DtEmpleados = CType(dgTrabajadores2.DataSource, DataTable)
        FilaDatos = DtEmpleados.DefaultView.Count
        If FilaDatos > 0 Then
            ValidaEmpleado = True
        Else
            MessageBox.Show("Debe seleccionar trabajadores", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ValidaEmpleado = False
        End If
    End Function
    ''' <summary>
    ''' Backspace (8) always passes, digits pass, and any other character returns 0. A period (46)
    ''' first fails the digit test, then the Case 46 branch lets it through only if the text has no
    ''' period yet. For text "12" a "." passes; for "1.2" a second "." returns 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
            Select Case Keyascii
                Case 46
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Expects a table style already present at index 0 of the left grid, and adds a single
    ''' read-only Trabajador column bound to CLAVE_TRABAJADOR. If no style exists, the exception is
    ''' shown as a message.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim cmColumn As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle = Me.dgTrabajadores1.TableStyles(0)
            cmColumn = New DataGridTextBoxColumn()
            cmColumn.MappingName = "CLAVE_TRABAJADOR"
            cmColumn.HeaderText = "Trabajador"
            cmColumn.Alignment = HorizontalAlignment.Left
            cmColumn.Width = 92
            cmColumn.NullText = ""
            ts.GridColumnStyles.Add(cmColumn)
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The same layout as SetTableStyle1_, applied to the chosen grid so both grids show the same
    ''' column.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim cmColumn As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle = Me.dgTrabajadores2.TableStyles(0)
            cmColumn = New DataGridTextBoxColumn()
            cmColumn.MappingName = "CLAVE_TRABAJADOR"
            cmColumn.HeaderText = "Trabajador"
            cmColumn.Alignment = HorizontalAlignment.Left
            cmColumn.Width = 92
            cmColumn.NullText = ""
            ts.GridColumnStyles.Add(cmColumn)
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the left grid's current row into the chosen table: ImportRow copies it, and then it is
    ''' removed from the source. Clearing the search box raises TextChanged, which reapplies an
    ''' empty prefix filter before the counts are refreshed.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Dim DTEmpleados1, DTEMpleados2 As DataTable
        Dim DRow As DataRow

        Try
            DTEmpleados1 = CType(dgTrabajadores1.DataSource, DataTable)
            DTEMpleados2 = CType(dgTrabajadores2.DataSource, DataTable)
            If Not DTEmpleados1 Is Nothing Then
                If DTEmpleados1.Rows.Count > 0 Then
                    Dim bindingManager As BindingManagerBase
                    ' The current row follows the grid's binding position, which reflects the
                    ' filtered view, so the row moved is the highlighted one, not the first in the
                    ' table.
                    bindingManager = Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores1.DataSource, Me.dgTrabajadores1.DataMember)
                    DRow = CType(bindingManager.Current, DataRowView).Row
                    DTEMpleados2.ImportRow(DRow)
                    DTEmpleados1.Rows.Remove(DRow)

                    If DTEMpleados2.DefaultView.Count > 0 Then
                        btnAceptar.Enabled = True
                    Else
                        btnAceptar.Enabled = False
                    End If
                    txtTrabajador.Text = ""
                    DTEmpleados1.DefaultView.RowFilter = ""
                    txtTrabajador.Focus()
                    TotalesEmp(DTEmpleados1, DTEMpleados2)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnSelect_Click : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The reverse of btnSelect_Click: the chosen table's current row goes back to the available
    ''' table, and Aceptar is enabled only while chosen rows remain.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Try
            Dim DTEmpleados1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim DTEMpleados2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)
            If Not DTEMpleados2 Is Nothing Then
                If DTEMpleados2.Rows.Count > 0 Then
                    ' The binding manager is looked up by the chosen grid's DataSource and
                    ' DataMember, so Current refers to the position in the chosen table.
                    Dim bindingManager As BindingManagerBase = Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores2.DataSource, Me.dgTrabajadores2.DataMember)
                    Dim DRow As DataRow = CType(bindingManager.Current, DataRowView).Row
                    DTEmpleados1.ImportRow(DRow)
                    DTEMpleados2.Rows.Remove(DRow)
                    If DTEMpleados2.DefaultView.Count > 0 Then
                        btnAceptar.Enabled = True
                    Else
                        btnAceptar.Enabled = False
                    End If
                End If
            End If
            TotalesEmp(DTEmpleados1, DTEMpleados2)
        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the available grid by key prefix, and single quotes are doubled so the filter
    ''' expression stays valid. Typing "12" gives "CLAVE_TRABAJADOR like '12%'". The first match is
    ''' selected so btnSelect moves it.
    ''' </summary>
    Private Sub txtTrabajador_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTrabajador.TextChanged
        Try
            Dim DTEmpleados As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim rowCount As Integer
            DTEmpleados.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtTrabajador.Text.Replace("'", "''") & "%'"
            rowCount = DTEmpleados.DefaultView.Count
            If rowCount > 0 Then
                Me.dgTrabajadores1.CurrentRowIndex = 0
                Me.dgTrabajadores1.Select(0)
                btnSelect.Enabled = True
            Else
                btnSelect.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the company after Load replaces CONTRATOS and rebuilds both check lists and grids,
    ''' which drops the current selection.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the company, document, search, move and contract input controls together; the check
    ''' lists, grids and the Cargar/Quitar buttons are not affected.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbTipoDocumento.Enabled = Valor
        txtTrabajador.Enabled = Valor
        btnSelect.Enabled = Valor
        btnBack.Enabled = Valor
        btnAceptar.Enabled = Valor
        txtHrTrabajador.Enabled = Valor
        txtHrComida.Enabled = Valor
        txtDiasComida.Enabled = Valor
        txtDiasDescanso.Enabled = Valor
        dtpBaja.Enabled = Valor
        chkForzarFecha.Enabled = Valor
    End Sub
    'Hace el proceso de asignacion de los datos al checklist
    Public Function infoLstconceptos(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' DataSource is set before DisplayMember and ValueMember, so the list rebinds with the
        ' given columns; the same routine fills both the branch and the department lists.
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    'Esta funcion se utiliza para marcar o desmarcar todos los elementos del checklist
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        ' The caption's first letter is the state: "S" or an empty check set means check all and
        ' change the caption's "S" to "Des". Otherwise uncheck all and change "Des" back to "S".
        ' "Seleccionar" becomes "Deseleccionar", and that toggles back.
        Dim estado As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or estado = "S" Then
            ' select all
            Me.CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            ' deselect all
            Me.UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub
    'Funcion para seleccion todos los elementos a un checklist
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            ' Both calls set the same checked state on each item.
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next i
    End Sub
    'Funcion para deseleccionar elementos a un checklist
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i
    End Sub
    'Este Evento se utiliza para seleccionar o deseleccionar todos los elementos de un checklist
    Private Sub btnSeleccion2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion4.Click
        If sender Is Me.btnSeleccion2 Then
            Me.selecdeselec(Me.chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is Me.btnSeleccion4 Then
            Me.selecdeselec(Me.chkAgrupado, btnSeleccion4, 1)
        End If
        Me.FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Refiltering happens when the list loses focus rather than on every check change, so several
    ''' boxes can be toggled before one requery.
    ''' </summary>
    Private Sub chkAgrupado_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAgrupado.LostFocus
        If lcontinua = True Then
            Me.FiltraTrabajadores()
        End If
    End Sub

    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lcontinua = True Then
            Me.FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Also handles cmbTContrato, whose upper-cased text is passed to the employee query.
    ''' </summary>
    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged, cmbTContrato.SelectedIndexChanged
        If lcontinua = True Then
            Me.FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The loop count is taken from the starting row count, and each pass moves whatever row is
    ''' current. For three rows it runs three times and empties the table. Clearing RowFilter each
    ''' time keeps every remaining row visible to the binding manager.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            Dim DTEmpleados1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim DTEMpleados2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)

            For X As Integer = 1 To DTEmpleados1.Rows.Count
                If Not DTEmpleados1 Is Nothing Then
                    If DTEmpleados1.Rows.Count > 0 Then
                        Dim bindingManager As BindingManagerBase
                        bindingManager = Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores1.DataSource, Me.dgTrabajadores1.DataMember)
                        Dim DRow As DataRow = CType(bindingManager.Current, DataRowView).Row
                        DTEMpleados2.ImportRow(DRow)
                        DTEmpleados1.Rows.Remove(DRow)
                        DTEmpleados1.DefaultView.RowFilter = ""
                    End If
                End If
            Next X
            btnAceptar.Enabled = IIf(DTEMpleados2.DefaultView.Count > 0, True, False)
            TotalesEmp(DTEmpleados1, DTEMpleados2)
        Catch ex As Exception
            MessageBox.Show("btnCargaTodos_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim DTEmpleados1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim DTEMpleados2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)

            ' Each pass moves the chosen grid's current row back to the available table, until as
            ' many rows as there were at the start have been moved.
            For X As Integer = 1 To DTEMpleados2.Rows.Count
                If Not DTEMpleados2 Is Nothing Then
                    If DTEMpleados2.Rows.Count > 0 Then
                        Dim bindingManager As BindingManagerBase
                        bindingManager = Me.dgTrabajadores2.BindingContext(Me.dgTrabajadores2.DataSource, Me.dgTrabajadores2.DataMember)
                        Dim DRow As DataRow = CType(bindingManager.Current, DataRowView).Row
                        DTEmpleados1.ImportRow(DRow)
                        DTEMpleados2.Rows.Remove(DRow)

                    End If
                End If
            Next X
            btnAceptar.Enabled = IIf(DTEMpleados2.DefaultView.Count > 0, True, False)
            TotalesEmp(DTEmpleados1, DTEMpleados2)
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Shows Rows.Count of each table, so the numbers ignore any RowFilter on the available grid.
    ''' </summary>
    Private Sub TotalesEmp(ByVal Data1 As DataTable, ByVal Data2 As DataTable)
        Me.Label13.Text = "Empleados: " & Data1.Rows.Count
        Me.Label12.Text = "Empleados: " & Data2.Rows.Count
    End Sub

    ''' <summary>
    ''' Category 0 enables every employee-selection control; any other index disables them, because
    ''' the category 1 report uses only the company key. Aceptar is first enabled outright, then for
    ''' category 0 it is enabled again only if employees are chosen.
    ''' </summary>
    Private Sub cmbCategoria_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCategoria.SelectedIndexChanged
        If lcontinua = True Then
            Me.FiltraDocumentos()
            chkSucursales.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            chkAgrupado.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            dgTrabajadores1.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            dgTrabajadores2.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            txtTrabajador.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            cmbPersonal.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            btnAceptar.Enabled = True
            btnCargaTodos.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            btnSelect.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            btnBack.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            btnQuitaTodos.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            btnSeleccion2.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)
            btnSeleccion4.Enabled = IIf(Me.cmbCategoria.SelectedIndex = 0, True, False)

            If Me.cmbCategoria.SelectedIndex = 0 Then
                Dim DtEmpleados2 As DataTable
                DtEmpleados2 = CType(Me.dgTrabajadores2.DataSource, DataTable)
                Me.btnAceptar.Enabled = IIf(DtEmpleados2.Rows.Count = 0, False, True)
            End If
        End If
    End Sub
End Class
End Namespace
