' Collects filters for a receipts report and shows it in a Crystal Reports viewer. Choosing a
' grouping in cmbAgrupacion reloads lstconceptos from a matching catalog table. cadenaAyuda maps
' that same index to the column that the checked values filter, as SQL for worker lookups or as a
' Crystal field for the report. The fields tipoPago and total hold SQL fragments kept in step with
' cmbTipoPago and the two radio buttons, and the F4 help and the focus checks on txtAl and
' btnAceptar append them to their queries. A change to grouping, payment type or receipt kind
' clears the worker range, and btnAceptar_Click builds the record selection formula from the same
' controls before opening the viewer modally.
Option Strict Off
Option Explicit On 

Imports LORVAVEX.ESPIRIT

Public Class NR850012

    Inherits System.Windows.Forms.Form

    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Tracks whether btnSeleccionar last checked or unchecked every concept; reset to False when
    ''' the grouping list is reloaded so the button text starts at select-all.
    ''' </summary>
    Private lSeleccionado As Boolean = False

    ''' <summary>
    ''' SQL fragment for the payment concept, appended after the grouping condition in worker
    ''' lookups; set in Load and by cmbTipoPago.
    ''' </summary>
    Dim tipoPago As String
    ''' <summary>
    ''' SQL fragment on dbTRABNOMI_ACT.total, either &lt;&gt; 0 or = 0 depending on the radio
    ''' button; it holds a condition, not an amount.
    ''' </summary>
    Dim total As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try


            Dim str_Filtro As String

            Dim reporte As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim VISOR As CR_VISOR

            ' Checks concepts first, then the worker range order; either failure shows its own
            ' message and ends here before the buttons are disabled.
            If validaCampos_(0) Then
                If validaTrab() Then

                    ' Buttons stay disabled while the report loads; the Finally block re-enables
                    ' them on every exit path, including exceptions.
                    Me.btnAceptar.Enabled = False
                    Me.btnCancelar.Enabled = False

                    Cursor.Current = Cursors.WaitCursor

                    ' Both radio buttons use the same report and differ only in the total
                    ' condition; str_Filtro starts unset, and concatenating it yields just the new
                    ' text.
                    If rbRecibos.Checked Then
                        reporte = New RECIBOSMATRIZ_BRISAVAN_NUEVO
                        str_Filtro = str_Filtro & "{sp_rpt_ReciboEncabezadoMatriz_;1.total} <> 0 AND "
                    ElseIf rbRecibos0.Checked Then
                        reporte = New RECIBOSMATRIZ_BRISAVAN_NUEVO
                        str_Filtro = str_Filtro & "{sp_rpt_ReciboEncabezadoMatriz_;1.total} = 0 AND "
                    End If

                    VISOR = New CR_VISOR
                    VISOR.ReporteLogon(reporte)

                    ' With opcion 2 the grouping column becomes a Crystal field in braces and the
                    ' list uses square brackets, e.g. checked keys 01 and 02 under index 1 give
                    ' {sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_SUCURSAL} in ['01','02'].
                    str_Filtro = str_Filtro & cadenaAyuda("{", "}", "[", "]", 2) & " And "

                    ' Index 2 adds no concept condition, so both TOTA and CHEQ rows are kept,
                    ' matching the OR fragment tipoPago holds for that index.
                    If cmbTipoPago.SelectedIndex = 0 Then
                        str_Filtro = str_Filtro & "{sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_CONCEPTO} = 'TOTA' AND "
                    ElseIf cmbTipoPago.SelectedIndex = 1 Then
                        str_Filtro = str_Filtro & "{sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_CONCEPTO} = 'CHEQ' AND "
                    End If

                    ' Quotes in the keys are doubled so a key containing ' stays inside its string
                    ' literal; the range is compared as text and is inclusive at both ends.
                    reporte.RecordSelectionFormula = str_Filtro & _
                                                     "{sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_TRABAJADOR} >= '" & _
                                                     txtDel.Text.Replace("'", "''") & "' and {sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_TRABAJADOR} <= '" & _
                                                     txtAl.Text.Replace("'", "''") & "'"


                    ' The grouping text is passed as @CampoAgrupacion for both receipt kinds.
                    If rbRecibos.Checked Then
                        reporte.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                    End If

                    If rbRecibos0.Checked Then
                        reporte.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                    End If

                    VISOR.crvVisor.ReportSource = reporte

                    ' ShowDialog blocks until the viewer closes, so the viewer and the report are
                    ' released only after the user is done with them.
                    VISOR.ShowDialog()
                    VISOR.Dispose()
                    reporte.Close()
                    reporte.Dispose()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally

            Cursor.Current = Cursors.Default

            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True

        End Try


    End Sub

    ''' <summary>
    ''' Setting both SelectedIndex values to 0 can already raise the SelectedIndexChanged handler;
    ''' the assignments after it set tipoPago, total and the concept list explicitly so the starting
    ''' state does not depend on that.
    ''' </summary>
    Private Sub NR850010_A_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0

        tipoPago = " AND UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'TOTA' "
        total = " AND (dbTRABNOMI_ACT.total) <> 0 "

        infoLstconceptos("cve153", "txt204", "dbENC102")
    End Sub

    Private Sub NR850010_A_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control by sending a Tab keystroke.
        If e.KeyCode = Keys.Enter Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbRecibos.CheckedChanged, rbRecibos0.CheckedChanged
        ' Runs on both checking and unchecking, and picks the fragment from the button that raised
        ' the event, not from its Checked value.
        If sender Is rbRecibos Then
            total = " AND (dbTRABNOMI_ACT.total) <> 0 "
        ElseIf sender Is rbRecibos0 Then
            total = " AND (dbTRABNOMI_ACT.total) = 0 "
        End If

        ' Clearing the range forces the worker keys to be chosen again under the new total
        ' condition.
        txtDel.Text = ""
        txtAl.Text = ""
    End Sub

    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged, cmbTipoPago.SelectedIndexChanged

        If sender Is cmbAgrupacion Then

            ' Each index names the key column, description column and table of one catalog;
            ' cadenaAyuda maps the same indexes to the columns it filters, so the two lists must
            ' stay aligned.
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

            ' The reloaded list has a new data source, so the toggle state and button text go back
            ' to select-all.
            lSeleccionado = False
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        ElseIf sender Is cmbTipoPago Then

            If cmbTipoPago.SelectedIndex = 0 Then
                tipoPago = " AND UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'TOTA'"
            ElseIf cmbTipoPago.SelectedIndex = 1 Then
                tipoPago = " AND UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'CHEQ'"
            ElseIf cmbTipoPago.SelectedIndex = 2 Then
                ' Index 2 accepts both concepts through an OR inside parentheses.
                tipoPago = "AND (UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'TOTA' OR UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'CHEQ')"
            End If
        End If

        txtDel.Text = ""
        txtAl.Text = ""

    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click

        ' Flips the state and applies it to every item, so one click checks all and the next
        ' unchecks all, whatever was checked by hand.
        lSeleccionado = Not lSeleccionado

        For i As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If

    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.GotFocus, lstconceptos.GotFocus, btnSeleccionar.GotFocus, btnAceptar.GotFocus, txtDel.GotFocus, txtAl.GotFocus, cmbTipoPago.GotFocus

        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"
        ElseIf sender Is txtDel Then

            ' On txtDel only the status text depends on validation; a failing check shows its
            ' warning and moves focus to btnSeleccionar.
            If validaCampos_(1) Then
                sbpMensaje.Text = "<F4> Ayuda de Empleados"
            End If

        ElseIf sender Is txtAl Then
            If Not validaCampos_(1) Then Exit Sub
            ' Grouping condition in SQL form, e.g. dbENC77.cve340 in ('A','B'), followed by
            ' tipoPago and total to complete the WHERE clause.
            Dim str_where As String = cadenaAyuda("", "", "(", ")", 1)

            ' Entering txtAl checks that the key already in txtDel belongs to a worker matching
            ' the current concept, payment and total filters; an empty txtDel sends focus back
            ' with a warning.
            If txtDel.Text = "" Then
                txtDel.Focus()
                MessageBox.Show("Se necesita el campo Del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_ACT INNER JOIN dbENC77 ON dbTRABNOMI_ACT.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_ACT.CLAVE_PERIODO <> '' and dbTRABNOMI_ACT.CLAVE_TRABAJADOR = '" & txtDel.Text.Replace("'", "''") & "' and " & str_where & tipoPago & total & " GROUP BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR", gCONFIG.CONN_STRING_BOOK)
                ' No matching row means the typed key does not fit the filters, so it is cleared
                ' and focus returns to txtDel.
                If dt.Rows.Count = 0 Then
                    txtDel.Focus()
                    MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtDel.Text = ""
                End If
            End If

            sbpMensaje.Text = "<F4> Ayuda de Empleados"

        ElseIf sender Is btnAceptar Then

            If Not validaCampos_(1) Then Exit Sub
            Dim strTipoPago As String
            strTipoPago = cadenaAyuda("", "", "(", ")", 1)

            ' Reaching btnAceptar repeats the same check for txtAl, after validaTrab confirms the
            ' range order.
            If txtAl.Text = "" Then
                txtAl.Focus()
                MessageBox.Show("Se necesita el campo Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                If validaTrab() Then
                    dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_ACT INNER JOIN dbENC77 ON dbTRABNOMI_ACT.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_ACT.CLAVE_PERIODO <> '' and dbTRABNOMI_ACT.CLAVE_TRABAJADOR = '" & txtAl.Text.Replace("'", "''") & "' and " & strTipoPago & tipoPago & total & " GROUP BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR", gCONFIG.CONN_STRING_BOOK)
                    If dt.Rows.Count = 0 Then
                        txtAl.Focus()
                        MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtAl.Text = ""
                    End If
                End If
            End If

            sbpMensaje.Text = ""
        End If

    End Sub

    Private Sub txtDel_Al_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDel.KeyDown, txtAl.KeyDown

        If e.KeyCode = Keys.F4 Then
            If sender Is txtDel Then
                Ayuda(0)
            Else
                Ayuda(1)
            End If
        End If
    End Sub

    Private Sub txtDel_Al_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDel.DoubleClick, txtAl.DoubleClick

        If sender Is txtDel Then
            Ayuda(0)
        Else
            Ayuda(1)
        End If


    End Sub

    'Valida los campos 
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean

        ' opcion only chooses the message: 0 for running the report, any other value for the
        ' employee help; both fail when no concept is checked.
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

    ''' <summary>
    ''' clave, descripcion and tabla are placed in the SELECT as given, so they must be column and
    ''' table names; the result is aliased to Clave and Descripcion, which the list binds as value
    ''' and display members.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)

        dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)

        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"

    End Function

    ''' <summary>
    ''' Builds campo in charini 'v1','v2',... charfin followed by " And "; the trailing comma is cut
    ''' with Mid before charfin is added. Callers run validaCampos_ first, so at least one value is
    ''' present.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String

        Dim DT_checkconcepto As CheckedListBox.CheckedItemCollection
        Dim i As Integer
        Dim concat As String

        concat = campo & " in " & charini

        DT_checkconcepto = lstconceptos.CheckedItems
        For i = 0 To DT_checkconcepto.Count - 1
            ' The value of a checked item is read by selecting it and then reading SelectedValue,
            ' which leaves the last checked item selected in the list.
            lstconceptos.SelectedItem = DT_checkconcepto.Item(i)
            concat = concat & "'" & lstconceptos.SelectedValue.ToString.Trim & "',"
        Next

        concat = Mid(concat, 1, Len(concat) - 1)
        concat = concat & charfin & " And "

        Return concat

    End Function

    ''' <summary>
    ''' opcion 0 fills txtDel and then focuses txtAl; any other value fills txtAl and focuses
    ''' btnAceptar.
    ''' </summary>
    Public Function Ayuda(ByVal opcion As Integer)
        If Not validaCampos_(1) Then
            Exit Function
        End If
        Dim str_where As String = cadenaAyuda("", "", "(", ")", 1)

        ' This list also excludes rows whose estatus is 'C'; the current text of the target box is
        ' passed to the help routine along with the result.
        dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_ACT INNER JOIN dbENC77 ON dbTRABNOMI_ACT.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_ACT.CLAVE_PERIODO <> '' and dbTRABNOMI_ACT.estatus <> 'C' and " & str_where & tipoPago & total & " GROUP BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR", gCONFIG.CONN_STRING_BOOK)

        If dt.Rows.Count = 0 Then
            MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        If opcion = 0 Then
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dt, txtDel.Text, "Ayuda de Empleados", _
                                                       "CLAVE_TRABAJADOR", "Clave Empleado", _
                                                       "txt91", "Apellido Paterno", _
                                                       "txt92", "Apellido Materno", "", "")
            ' A returned row's key is trimmed before it is written back, and moving focus on fires
            ' the GotFocus check of the next control.
            If Not row Is Nothing Then
                txtDel.Text = row("CLAVE_TRABAJADOR").TRIM()
                txtAl.Focus()
            End If
        Else
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dt, txtAl.Text, "Ayuda de Empleados", _
                                                       "CLAVE_TRABAJADOR", "Clave Empleado", _
                                                       "txt91", "Apellido Paterno", _
                                                       "txt92", "Apellido Materno", "", "")
            If Not row Is Nothing Then
                txtAl.Text = row("CLAVE_TRABAJADOR").TRIM()
                btnAceptar.Focus()
            End If
        End If

    End Function

    Public Function validaTrab() As Boolean
        ' Compares the keys as strings, so with Del 9 and Al 10 the check fails because '9' sorts
        ' after '1'; equal keys pass.
        If txtDel.Text > txtAl.Text Then
            MessageBox.Show("El campo Del trabajador no puede ser mayor que Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAl.Text = "" : txtAl.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' char1 and char2 wrap the column name and char3 and char4 enclose the value list; opcion 1
    ''' uses the dbENC77 column for SQL, and any other value uses the stored procedure field for the
    ''' Crystal formula.
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim concat As String
        Dim field As String
        Dim fieldBD As String

        'verifica las opciones dependiendo del combo
        If cmbAgrupacion.SelectedIndex = 0 Then
            field = "dbENC77.cve340"
            fieldBD = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_EMPRESA"
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            field = "dbENC77.cve111"
            fieldBD = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_SUCURSAL"
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            field = "dbENC77.cve109"
            fieldBD = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_DEPTO"
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            field = "dbENC77.cve342"
            fieldBD = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_COSTO"
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            field = "dbENC77.cve110"
            fieldBD = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_PUESTO"
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            field = "dbENC77.cve329"
            fieldBD = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_FACTOR"
        End If

        If opcion = 1 Then
            concat = armaCadenaSQL(char1 & field & char2, char3, char4)
        Else
            concat = armaCadenaSQL(char1 & fieldBD & char2, char3, char4)
        End If

        'elimina el último AND
        concat = Mid(concat, 1, Len(concat) - 5)
        ' Cutting 5 characters removes " And " exactly, e.g. dbENC77.cve110 in ('P1') And  becomes
        ' dbENC77.cve110 in ('P1').
        Return concat
    End Function


End Class
