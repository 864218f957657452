' Collects report filters (a pay period or a date range, a set of 'P'-type concepts and one of two
' branches), passes them as report parameters and shows the report in a modal viewer. Load binds
' the concept and branch lists, checks every concept and selects the first mode. The mode combo
' switches which inputs are visible. F4 or a double-click on the period box opens a lookup of
' periods. Accept validates the filters, builds SQL IN fragments from the checked concepts, fills
' the parameters, shows the viewer and then disposes both the viewer and the report.
#Region "Imports"
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
#End Region

Namespace ESPIRIT.REPORTES
Public Class NR140010

#Region "Declaraciones"
    Dim da As DataHelper
    Dim dt As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO2
    Dim renglon As DataRow

    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Public cmbOpcionSeleccionada As String = ""

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Eventos"
    ''' <summary>
    ''' Builds the report only after validation passes. The buttons stay disabled while the report
    ''' runs and are always re-enabled in Finally, even when loading fails.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim objeto As PAGOPROPIEDAD_Q1_Detalle = Nothing
        Dim visor As CR_VISOR = Nothing
        Dim Q1 As String = ""
        Dim QuincenasSeleccionadas As String
        Dim Finiquitos As String

        ' ============================================================================
        ' VALIDACIONES
        ' ============================================================================

        If txtquin1.Text = "" And cmbsel.SelectedIndex = 0 Then
            MessageBox.Show("Seleccione el Periodo a Consultar")
            txtquin1.Focus()
            Exit Sub
        End If

        ' Only list positions 0 and 1 are inspected, matching the branch codes "03" and "04" sent
        ' below. Checking both is rejected, and any other position is ignored.
        If chklSucursales.CheckedIndices.Contains(0) And chklSucursales.CheckedIndices.Contains(1) Then
            MessageBox.Show("Imposible Seleccionar 2 o mas Sucursales; Seleccione Unicamente Una Sucursal")
            chklSucursales.Focus()
            Exit Sub
        End If

        If Not chklSucursales.CheckedIndices.Contains(0) And Not chklSucursales.CheckedIndices.Contains(1) Then
            MessageBox.Show("Debe Seleccionar Una Sucursal")
            chklSucursales.Focus()
            Exit Sub
        End If

        If cmbsel.SelectedIndex = 1 Then

            ' Only a strictly later start date is rejected, so a one-day range with equal dates
            ' passes.
            If dtpfechai.Value > dtpfechaf.Value Then
                MessageBox.Show("La Fecha Final debe Ser Mayor a la Fecha Inicial")
                dtpfechaf.Focus()
                Exit Sub
            End If
        End If

        Try
            ' Both fragments come from the same checked concepts and differ only in the leading "
            ' AND ". With trimmed values 10 and 20 checked they are " AND (E.CLAVE_CONCEPTO IN
            ' ('10','20'))" and " (E.CLAVE_CONCEPTO IN ('10','20'))". With nothing checked, each
            ' is a single space.
            QuincenasSeleccionadas = armaCadenaSQL(clbquincenas, " AND (E.CLAVE_CONCEPTO")
            Finiquitos = armaCadenaSQL(clbquincenas, " (E.CLAVE_CONCEPTO")

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            objeto = New PAGOPROPIEDAD_Q1_Detalle
            visor = New CR_VISOR
            ' The report logs on through the viewer before any parameter is set.
            visor.ReporteLogon(objeto)

            If cmbsel.SelectedIndex = 0 Then
                objeto.SetParameterValue("@P_quincena1", txtquin1.Text)
                ' Both period bounds get the same text, so the report spans a single period.
                objeto.SetParameterValue("@P_quincena2", txtquin1.Text)
                objeto.SetParameterValue("@quincenas", QuincenasSeleccionadas)
                objeto.SetParameterValue("@finiquitos", Finiquitos)

                ' The settlement dates still receive the current date and time in period mode, so
                ' every report parameter has a value.
                objeto.SetParameterValue("@fechai_finiquito", Date.Now)
                objeto.SetParameterValue("@fechaf_finiquito", Date.Now)

                ' Validation has already ensured exactly one of positions 0 or 1 is checked, so
                ' one branch code is always set.
                If chklSucursales.CheckedIndices.Contains(0) Then
                    objeto.SetParameterValue("@Sucursal", "03")
                ElseIf chklSucursales.CheckedIndices.Contains(1) Then
                    objeto.SetParameterValue("@Sucursal", "04")
                End If

                ' The combo's visible text is sent, not its index, so the report depends on the
                ' item captions.
                objeto.SetParameterValue("@QUIoFIN", cmbsel.Text)
            Else
                objeto.SetParameterValue("@P_quincena1", txtquin1.Text)
                ' The hidden period box is still sent in date mode, even if it is empty.
                objeto.SetParameterValue("@P_quincena2", txtquin1.Text)
                objeto.SetParameterValue("@quincenas", QuincenasSeleccionadas)
                objeto.SetParameterValue("@finiquitos", Finiquitos)

                ' The dates go as the pickers' display text, so their format follows the pickers'
                ' format setting.
                objeto.SetParameterValue("@fechai_finiquito", dtpfechai.Text)
                objeto.SetParameterValue("@fechaf_finiquito", dtpfechaf.Text)

                If chklSucursales.CheckedIndices.Contains(0) Then
                    objeto.SetParameterValue("@Sucursal", "03")
                ElseIf chklSucursales.CheckedIndices.Contains(1) Then
                    objeto.SetParameterValue("@Sucursal", "04")
                End If

                objeto.SetParameterValue("@QUIoFIN", cmbsel.Text)
            End If

            visor.crvVisor.ReportSource = objeto
            ' ShowDialog blocks until the viewer closes, and only then does Finally release the
            ' objects.
            visor.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' The report is closed before it is disposed. Both are checked for Nothing because
            ' construction may fail partway.
            If Not visor Is Nothing Then visor.Dispose()
            If Not objeto Is Nothing Then
                objeto.Close()
                objeto.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub


    ''' <summary>
    ''' Catalogs are bound before CheckCLB_ so there are items to check. Setting index 0 raises
    ''' SelectedIndexChanged, which shows the period inputs.
    ''' </summary>
    Private Sub NR140010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        CheckCLB_(clbquincenas)
        cmbsel.SelectedIndex = 0
    End Sub


    Private Sub NR140010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, as Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code when it is backspace (8) or its character appears in ano. Otherwise it
    ''' returns 0, so the caller can drop the key.
    ''' </summary>
    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short
        If KeyAscii = 8 Then
            Return KeyAscii
        Else
            If InStr(ano, Chr(KeyAscii)) = 0 Then
                Return 0
            Else
                Return KeyAscii
            End If
        End If
    End Function
#End Region

#Region "Métodos y funciones"
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cadena As String = " "
        Dim clv As Integer
        ' A disabled list yields no filter, even when items are checked.
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            cadena = campo + " IN ("
            For clv = 0 To clb.CheckedItems.Count - 1
                ' Selecting each checked item makes SelectedValue read that item's value member.
                ' This leaves the last checked item selected.
                clb.SelectedItem = clb.CheckedItems(clv)
                cadena += "'" & clb.SelectedValue.ToString.Trim & "',"
            Next
            ' Removes the trailing comma. The "))" then closes both the IN list and the
            ' parenthesis opened in campo.
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena += "))"
        End If
        armaCadenaSQL = cadena
    End Function
    Private Function SetCatalogosGenerales_()

        Dim dtConceptos As DataTable = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        ' Binding a DataTable shows its DefaultView, so this filter limits the list to 'P'
        ' concepts.
        dtConceptos.DefaultView.RowFilter = "Tipo_Concepto = 'P'"
        clbquincenas.DataSource = dtConceptos
        clbquincenas.DisplayMember = "clave_nombre"
        clbquincenas.ValueMember = "CLAVE_CONCEPTO"

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        ' The branch order in this catalog decides which rows sit at positions 0 and 1, as used by
        ' the Accept validation.
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
    End Function
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click
        ' Only btnSeleccionar1 is wired to this handler.
        If sender Is btnSeleccionar1 Then
            selecdeselec(sender, clbquincenas, btnSeleccionar1, e, 0)
        End If
    End Sub
    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As EventArgs, ByVal opcion As Integer)
        Dim letra As String = Mid(boton.Text, 1, 1)
        ' The caption acts as the toggle state. With "Seleccionar" it checks every item and the
        ' caption becomes "Deseleccionar". Because Replace is case-sensitive, the next click
        ' unchecks every item and restores "Seleccionar".
        If clb.CheckedItems.Count = 0 Or letra = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            ' Every item is set both through its check state and its checked flag.
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub txtquin1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtquin1.DoubleClick
        ' GROUP BY returns each stored period once for the lookup.
        dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)
        If dt.Rows.Count = 0 Then
            MessageBox.Show("El periodo no esta disponible para consultar")
        Else
            ' If the lookup returns Nothing, the box keeps its current text.
            renglon = Funciones.ayudaF4x_(dt, txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
            If Not renglon Is Nothing Then
                txtquin1.Text = renglon.Item("CLAVE_PERIODO").trim()
                btnAceptar.Focus()
            End If
        End If
    End Sub

    Private Sub txtquin1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtquin1.KeyDown
        ' F4 runs the same period lookup as a double-click, and focus moves to Accept once a
        ' period is picked.
        If e.KeyCode = Keys.F4 Then

            dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)

            If dt.Rows.Count = 0 Then
                MessageBox.Show("El periodo no esta disponible para consultar")
            Else
                renglon = Funciones.ayudaF4x_(dt, txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
                If Not renglon Is Nothing Then
                    txtquin1.Text = renglon.Item("CLAVE_PERIODO").trim()
                    btnAceptar.Focus()
                End If
            End If
        End If
    End Sub

    ''METODOS AGREGADOS

    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' The data source is assigned before the display and value members, matching the concept
        ' list binding.
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    ''' <summary>
    ''' This overload applies the same caption-driven toggle as the one above, using CheckListItems_
    ''' and UnCheckListItems_.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As EventArgs, ByVal opcion As Integer)
        Dim letra As String = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")

        End If
    End Sub
    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub cmbsel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbsel.SelectedIndexChanged
        ' Index 0 shows the period inputs and hides the date pickers. Any other index does the
        ' reverse.
        If cmbsel.SelectedIndex = 0 Then
            Label2.Visible = True
            txtquin1.Visible = True
            lblFechas.Visible = False
            dtpfechai.Visible = False
            dtpfechaf.Visible = False
        Else
            lblFechas.Visible = True
            dtpfechai.Visible = True
            dtpfechaf.Visible = True
            Label2.Visible = False
            txtquin1.Visible = False
        End If
    End Sub



    Private Sub Panel4_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel4.Paint

    End Sub
#End Region

End Class

End Namespace
