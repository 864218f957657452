' Prints a personnel-movements report for a range of worker keys. Load caches the full worker
' list. F4 or double-click on either key box opens a lookup filtered by the status combo. Accept
' validates the range and the movement checkboxes, passes them as report parameters, and shows the
' report in a modal viewer. The status combo's three positions drive both the lookup query and the
' @status parameter, so their order must match in both places.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Funciones


Public Class NRMP0010
    'Declaraciones de VARIABLES

    Dim da As DataHelper
    ''' <summary>
    ''' dtV is refilled on every active or inactive lookup, while dtT is filled once at load and
    ''' serves only the "Ambos" lookup.
    ''' </summary>
    Dim dtV, dtT, dtNV As DataTable
    Dim row As DataRow

    Private Sub NRMP0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The worker list is read only once here, so workers added while the form is open do not
        ' show in the "Ambos" lookup until it is reopened.
        dtT = CLS_TRABAJADOR.GetTrabajadoresTodos
    End Sub
    'Procedimiento para manipular el aceptar el reporte

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            'Valida La Clave del Trabajador
            If ValidaEmpleado() Then
                'Valida los campos vacios
                If ValidaCamposVacios() Then
                    ' The buttons and cursor are changed only after both validations pass, and the
                    ' Finally block restores them on every exit path.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor

                    Dim oReporte As New MOVIMIENTOS_DE_PERSONAL
                    Dim oVisor As New CR_VISOR
                    'llamada al reporte

                    oVisor.ReporteLogon(oReporte)

                    ' The trimmed keys bound the report's worker range, and ValidaEmpleado has
                    ' already checked that the first is not greater than the second.
                    oReporte.SetParameterValue("@CLAVE_TRABAJADOR", txtTrabajador.Text.Trim)
                    oReporte.SetParameterValue("@CLAVE_TRABAJADOR2", txttrabajador2.Text.Trim)

                    ' Combo positions map 0 to "si", 1 to "no" and 2 to an empty string, the same
                    ' order the lookup uses for active, inactive and both.
                    If cmbStatus.SelectedIndex = 0 Then
                        oReporte.SetParameterValue("@status", "si")
                    ElseIf cmbStatus.SelectedIndex = 1 Then
                        oReporte.SetParameterValue("@status", "no")
                    ElseIf cmbStatus.SelectedIndex = 2 Then
                        oReporte.SetParameterValue("@status", "")
                    End If

                    ' Without Todas each movement gets "si" or "no" from its own box, and
                    ' ValidaCamposVacios has ensured at least one is "si".
                    If Not chkTodas.Checked Then
                        If chkAltas.Checked = True Then
                            oReporte.SetParameterValue("@altas", "si")
                        Else
                            oReporte.SetParameterValue("@altas", "no")
                        End If
                        If chkBajas.Checked = True Then
                            oReporte.SetParameterValue("@bajas", "si")
                        Else
                            oReporte.SetParameterValue("@bajas", "no")
                        End If
                        If chkModificaciones.Checked = True Then
                            oReporte.SetParameterValue("@modificaciones", "si")
                        Else
                            oReporte.SetParameterValue("@modificaciones", "no")
                        End If
                        If chkVacaciones.Checked = True Then
                            oReporte.SetParameterValue("@vacaciones", "si")
                        Else
                            oReporte.SetParameterValue("@vacaciones", "no")
                        End If
                    Else
                        ' With Todas checked all four movements are sent as "si" without reading
                        ' the boxes, although the CheckedChanged handler has also checked them.
                        oReporte.SetParameterValue("@altas", "si")
                        oReporte.SetParameterValue("@bajas", "si")
                        oReporte.SetParameterValue("@modificaciones", "si")
                        oReporte.SetParameterValue("@vacaciones", "si")
                    End If

                    oVisor.crvVisor.ReportSource = oReporte
                    ' ShowDialog blocks until the viewer closes, so the viewer and the report are
                    ' released only after the user is done with them.
                    oVisor.ShowDialog()
                    oVisor.Dispose()
                    oReporte.Close()
                    oReporte.Dispose()

                End If
            End If

        Catch ex As Exception
            ' Errors from validation, such as CInt on a non-numeric first key, also land here
            ' because both validations run inside this Try.
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try

    End Sub
    'Procedimiento para cambiar el enter por tab

    Private Sub NRMP0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter is turned into Tab so the user can move through the fields by pressing Enter.
            SendKeys.Send("{TAB}")
        End If
    End Sub
    'Procedimiento que invoca a la ayuda del empleado 1

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' The argument 1 makes the lookup write its choice into the first key box, and 2 into
            ' the second.
            ayudaTrabajadoresByNombre_(1)
        End If

    End Sub
    'Procedimiento que invoca a la ayuda del empleado 1

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        ayudaTrabajadoresByNombre_(1)
    End Sub
    'Procedimiento que invoca a la ayuda del empleado 2

    Private Sub txttrabajador2_DoubleClick1(ByVal sender As Object, ByVal e As System.EventArgs) Handles txttrabajador2.DoubleClick
        ayudaTrabajadoresByNombre_(2)
    End Sub
    'Procedimiento que invoca a la ayuda del empleado 2

    Private Sub txttrabajador2_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txttrabajador2.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTrabajadoresByNombre_(2)
        End If
    End Sub
    Function ValidaEmpleado() As Boolean
        Dim sqlStatus As String = " AND (UPPER(cve343) = 'Si' or UPPER(cve343) = 'No')"
        ' Single quotes in the key are doubled so they stay inside the SQL literal; the query
        ' filters dbenc77 by key cve107 plus the cve343 condition.
        Dim dtTrabajador As DataTable = DataAccess.SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" + txtTrabajador.Text.Trim.Replace("'", "''") + "'" + sqlStatus, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)

        ' An empty result means the key does not match, so focus returns to the first box before
        ' the warning.
        If dtTrabajador.Rows.Count = 0 Then
            txtTrabajador.Focus()
            MessageBox.Show("La Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            ' The final key must be numeric before CInt can compare it in the next check.
            If Not IsNumeric(txttrabajador2.Text) Then
                MessageBox.Show("Seleccione la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' Keys are compared as integers, so 120 against 95 is rejected, whereas a text
            ' comparison would put "120" before "95".
            If CInt(txtTrabajador.Text) > CInt(txttrabajador2.Text) Then
                MessageBox.Show("La Clave del Trabajador Inicial no puede ser mayor a la Clave del Trabajador Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If
        Return True
    End Function
    Function ValidaCamposVacios() As Boolean
        ' Both boxes are checked on their raw text, and this runs only after ValidaEmpleado has
        ' passed.
        If txtTrabajador.Text = "" Or txttrabajador2.Text = "" Then
            MessageBox.Show("Seleccione la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' With Todas checked the four boxes are already all checked, so the at-least-one rule
        ' applies only when it is clear.
        If Not chkTodas.Checked Then
            If chkAltas.Checked = False And chkBajas.Checked = False And chkModificaciones.Checked = False And chkVacaciones.Checked = False Then

                MessageBox.Show("Seleccione Algun Movimiento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the key code to accept it or 0 to reject it; backspace (8) is always accepted.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        ' Digits pass through unchanged, and anything else starts as 0.
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        ' A period, code 46, is let through only when texto has none yet: with texto "12" it
        ' returns 46, with "1.2" it stays 0.
        Select Case Keyascii
            Case Asc(".")
                If InStr(texto, ".") = 0 Then SoloNumeros = Keyascii
        End Select
    End Function
    ''' <summary>
    ''' v selects the target box (1 first, 2 second); any other value queries but writes nothing.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_(ByVal v As Integer)
        Try
            Dim sql As String
            Const sqlNombre As String = "select dbENC77.cve107,dbENC77.txt91, dbENC77.txt92 from dbENC77"

            ' Positions 0 and 1 query dbENC77 fresh, keyed on cve107 and ordered by it, and pass
            ' the box's current text to ayudaF4x_.
            If cmbStatus.SelectedIndex = 0 Then 'Activos
                sql = sqlNombre & " where cve343 = 'si' ORDER BY dbENC77.cve107"
                dtV = SqlHelper.ExecuteDatatable(sql, gCONFIG.CONN_STRING_BOOK)
                If v = 1 Then
                    row = ayudaF4x_(dtV, Me.txtTrabajador.Text, "Ayuda de Empleados", "cve107", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                    ' A Nothing row leaves the box as it was; otherwise the trimmed cve107 of the
                    ' chosen row replaces its text.
                    If Not row Is Nothing Then Me.txtTrabajador.Text = Trim(row("cve107"))
                ElseIf v = 2 Then
                    row = ayudaF4x_(dtV, Me.txttrabajador2.Text, "Ayuda de Empleados", "cve107", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                    If Not row Is Nothing Then Me.txttrabajador2.Text = Trim(row("cve107"))
                End If
            ElseIf cmbStatus.SelectedIndex = 1 Then 'Inactivos
                sql = sqlNombre & " where cve343 = 'no' ORDER BY dbENC77.cve107"
                dtV = SqlHelper.ExecuteDatatable(sql, gCONFIG.CONN_STRING_BOOK)
                If v = 1 Then
                    row = ayudaF4x_(dtV, Me.txtTrabajador.Text, "Ayuda de Empleados", "cve107", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                    If Not row Is Nothing Then Me.txtTrabajador.Text = Trim(row("cve107"))
                ElseIf v = 2 Then
                    row = ayudaF4x_(dtV, Me.txttrabajador2.Text, "Ayuda de Empleados", "cve107", "Clave Empleado", "txt91", "Apellido Paterno", "txt92", "Apellido Materno", "", "")
                    If Not row Is Nothing Then Me.txttrabajador2.Text = Trim(row("cve107"))
                End If
            ElseIf cmbStatus.SelectedIndex = 2 Then 'Ambos
                ' The "Ambos" position reuses the cached dtT, which has different columns
                ' (nombre_completo, CLAVE_TRABAJADOR), and starts with an empty search text.
                row = ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
                If v = 1 Then
                    If Not row Is Nothing Then Me.txtTrabajador.Text = Trim(row("CLAVE_TRABAJADOR"))
                ElseIf v = 2 Then
                    If Not row Is Nothing Then Me.txttrabajador2.Text = Trim(row("CLAVE_TRABAJADOR"))
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Checking Todas checks and locks the four movement boxes so they match the all-"si"
    ''' parameters.
    ''' </summary>
    Private Sub chkTodas_CheckedChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTodas.CheckedChanged
        If chkTodas.Checked Then
            chkAltas.Checked = True
            chkBajas.Checked = True
            chkModificaciones.Checked = True
            chkVacaciones.Checked = True
            chkAltas.Enabled = False
            chkBajas.Enabled = False
            chkModificaciones.Enabled = False
            chkVacaciones.Enabled = False
        Else
            ' Unchecking Todas clears every box rather than restoring earlier choices, so the user
            ' must pick at least one again before Accept passes.
            chkAltas.Checked = False
            chkBajas.Checked = False
            chkModificaciones.Checked = False
            chkVacaciones.Checked = False
            chkAltas.Enabled = True
            chkBajas.Enabled = True
            chkModificaciones.Enabled = True
            chkVacaciones.Enabled = True
        End If
    End Sub

End Class
