' Runs a Windows form that filters workers by a chosen grouping (a checked list of keys), a
' payment concept and a zero or non-zero total, then prints payroll receipts through a Crystal
' Reports viewer for a worker-key range. Changing the grouping combo reloads the checked list
' through infoLstconceptos. The combo and radio handlers keep the SQL fragments tipoPago and total
' in step with the screen. cadenaAyuda and armaCadenaSQL turn the checked keys into either an SQL
' IN clause for the lookup queries or a report formula list for btnAceptar_Click. F4 or
' double-click on the range boxes opens the worker lookup, and focus changes re-check the typed
' keys against the same filters.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Public Class NR850013
    Inherits System.Windows.Forms.Form

    Dim da As DataHelper
    ''' <summary>
    ''' Shared by every query in the form, so each lookup or list reload replaces the previous
    ''' table; the checked list is bound to whichever table infoLstconceptos loaded last.
    ''' </summary>
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Tracks whether the next btnSeleccionar click should check or uncheck all items; a grouping
    ''' change resets it to False.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    ''' <summary>
    ''' SQL fragment appended to the worker lookup and validation queries; it starts with AND
    ''' because it always follows another condition.
    ''' </summary>
    Dim tipoPago As String
    ''' <summary>
    ''' SQL fragment for the total filter, set from the radio buttons; the report formula below uses
    ''' its own total &lt;&gt; 0 test instead.
    ''' </summary>
    Dim total As String

    ''' <summary>
    ''' Builds the record selection formula from the checked keys, payment type and key range, picks
    ''' the paper by name on the report printer, and shows the report modally; both validations must
    ''' pass before anything is built.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If validaCampos_(0) Then
                If validaTrab() Then
                    ' Both buttons stay disabled until the Finally block, so the report cannot be
                    ' launched twice while it is open.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    Cursor.Current = Cursors.WaitCursor

                    Dim rep As New NR850013_R
                    Dim Formulas As String

                    ' Formula parts are joined with AND, and each part ends in AND so the
                    ' key-range test can close the expression.
                    Formulas += "{sp_rpt_ReciboEncabezadoMatriz_;1.total} <> 0 AND "

                    Dim frm As New CR_VISOR

                    ' The viewer form receives the report for logon before its formula and
                    ' parameter are set.
                    frm.ReporteLogon(rep)

                    ' Mode 2 uses report field names in braces and a square-bracket list, e.g.
                    ' with grouping 0 and checked keys A and B:
                    ' {sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_EMPRESA} in ['A','B'] And.
                    Formulas += cadenaAyuda("{", "}", "[", "]", 2) + " And "
                    ' Index 0 adds a TOTA test and index 1 a CHEQ test; any other index adds no
                    ' concept condition to the formula.
                    If cmbTipoPago.SelectedIndex = 0 Then
                        Formulas += "{sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_CONCEPTO} = 'TOTA' AND "
                    ElseIf cmbTipoPago.SelectedIndex = 1 Then
                        Formulas += "{sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_CONCEPTO} = 'CHEQ' AND "
                    End If
                    ' Quotes in the typed keys are doubled so they stay inside the formula's
                    ' single-quoted literals; the range is inclusive at both ends.
                    rep.RecordSelectionFormula = Formulas + "{sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_TRABAJADOR} >= '" + txtDel.Text.Replace("'", "''") + "' and {sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_TRABAJADOR} <= '" + txtAl.Text.Replace("'", "''") + "'"

                    ' The grouping parameter is only set when rbRecibos is checked.
                    If rbRecibos.Checked = True Then
                        rep.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                    End If

                    rep.PrintOptions.PrinterName = "\\203.0.113.10\Lexmark Forms Printer 2491"

                    Dim pd As New System.Drawing.Printing.PrintDocument
                    pd.PrinterSettings.PrinterName = "\\203.0.113.10\Lexmark Forms Printer 2491"

                    Dim i As Integer

                    Dim fieldInfo As System.Reflection.FieldInfo
                    Dim intPaperSize As Integer

                    ' Searches the printer's paper sizes for one with a given name; if none
                    ' matches, the report keeps its own paper size.
                    For i = 0 To pd.PrinterSettings.PaperSizes.Count - 1
                        If pd.PrinterSettings.PaperSizes(i).PaperName = "recibo_Brisavan_rm" Then
                            ' Reads the private kind field by reflection to get the raw integer
                            ' the driver reports, then casts it to the Crystal Reports paper size;
                            ' the GoTo leaves the loop at the first match.
                            fieldInfo = pd.PrinterSettings.PaperSizes(i).GetType().GetField("kind", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
                            intPaperSize = CInt(fieldInfo.GetValue(pd.PrinterSettings.PaperSizes(i)))
                            rep.PrintOptions.PaperSize = CType(intPaperSize, CrystalDecisions.Shared.PaperSize)
                            GoTo salir
                        End If
                    Next

salir:
                    ' Reached either after a paper match or when the loop ends; the viewer and
                    ' report are disposed once the modal dialog closes.
                    frm.crvVisor.ReportSource = rep
                    frm.ShowDialog()
                    frm.Dispose()
                    rep.Close()
                    rep.Dispose()
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Runs after success, a failed validation or an exception, so the cursor and both
            ' buttons are always restored.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first grouping and payment option and loads the list for grouping 0, giving
    ''' tipoPago and total the same starting values the handlers would give.
    ''' </summary>
    Private Sub NR850010_A_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0

        tipoPago = " AND UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'TOTA' "
        total = " AND (dbTRABNOMI_ACT.total) <> 0 "

        infoLstconceptos("cve153", "txt204", "dbENC102")

    End Sub
    ''' <summary>
    ''' Turns Enter into Tab so data entry moves to the next control; a form-level KeyDown only sees
    ''' keys when the form's KeyPreview is on.
    ''' </summary>
    Private Sub NR850010_A_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If

    End Sub
    ''' <summary>
    ''' Switches the total filter between non-zero and zero totals for the lookup queries.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbRecibos0.CheckedChanged, rbRecibos.CheckedChanged

        If sender Is rbRecibos Then
            total = " AND (dbTRABNOMI_ACT.total) <> 0 "
        ElseIf sender Is rbRecibos0 Then
            total = " AND (dbTRABNOMI_ACT.total) = 0 "
        End If
        ' Clears both range boxes because keys checked under the old filter may not match the new
        ' one.
        txtDel.Text = ""
        txtAl.Text = ""

    End Sub
    ''' <summary>
    ''' Grouping changes reload the checked list from the table for that grouping; payment-type
    ''' changes rebuild tipoPago, and index 2 accepts either TOTA or CHEQ.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged, cmbTipoPago.SelectedIndexChanged

        If sender Is cmbAgrupacion Then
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
            ' A reloaded list starts with nothing checked, so the toggle is reset to make the next
            ' click check everything.
            lSeleccionado = False
            btnSeleccionar.Text = "Selecionar Todas las Opciones"

        ElseIf sender Is cmbTipoPago Then
            If cmbTipoPago.SelectedIndex = 0 Then
                tipoPago = " AND UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'TOTA'"
            ElseIf cmbTipoPago.SelectedIndex = 1 Then
                tipoPago = " AND UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'CHEQ'"
            ElseIf cmbTipoPago.SelectedIndex = 2 Then
                tipoPago = "AND (UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'TOTA' OR UPPER (dbTRABNOMI_ACT.CLAVE_CONCEPTO) = 'CHEQ')"
            End If
        End If
        ' Runs for either combo, since both change which workers the range boxes may hold.
        txtDel.Text = ""
        txtAl.Text = ""
    End Sub

    ''' <summary>
    ''' Flips the toggle and applies it to every item, so one click checks all and the next unchecks
    ''' all.
    ''' </summary>
    Private Sub btnSeleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        lSeleccionado = Not (lSeleccionado)
        'Cambiar el estado de la propiedad Checked de todos los ítemes de la lista
        For i As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
    End Sub

    ''' <summary>
    ''' Shows a hint in the status panel for the focused control; focus on txtAl or btnAceptar also
    ''' validates the key typed in the previous box.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.GotFocus _
             , btnAceptar.GotFocus, cmbTipoPago.GotFocus, txtAl.GotFocus, txtDel.GotFocus, cmbAgrupacion.GotFocus, lstconceptos.GotFocus

        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        Else
            If sender Is lstconceptos Then
                sbpMensaje.Text = "Seleccione una o varias Opciones"
            Else
                If sender Is btnSeleccionar Then
                    sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
                Else
                    If sender Is cmbTipoPago Then
                        sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"

                    Else
                        If sender Is txtDel Then
                            ' The txtDel hint is shown only when at least one grouping key is
                            ' checked; otherwise validaCampos_ warns and moves focus.
                            If validaCampos_(1) Then
                                sbpMensaje.Text = "<F4> Ayuda de Empleados"
                            End If
                        Else
                            ' On entering txtAl, the txtDel key must exist in the filtered set:
                            ' the query joins workers to dbENC77, limits to the checked grouping
                            ' keys, tipoPago and total, and must return a row.
                            If sender Is txtAl Then
                                If Not validaCampos_(1) Then Exit Sub
                                Dim lugar, char1, char2, char3 As String

                                lugar = cadenaAyuda("", "", "(", ")", 1)
                                char1 = "select dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_ACT INNER JOIN dbENC77 ON dbTRABNOMI_ACT.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_ACT.CLAVE_PERIODO <> '' and dbTRABNOMI_ACT.CLAVE_TRABAJADOR = '"
                                char2 = txtDel.Text.Replace("'", "''") + "' and "
                                char3 = " GROUP BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR"

                                If txtDel.Text = "" Then
                                    txtDel.Focus()
                                    MessageBox.Show("Se necesita el campo Del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else

                                    ' No row means the key fails the current filters, so txtDel is
                                    ' cleared and refocused with a warning.
                                    dt = SqlHelper.ExecuteDatatable(char1 + char2 + lugar + tipoPago + total + char3, gCONFIG.CONN_STRING_BOOK) 'validar si existe en base de datos, de 
                                    'lo contrario mandar aviso

                                    If dt.Rows.Count = 0 Then
                                        txtDel.Focus()
                                        MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        txtDel.Text = ""
                                    End If
                                End If
                                sbpMensaje.Text = "<F4> Ayuda de Empleados"
                            Else
                                If sender Is btnAceptar Then
                                    ' Same check for the txtAl key on reaching the accept button,
                                    ' run only after validaTrab confirms Del is not after Al.
                                    If Not validaCampos_(1) Then Exit Sub
                                    Dim lugar, char1, char2, char3 As String

                                    lugar = cadenaAyuda("", "", "(", ")", 1)
                                    char1 = "select dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_ACT INNER JOIN dbENC77 ON dbTRABNOMI_ACT.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_ACT.CLAVE_PERIODO <> '' and dbTRABNOMI_ACT.CLAVE_TRABAJADOR = '"
                                    char2 = txtAl.Text.Replace("'", "''") + "' and "
                                    char3 = " GROUP BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR"

                                    If txtAl.Text = "" Then
                                        txtAl.Focus()
                                        MessageBox.Show("Se necesita el campo Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Else
                                        If validaTrab() Then
                                            dt = SqlHelper.ExecuteDatatable(char1 + char2 + lugar + tipoPago + total + char3, gCONFIG.CONN_STRING_BOOK) 'validar si existe en base de datos, de 
                                            'lo contrario mandar aviso

                                            If dt.Rows.Count = 0 Then
                                                txtAl.Focus()
                                                MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                txtAl.Text = ""
                                            End If

                                        End If

                                    End If

                                    ' The accept button has no hint, so the status panel is
                                    ' cleared.
                                    sbpMensaje.Text = ""

                                End If
                            End If
                        End If

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' F4 opens the lookup; txtDel uses mode 0 and txtAl mode 1, which decides which box is filled.
    ''' </summary>
    Private Sub txtDel_Al_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAl.KeyDown, txtDel.KeyDown
        If e.KeyCode = Keys.F4 Then
            If sender Is txtDel Then
                Ayuda(0)
            Else
                Ayuda(1)
            End If
        End If
    End Sub

    Private Sub txtDel_Al_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAl.DoubleClick, txtDel.DoubleClick

        If sender Is txtDel Then
            Ayuda(0)
        Else
            Ayuda(1)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when no grouping key is checked, moving focus to btnSeleccionar; mode 0 shows
    ''' the report message and any other mode the lookup message.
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

    ''' <summary>
    ''' Loads the checked list from the given table, showing the description column and using the
    ''' key column as each item's value.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        'codigo para llenar la lista de de conceptos
        dt = SqlHelper.ExecuteDatatable("select " + clave + " as Clave, " + descripcion + " as Descripcion from " + tabla, gCONFIG.CONN_STRING_BOOK)

        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"
    End Function

    ''' <summary>
    ''' Builds "campo in (" plus each checked key quoted and comma-separated, then drops the last
    ''' comma and closes the list; e.g. keys A and B give campo in ('A','B') And . Callers check
    ''' validaCampos_ first, since with no keys the trim would remove the opening bracket.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim sqlCadena As String = campo + " in " + charini
        Dim lstCol As CheckedListBox.CheckedItemCollection = lstconceptos.CheckedItems

        For i As Integer = 0 To lstCol.Count - 1
            ' Seleccionar un elemento de la lista
            lstconceptos.SelectedItem = lstCol(i)
            ' Reading SelectedValue needs the item to be selected, so each checked item is
            ' selected in turn; the last checked item stays selected.
            sqlCadena += "'" + lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''") + "',"
        Next

        sqlCadena = Microsoft.VisualBasic.Mid(sqlCadena, 1, Len(sqlCadena) - 1) + charfin + " And "
        Return sqlCadena
    End Function

    ''' <summary>
    ''' Lists workers that fit the grouping keys, tipoPago and total, and have a status other than
    ''' C, then fills the box for the mode from the row picked in the lookup.
    ''' </summary>
    Public Function Ayuda(ByVal opcion As Integer)
        If Not validaCampos_(1) Then Exit Function
        Dim lugar As String
        lugar = cadenaAyuda("", "", "(", ")", 1)

        ' Unlike the focus checks, this query also excludes rows with status C, so the lookup can
        ' offer fewer workers than the checks accept.
        Dim char1 = "select dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91, dbENC77.txt92 from dbTRABNOMI_ACT INNER JOIN dbENC77 ON dbTRABNOMI_ACT.CLAVE_TRABAJADOR = dbENC77.cve107 where dbTRABNOMI_ACT.CLAVE_PERIODO <> '' and dbTRABNOMI_ACT.estatus <> 'C' and "
        Dim char2 As String = " GROUP BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR, dbENC77.txt91,dbENC77.txt92 ORDER BY dbTRABNOMI_ACT.CLAVE_TRABAJADOR"

        dt = SqlHelper.ExecuteDatatable(char1 + lugar + tipoPago + total + char2, gCONFIG.CONN_STRING_BOOK) 'validar si existe en base de datos, de 
        'lo contrario mandar aviso
        If dt.Rows.Count = 0 Then
            MessageBox.Show("Las opciones seleccionadas no presentan algún trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        Else
            ' A Nothing row means no pick was made and the box is left unchanged; after a pick,
            ' focus moves on, which runs the GotFocus check for the next control.
            If opcion = 0 Then
                row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dt, txtDel.Text, "Ayuda de Empleados", "CLAVE_TRABAJADOR", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                If Not (row Is Nothing) Then
                    txtDel.Text = row.Item("CLAVE_TRABAJADOR").TRIM
                    txtAl.Focus()
                End If
            Else
                row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dt, txtAl.Text, "Ayuda de Empleados", "CLAVE_TRABAJADOR", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                If Not (row Is Nothing) Then
                    txtAl.Text = row.Item("CLAVE_TRABAJADOR").TRIM
                    btnAceptar.Focus()
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Compares the two keys as text, not as numbers, so equal-width keys order by digits, e.g.
    ''' '0005' is not greater than '0010'; an empty Al box counts as smaller than any non-empty Del
    ''' key.
    ''' </summary>
    Public Function validaTrab() As Boolean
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
    ''' Chooses the column for the current grouping, using a dbENC77 column for SQL in mode 1 and a
    ''' report field for the formula in any other mode, and returns the IN list without its trailing
    ''' " And ".
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim lugar, vTipo, vValor As String

        If cmbAgrupacion.SelectedIndex = 0 Then
            vTipo = "dbENC77.cve340"
            vValor = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_EMPRESA"

        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            vTipo = "dbENC77.cve111"
            vValor = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_SUCURSAL"

        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            vTipo = "dbENC77.cve109"
            vValor = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_DEPTO"

        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            vTipo = "dbENC77.cve342"
            vValor = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_COSTO"

        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            vTipo = "dbENC77.cve110"
            vValor = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_PUESTO"

        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            vTipo = "dbENC77.cve329"
            vValor = "sp_rpt_ReciboEncabezadoMatriz_;1.CLAVE_FACTOR"

        End If

        ' char1 and char2 wrap the column name, e.g. { and } for a formula field, and char3 and
        ' char4 set the list brackets.
        If opcion = 1 Then
            lugar = armaCadenaSQL(char1 + vTipo + char2, char3, char4)

        Else
            lugar = armaCadenaSQL(char1 + vValor + char2, char3, char4)

        End If
        ' Removes the five characters of " And " added by armaCadenaSQL, so each caller adds its
        ' own joiner.
        lugar = Microsoft.VisualBasic.Mid(lugar, 1, Len(lugar) - 5)

        Return lugar

    End Function

End Class
