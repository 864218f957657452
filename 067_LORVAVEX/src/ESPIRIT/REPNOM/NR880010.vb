' The form lists payroll concept rows that the query reports as not calculated, for a chosen
' company, payroll type and period, and lets the user tick rows and delete them. Loading styles
' the grid and then fills the company list, which cascades into FiltraPorEmpresa and
' FiltraPeriodos. Consultar calls FiltraKardex to fill the grid, and Aceptar deletes each ticked
' row through CLS_PERIODO and then calls FiltraKardex again. The fields FiltroEmpresa and
' CveNomina carry the chosen keys from the cascade into the later queries, and lcontinua keeps the
' combo handlers idle until loading ends.
Imports LORVAVEX.PROCNASA.DataAccess.DataHelper

Namespace ESPIRIT.REPNOM
Public Class NR880010
    '**+
    '**Desc: Este formulario actualiza los conceptos que no se calcularon por error en la consulta
    '**Mod: 25Ago2009-Se implementa Filtro por empresa
    '**+
    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private row As DataRow
    Private dtCOMPANIAS As DataTable
    Private dtTIPOSNOMINA As DataTable
    Private dtKDXNOMINA As DataTable
    Private dtPERIODOS As DataTable
    Private FiltroEmpresa As String
    Private FiltroPeriodo As String

    ''' <summary>
    ''' Stays False until Load finishes, so SelectedIndexChanged events raised while the combos are
    ''' being bound during load do not start the cascade a second time.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Set in FiltraPeriodos and read by FiltraKardex, so a payroll type must have been chosen
    ''' before Consultar can build its query.
    ''' </summary>
    Private CveNomina As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub NR880010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle1_()
        SetCatalogosGenerales_()
        lcontinua = True
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim lcvemov As String
        Dim borrado As Boolean = False
        Try
            ' Walks the table that FiltraKardex bound to the grid, so it reads the ticks that
            ' dgDatos_Click wrote into the borrar column.
            For Each row As DataRow In CType(dgDatos.DataSource, DataTable).Rows
                ' The Boolean borrar value is compared with the text "True" through late-bound
                ' conversion, so only ticked rows pass.
                If row("borrar") = "True" Then
                    borrado = True
                    lcvemov = row("id")
                    ' Makes one delete call per ticked row, keyed by the hidden id column. If a
                    ' call throws, rows deleted before it stay deleted and the Catch message is
                    ' shown.
                    CLS_PERIODO.BorraConceptosNoCalculados(CInt(lcvemov))
                End If
            Next
            If borrado = True Then
                MessageBox.Show("Movimientos Afectados Correctamente", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("No existen movimientos seleccionados", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Requeries with the same company, payroll type and period, so deleted rows drop out
            ' of the grid.
            FiltraKardex()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            ' Aceptar stays enabled only while the grid is bound. After the requery that means at
            ' least one row is left.
            btnAceptar.Enabled = dgDatos.DataSource IsNot Nothing
            btnCancelar.Enabled = True
        End Try

    End Sub
    Private Sub NR880010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab does.
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub SetCatalogosGenerales_()
        ' Only companies linked to the logged-in user's profile are offered.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtCOMPANIAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            ' Called directly because lcontinua is still False here, so the combo's own change
            ' handler would not run.
            FiltraPorEmpresa()
        Else
            ' Without any company the selection combos and Aceptar are disabled, and the rest of
            ' the form stays unfilled.
            HabilitaDesa(False)
        End If
    End Sub
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        ' Payroll types are limited by both the user's profile and the chosen company.
        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        Me.cmbNomina.DataSource = dtTIPOSNOMINA
        Me.cmbNomina.DisplayMember = "descripcion"
        Me.cmbNomina.ValueMember = "CLAVE_NOMINA"
        If dtTIPOSNOMINA IsNot Nothing AndAlso dtTIPOSNOMINA.Rows.Count > 0 Then
            Me.cmbNomina.SelectedIndex = 0
            FiltraPeriodos()
        Else
            ' With no payroll types the period controls are hidden and the grid is cleared, so
            ' nothing from the previous company can be deleted.
            btnConsultar.Visible = False
            cmbPeriodos.DataSource = Nothing
            dgDatos.DataSource = Nothing
            btnAceptar.Enabled = False
            cmbPeriodos.Visible = False
            Label4.Visible = False
        End If
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then FiltraPorEmpresa()
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' The index check skips the -1 state a combo can pass through when it is rebound.
        If lcontinua AndAlso cmbNomina.SelectedIndex >= 0 Then FiltraPeriodos()
    End Sub

    Private Sub FiltraPeriodos()
        CveNomina = cmbNomina.SelectedValue
        ' Only periods that still have concepts not calculated are returned, so an empty result
        ' hides the period choice.
        dtPERIODOS = CLS_PERIODO.GetPeriodosNoCalculados(FiltroEmpresa.Trim, CveNomina.Trim)
        If dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.Visible = True
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            cmbPeriodos.ValueMember = "CLAVE_PERIODO"
            cmbPeriodos.SelectedIndex = 0
            Label4.Visible = True
            btnConsultar.Visible = True
            ' A new period list clears the grid, so ticks made for one payroll type are never
            ' applied under another.
            dgDatos.DataSource = Nothing
            btnAceptar.Enabled = False
        Else
            btnConsultar.Visible = False
            cmbPeriodos.DataSource = Nothing
            dgDatos.DataSource = Nothing
            btnAceptar.Enabled = False
            cmbPeriodos.Visible = False
            Label4.Visible = False
        End If
    End Sub
    Private Sub FiltraKardex()
        FiltroPeriodo = Me.cmbPeriodos.SelectedValue
        ' All three keys narrow the query. For example, company A, payroll type Q and period 12
        ' list only that period's rows.
        dtKDXNOMINA = CLS_PERIODO.GetConceptosNoCalculados(FiltroEmpresa.Trim, CveNomina.Trim, FiltroPeriodo.Trim)
        If dtKDXNOMINA IsNot Nothing AndAlso dtKDXNOMINA.Rows.Count > 0 Then
            Me.dgDatos.DataSource = dtKDXNOMINA
            ' Highlights the first row so the selection starts on it.
            dgDatos.Select(0)
            Me.btnAceptar.Enabled = True
        Else
            Me.dgDatos.DataSource = Nothing
            Me.btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Celda As DataGridCell
        ' Only the row is taken from the current cell, and the column stays 0, so selection always
        ' marks the whole row.
        Celda.RowNumber = Me.dgDatos.CurrentRowIndex
        Me.dgDatos.CurrentCell = Celda
        Me.dgDatos.Select(Celda.RowNumber)
    End Sub
    Private Sub SetTableStyle1_()
        Try
            Dim col1 As DataGridTextBoxColumn
            Dim col2 As DataGridBoolColumn
            Dim cnt As DataGridTableStyle

            ' Expects a table style added in the designer at index 0. Without it the lookup throws
            ' and the Catch below reports it.
            cnt = Me.dgDatos.TableStyles.Item(0)
            col1 = New DataGridTextBoxColumn
            col1.MappingName = "id"
            col1.HeaderText = "id"
            col1.Alignment = HorizontalAlignment.Left
            ' A width of 0 hides id from the user but keeps it in each row for the delete in
            ' btnAceptar_Click.
            col1.Width = 0
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "periodo"
            col1.HeaderText = "Periodo"
            col1.Alignment = HorizontalAlignment.Left
            col1.Width = 50
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "clave_trabajador"
            col1.HeaderText = "Trabajador"
            col1.Alignment = HorizontalAlignment.Left
            col1.Width = 70
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "nombre"
            col1.HeaderText = "Nombre"
            col1.Alignment = HorizontalAlignment.Left
            col1.Width = 200
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "concepto"
            col1.HeaderText = "Concepto"
            col1.Alignment = HorizontalAlignment.Left
            col1.Width = 65
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "descripcion"
            col1.HeaderText = "Descripcion"
            col1.Alignment = HorizontalAlignment.Left
            col1.Width = 135
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "cap1"
            col1.HeaderText = "Captura 1"
            col1.Alignment = HorizontalAlignment.Right
            col1.Width = 57
            ' Amounts are shown with thousands separators and two decimals, so 1234.5 appears as
            ' 1,234.50.
            col1.Format = "##,##0.00"
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "cap2"
            col1.HeaderText = "Captura 2"
            col1.Alignment = HorizontalAlignment.Right
            col1.Width = 57
            col1.Format = "##,##0.00"
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "cap3"
            col1.HeaderText = "Captura 3"
            col1.Alignment = HorizontalAlignment.Right
            col1.Width = 57
            col1.Format = "##,##0.00"
            cnt.GridColumnStyles.Add(col1)

            col1 = New DataGridTextBoxColumn
            col1.MappingName = "total"
            col1.HeaderText = "Total"
            col1.Alignment = HorizontalAlignment.Right
            col1.Width = 57
            col1.Format = "##,##0.00"
            cnt.GridColumnStyles.Add(col1)

            ' Borrar is the eleventh style added, which makes it column index 10, the index
            ' dgDatos_Click writes to.
            col2 = New DataGridBoolColumn
            col2.MappingName = "borrar"
            col2.HeaderText = "Borrar"
            col2.Alignment = HorizontalAlignment.Center
            col2.Width = 57
            ' A missing borrar value shows as unchecked.
            col2.NullValue = False
            cnt.GridColumnStyles.Add(col2)

            ' Usar que no se pueda modificar el DataGrid
            cnt.ReadOnly = True
            ' Si      no tiene linea de seleccion
            cnt.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The table style is read-only, so a click on a row is how a row gets ticked or unticked.
    ''' </summary>
    Private Sub dgDatos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.Click
        Dim Celda As DataGridCell
        If dgDatos.CurrentRowIndex < 0 Then Exit Sub
        Celda.RowNumber = dgDatos.CurrentRowIndex
        Celda.ColumnNumber = 10

        ' Flips the tick in column 10 of the clicked row. A row showing False becomes True and
        ' will be deleted on Aceptar, and a second click clears it again.
        If dgDatos(Celda.RowNumber, 10) = True Then
            dgDatos(Celda.RowNumber, 10) = False
        Else
            dgDatos(Celda.RowNumber, 10) = True
        End If
        Me.dgDatos.Select(Me.dgDatos.CurrentRowIndex)
    End Sub
    ''' <summary>
    ''' Turns the company and payroll combos and Aceptar on or off together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lcontinua Then
            ' Changing the period clears the grid and disables Aceptar until Consultar runs again,
            ' so ticked rows always belong to the period shown.
            dgDatos.DataSource = Nothing
            btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub btnConsultar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConsultar.Click
        FiltraKardex()
    End Sub
End Class
End Namespace
