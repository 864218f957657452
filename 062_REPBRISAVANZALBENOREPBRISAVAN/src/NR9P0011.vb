' Builds and shows a payroll receipt report filtered by period, grouping catalog, payroll status,
' payment concept and a range of employee keys. On load the form fills the grouping checklist and
' sets default SQL fragments. Combo changes rewrite the tipoNomina and tipoPago fragments or
' reload the checklist, and clear the employee range. Before the report or the employee lookups
' run, validaPeriodo checks that the period exists in dbTRABNOMI_HIST, validaCampos_ requires at
' least one checked item, and validaTrab checks that Del is not greater than Al. cadenaAyuda and
' armaCadenaSQL turn the checked items into an IN list, written either as SQL on dbENC77 columns
' for lookups or as a report selection formula on the stored procedure fields.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Public Class NR9P0011
    '______________________________________________________________
    '______________Declaraciones para el mantenimiento
    Private da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Records whether the last toggle checked every item. It is reset to False whenever the
    ''' grouping changes, because reloading the list leaves every item unchecked.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    'cargar las opciones del tipo de nomina
    Dim tipoNomina As String
    Dim tipoPago As String

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Validates in a fixed order: the period first, then at least one checked item, then the
    ''' employee range. The report is built only if all three pass. The Finally block re-enables
    ''' both buttons even when the report throws.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            If validaPeriodo() Then
                If validaCampos_(0) Then
                    If validaTrab() Then
                        btnAceptar.Enabled = False
                        btnCancelar.Enabled = False
                        Cursor.Current = Cursors.WaitCursor
                        Dim report As New NR9P0011_R
                        Dim visor As New CR_VISOR
                        visor.ReporteLogon(report)

                        Dim condicion As String
                        ' With braces and opcion 2 this produces the report-field form. For
                        ' example, checked keys 01 and 02 under grouping 0 give
                        ' "{sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_EMPRESA} in ['01','02']", and "
                        ' And " is then added here.
                        condicion = cadenaAyuda("{", "}", "[", "]", 2) & " And "

                        ' Index 0 keeps blank status and index 1 keeps 'C'. Any other index adds
                        ' no status clause, so both kinds are reported.
                        If cmbtipo.SelectedIndex = 0 Then
                            condicion = condicion + "{sp_RPT_ReciboEmpPerAntMatriz_;1.estatus} = '' AND "
                        ElseIf cmbtipo.SelectedIndex = 1 Then
                            condicion = condicion + "UpperCase({sp_RPT_ReciboEmpPerAntMatriz_;1.estatus}) = 'C' AND "
                        End If
                        ' Index 0 keeps TOTA and index 1 keeps CHEQ; any other index adds no
                        ' concept clause. Every clause added ends in " AND " so that the range
                        ' clause below completes the formula.
                        If cmbTipoPago.SelectedIndex = 0 Then
                            condicion = condicion + "{sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_CONCEPTO} = 'TOTA' AND "
                        ElseIf cmbTipoPago.SelectedIndex = 1 Then
                            condicion = condicion + "{sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_CONCEPTO} = 'CHEQ' AND "
                        End If

                        ' The employee range is inclusive at both ends and compares keys as text,
                        ' the same way validaTrab does.
                        report.RecordSelectionFormula = condicion + "{sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_TRABAJADOR} >= '" + txtDel.Text + "' and {sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_TRABAJADOR} <= '" + txtAl.Text + "'"
                        ' The report receives the grouping combo's visible text and the trimmed
                        ' period as its parameters.
                        report.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                        report.SetParameterValue("@PERIODO", txtPeriodo.Text.Trim)

                        ' The viewer is modal, so the report is closed and disposed only after the
                        ' user shuts the viewer.
                        visor.crvVisor.ReportSource = report
                        visor.ShowDialog()
                        visor.Dispose()
                        report.Close()
                        report.Dispose()
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message is prefixed with the handler name so the failing step can be identified.
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Starts every combo at its first option. The fragments and list set below are the same ones
    ''' the change handler produces for index 0, so the state is consistent whichever path runs
    ''' first.
    ''' </summary>
    Private Sub NR9M0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbtipo.SelectedIndex = 0
        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0

        tipoNomina = " AND (dbTRABNOMI_HIST.estatus) = ''"
        tipoPago = " AND UPPER (dbTRABNOMI_HIST.CLAVE_CONCEPTO) = 'TOTA'"
        infoLstconceptos("cve153", "txt204", "dbENC102")
    End Sub

    Private Sub NR9M0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Pressing Enter sends a TAB, which moves focus forward and so triggers the GotFocus
        ' checks on the next field.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    ''' <summary>
    ''' One handler serves all three combos, and each branch updates only the state tied to its
    ''' sender. Every change clears the range, because keys chosen earlier may not match the new
    ''' filters.
    ''' </summary>
    Private Sub cmbs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged, cmbtipo.SelectedIndexChanged, cmbAgrupacion.SelectedIndexChanged
        If sender Is cmbTipoPago Then
            If cmbTipoPago.SelectedIndex = 0 Then
                tipoPago = " AND UPPER (dbTRABNOMI_HIST.CLAVE_CONCEPTO) = 'TOTA'"
            ElseIf cmbTipoPago.SelectedIndex = 1 Then
                tipoPago = " AND UPPER (dbTRABNOMI_HIST.CLAVE_CONCEPTO) = 'CHEQ'"
            ElseIf cmbTipoPago.SelectedIndex = 2 Then
                tipoPago = ""
            End If
        ElseIf sender Is cmbtipo Then
            If cmbtipo.SelectedIndex = 0 Then
                tipoNomina = " AND (dbTRABNOMI_HIST.estatus) = ''"
            ElseIf cmbtipo.SelectedIndex = 1 Then
                tipoNomina = " AND UPPER (dbTRABNOMI_HIST.estatus) = 'C'"
            Else
                ' The third status option accepts either 'C' or a blank status.
                tipoNomina = "AND (UPPER (dbTRABNOMI_HIST.estatus) = 'C' OR (dbTRABNOMI_HIST.estatus) = '')"
            End If
        ElseIf sender Is cmbAgrupacion Then
            ' Maps each grouping index to a catalog key, a description and a table. cadenaAyuda
            ' uses the same index order to choose the dbENC77 column. For example, index 1 lists
            ' cve16/txt12 from dbENC7 and filters on dbENC77.cve111.
            If cmbAgrupacion.SelectedIndex = 0 Then
                infoLstconceptos("cve153", "txt204", "dbENC102")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                infoLstconceptos("cve16", "txt12", "dbENC7")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                infoLstconceptos("cve3", "txt2", "dbENC2")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                infoLstconceptos("cve1", "txt1", "dbENC1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                infoLstconceptos("cve10", "txt6", "dbENC5")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                infoLstconceptos("cve6", "txt4", "dbENC4")
            End If

            ' The reloaded list starts unchecked, so the toggle and its caption return to the
            ' select-all state.
            lSeleccionado = False
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If

        txtDel.Text = ""
        txtAl.Text = ""
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        ' The first click checks every item and the next click unchecks them all. The caption
        ' shows the opposite action.
        lSeleccionado = Not lSeleccionado
        Dim i As Integer
        For i = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado = True Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
    End Sub

    ''' <summary>
    ''' Focus changes also serve as checkpoints. Entering the status combo validates the period,
    ''' entering Al checks the Del key and entering Aceptar checks the Al key, each against the
    ''' current period and filters.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.GotFocus, cmbtipo.GotFocus, cmbAgrupacion.GotFocus, lstconceptos.GotFocus, btnSeleccionar.GotFocus, cmbTipoPago.GotFocus, txtDel.GotFocus, txtAl.GotFocus, btnAceptar.GotFocus
        If sender Is Me.txtPeriodo Then
            sbpMensaje.Text = "<F4> Ayuda de Periodos"
        ElseIf sender Is Me.cmbtipo Then
            validaPeriodo()
            sbpMensaje.Text = "Seleccione el Tipo de nomina a Consultar"
        ElseIf sender Is Me.cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is Me.lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is Me.btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is Me.cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"
        ElseIf sender Is Me.txtDel Then
            ' With nothing checked, focus is sent to the select button so that an item is chosen
            ' before keys are entered.
            If Not validaCampos_(1) Then btnSeleccionar.Focus()
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is Me.txtAl Then
            If Not validaCampos_(1) Then Exit Sub
            Dim condicion As String
            ' Builds SQL form. For example, keys 01 and 02 under grouping 0 give "dbENC77.cve340
            ' in ('01','02')", and tipoPago and tipoNomina are then appended, each starting with
            ' AND.
            condicion = cadenaAyuda("", "", "(", ")", 1)

            If txtDel.Text = "" Then
                txtDel.Focus()
                MessageBox.Show("Se necesita el campo Del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' Looks for the Del key alone among employees with total > 0 in the period under
                ' the current filters. The grouping returns at most one row per employee, and an
                ' empty result clears Del.
                dt = SqlHelper.ExecuteDatatable("select dbTRABNOMI_HIST.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_HIST INNER JOIN dbENC77 ON dbTRABNOMI_HIST.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_HIST.CLAVE_PERIODO = '" + txtPeriodo.Text.Trim.Replace("'", "''") + "' and dbTRABNOMI_HIST.total > 0 and dbTRABNOMI_HIST.CLAVE_TRABAJADOR = '" & txtDel.Text.Trim.Replace("'", "''") & "' and " & condicion & tipoPago & tipoNomina & " GROUP BY dbTRABNOMI_HIST.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_HIST.CLAVE_TRABAJADOR", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtDel.Focus()
                    MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtDel.Text = ""
                End If
            End If

            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is Me.btnAceptar Then
            If Not validaCampos_(1) Then Exit Sub
            Dim condicion As String
            condicion = cadenaAyuda("", "", "(", ")", 1)

            If txtAl.Text = "" Then
                txtAl.Focus()
                MessageBox.Show("Se necesita el campo Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                If validaTrab() Then
                    ' Same check for the Al key, made only after validaTrab accepts the order of
                    ' the range. A miss clears both ends of the range.
                    dt = SqlHelper.ExecuteDatatable("select dbTRABNOMI_HIST.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_HIST INNER JOIN dbENC77 ON dbTRABNOMI_HIST.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_HIST.CLAVE_PERIODO = '" + txtPeriodo.Text.Trim.Replace("'", "''") + "' and dbTRABNOMI_HIST.total > 0 and dbTRABNOMI_HIST.CLAVE_TRABAJADOR = '" & txtAl.Text.Replace("'", "''") & "' and " & condicion & tipoPago & tipoNomina & " GROUP BY dbTRABNOMI_HIST.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_HIST.CLAVE_TRABAJADOR", gCONFIG.CONN_STRING_BOOK)
                    If dt.Rows.Count = 0 Then
                        txtDel.Focus()
                        MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtDel.Text = ""
                        txtAl.Text = ""
                    End If
                End If
            End If
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' F4 and double-click open the same lookups: Ayuda(0,0) picks a period, Ayuda(1,0) fills Del
    ''' and Ayuda(1,1) fills Al.
    ''' </summary>
    Private Sub Campos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDel.KeyDown, txtAl.KeyDown, txtPeriodo.KeyDown
        If e.KeyCode = Keys.F4 Then
            If sender Is Me.txtDel Then
                Ayuda(1, 0)
            ElseIf sender Is Me.txtAl Then
                Ayuda(1, 1)
            ElseIf sender Is Me.txtPeriodo Then
                Ayuda(0, 0)
            End If
        End If
    End Sub

    Private Sub Campos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDel.DoubleClick, txtAl.DoubleClick, txtPeriodo.DoubleClick
        If sender Is Me.txtDel Then
            Ayuda(1, 0)
        ElseIf sender Is Me.txtAl Then
            Ayuda(1, 1)
        ElseIf sender Is Me.txtPeriodo Then
            Ayuda(0, 0)
        End If
    End Sub

    Private Sub txtPeriodo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPeriodo.KeyPress
        ' Each key press goes through SoloNumeros. A result of 0 marks the key handled, so the
        ' character is dropped from the text box.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then e.Handled = True Else e.Handled = False
    End Sub

    ''' <summary>
    ''' Loads a catalog with its columns aliased to Clave and Descripcion and binds it to the
    ''' checklist. Rebinding replaces the items, so earlier checks are lost. The function returns no
    ''' value.
    ''' </summary>
    Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        dt = SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)
        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"
    End Function

    ''' <summary>
    ''' Returns "campo in &lt;charini&gt;'k1','k2'&lt;charfin&gt; And " built from the checked
    ''' items. Each checked item is made the selected item so that its Clave can be read through
    ''' SelectedValue, which leaves the last checked item selected. Callers run validaCampos_ first,
    ''' so at least one item is checked.
    ''' </summary>
    Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim cadena As String = campo + " in " + charini
        Dim items As CheckedListBox.CheckedItemCollection = lstconceptos.CheckedItems
        Dim i As Integer
        For i = 0 To items.Count - 1
            lstconceptos.SelectedItem = items(i)
            cadena = cadena & "'" & lstconceptos.SelectedValue.ToString.Trim & "',"
        Next
        ' Removes the trailing comma left by the loop.
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & charfin & " And "
        armaCadenaSQL = cadena
    End Function

    ''' <summary>
    ''' tipoAyuda 0 picks from all distinct periods in dbTRABNOMI_HIST. Any other value picks from
    ''' employees with total &gt; 0 in the period who match the checked items, status and concept.
    ''' opcion 0 fills Del and any other value fills Al. If ayudaF4x_ returns Nothing, no field
    ''' changes.
    ''' </summary>
    Function Ayuda(ByVal tipoAyuda As Integer, ByVal opcion As Integer)
        If tipoAyuda = 0 Then
            Dim sql As String
            sql = "select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO ORDER By CLAVE_PERIODO"
            dt = SqlHelper.ExecuteDatatable(sql, gCONFIG.CONN_STRING_BOOK)
            row = ayudaF4x_(dt, txtPeriodo.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
            If Not IsNothing(row) Then
                txtPeriodo.Text = row.Item("CLAVE_PERIODO").trim
                cmbtipo.Focus()
                ' A chosen period unlocks Panel6 and Aceptar, and it clears the range because the
                ' keys may not belong to the new period.
                Panel6.Enabled = True
                btnAceptar.Enabled = True
                txtDel.Text = ""
                txtAl.Text = ""
            End If
        Else
            Dim condicion As String
            ' The employee lookup needs the IN list, so it stops early when nothing is checked.
            If Not validaCampos_(1) Then Exit Function
            condicion = cadenaAyuda("", "", "(", ")", 1)

            dt = SqlHelper.ExecuteDatatable("select dbTRABNOMI_HIST.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_HIST INNER JOIN dbENC77 ON dbTRABNOMI_HIST.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_HIST.CLAVE_PERIODO = '" + txtPeriodo.Text.Trim.Replace("'", "''") + "' and dbTRABNOMI_HIST.total > 0 and " & condicion & tipoPago & tipoNomina & " GROUP BY dbTRABNOMI_HIST.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_HIST.CLAVE_TRABAJADOR", gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                If opcion = 0 Then
                    row = ayudaF4x_(dt, txtDel.Text, "Ayuda de Empleados", "CLAVE_TRABAJADOR", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                    If Not IsNothing(row) Then
                        txtDel.Text = row.Item("CLAVE_TRABAJADOR").trim
                        txtAl.Focus()
                    End If
                Else
                    row = ayudaF4x_(dt, txtAl.Text, "Ayuda de Empleados", "CLAVE_TRABAJADOR", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                    If Not IsNothing(row) Then
                        txtAl.Text = row.Item("CLAVE_TRABAJADOR").trim
                        btnAceptar.Focus()
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' opcion 1 uses the dbENC77 column for SQL and any other value uses the report field. char1
    ''' and char2 wrap the field name, as the braces do in the report formula. Trimming 5 characters
    ''' removes " And" from the end of armaCadenaSQL's result, and each caller then adds its own
    ''' connector.
    ''' </summary>
    Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim cadena As String
        Dim fExpresion As String
        Dim rExpresion As String

        If cmbAgrupacion.SelectedIndex = 0 Then
            ' The index order here must match the catalog order in cmbs_SelectedIndexChanged,
            ' because the checked keys come from that catalog.
            fExpresion = "dbENC77.cve340"
            rExpresion = "sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_EMPRESA"
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            fExpresion = "dbENC77.cve111"
            rExpresion = "sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_SUCURSAL"
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            fExpresion = "dbENC77.cve109"
            rExpresion = "sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_DEPTO"
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            fExpresion = "dbENC77.cve342"
            rExpresion = "sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_COSTO"
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            fExpresion = "dbENC77.cve110"
            rExpresion = "sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_PUESTO"
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            fExpresion = "dbENC77.cve329"
            rExpresion = "sp_RPT_ReciboEmpPerAntMatriz_;1.CLAVE_FACTOR"
        End If

        If opcion = 1 Then
            cadena = armaCadenaSQL(char1 + fExpresion + char2, char3, char4)
        Else
            cadena = armaCadenaSQL(char1 + rExpresion + char2, char3, char4)
        End If
        cadena = Mid(cadena, 1, Len(cadena) - 5)

        cadenaAyuda = cadena
    End Function

    ''' <summary>
    ''' Backspace (8) and the digits 0-9 come back unchanged. Every other key returns 0, which the
    ''' KeyPress handler treats as rejected.
    ''' </summary>
    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String) As Short
        If (KeyAscii = 8) Then
            SoloNumeros = KeyAscii
            Return SoloNumeros
        End If
        If InStr("1234567890", Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If

    End Function

    ''' <summary>
    ''' opcion 0 shows the report message and any other value shows the lookup message. In both
    ''' cases focus moves to the select button and False is returned.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        If lstconceptos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        Else
            Return True
        End If

    End Function

    Public Function validaTrab() As Boolean
        ' Compares the keys as text, so a blank Al with a non-blank Del is rejected, while two
        ' blank fields pass. On rejection only Al is cleared and given focus.
        If txtDel.Text > txtAl.Text Then
            MessageBox.Show("El campo Del trabajador no puede ser mayor que Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAl.Text = ""
            txtAl.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True only when the period is non-blank and present in dbTRABNOMI_HIST. Either
    ''' failure disables Panel6 and Aceptar and clears the range, and success enables them again.
    ''' </summary>
    Public Function validaPeriodo() As Boolean
        Dim sql As String
        If txtPeriodo.Text = "" Then
            txtPeriodo.Focus()
            MessageBox.Show("Se necesita capturar el Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Panel6.Enabled = False
            btnAceptar.Enabled = False
            txtDel.Text = ""
            txtAl.Text = ""
            Return False
        Else
            ' sql starts as Nothing, which concatenates as an empty string. Single quotes in the
            ' period are doubled before it is placed in the query.
            sql = sql & "select CLAVE_PERIODO from dbTRABNOMI_HIST WHERE CLAVE_PERIODO='" + txtPeriodo.Text.Trim.Replace("'", "''") & "' GROUP BY CLAVE_PERIODO"
            dt = SqlHelper.ExecuteDatatable(sql, gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                txtPeriodo.Focus()
                MessageBox.Show("El Periodo no esta disponible para consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPeriodo.Text = ""
                Panel6.Enabled = False
                btnAceptar.Enabled = False
                txtDel.Text = ""
                txtAl.Text = ""
                Return False
            Else
                Panel6.Enabled = True
                btnAceptar.Enabled = True
                Return True
            End If
        End If
    End Function

End Class
