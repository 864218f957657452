' Lets the user pick a past payroll period and prefilter selections, then shows a Crystal report
' of that period's payroll in a modal viewer. Load creates and configures the embedded prefilter
' control, so every other handler depends on Load having run first. Period lookup (F4 or
' double-click) and period validation both call cadena to rebuild the shared Sql field, append
' their own tail and run it against dbTRABAJAD_HIST. Accept runs both validations, then builds the
' record selection formula from the prefilter plus a status term and passes the period as a report
' parameter.
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA
Imports CrystalDecisions.CrystalReports.Engine

Public Class NR8B0010
    Inherits System.Windows.Forms.Form
    Dim da As DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' Shared query buffer: cadena overwrites it and its callers then append their own clauses
    ''' before executing.
    ''' </summary>
    Dim Sql As String
    ''' <summary>
    ''' Created in Load; the handlers assume it already exists.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Cadena As String = ""
        Try
            If mPREFILTRO.validaListas() Then
                If validaInfo() Then


                    ' Both buttons stay disabled while the report is built and shown; the Finally
                    ' block re-enables them on every path.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor
                    Dim rpt As PreNominaHist
                    Dim frm As CR_VISOR
                    rpt = New PreNominaHist
                    frm = New CR_VISOR
                    frm.ReporteLogon(DirectCast(rpt, CrystalDecisions.CrystalReports.Engine.ReportDocument))
                    Cadena = mPREFILTRO.Filtro
                    ' Index 0 adds estatus = '' and index 1 adds estatus = 'C'; any other index
                    ' adds no status term, leaving only the prefilter formula.
                    If cmbtipo.SelectedIndex = 0 Then
                        Cadena = Cadena & " AND {sp_RPT_NominaPeriodosAnteriores_;1.estatus} = ''"
                    ElseIf cmbtipo.SelectedIndex = 1 Then
                        Cadena = Cadena & " AND {sp_RPT_NominaPeriodosAnteriores_;1.estatus} = 'C'"

                    End If
                    rpt.RecordSelectionFormula = Cadena

                    ' The period is also checked against the history table in validaInfo before it
                    ' reaches here.
                    rpt.SetParameterValue("@PERIODO", txtPeriodo.Text.Trim)


                    frm.crvVisor.ReportSource = rpt
                    ' ShowDialog blocks until the viewer is closed, so the report is closed and
                    ' disposed only after the user is done with it.
                    frm.ShowDialog()
                    frm.Dispose()
                    rpt.Close()
                    rpt.Dispose()

                Else
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' The method name is prefixed to the message to show where the error came from.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally

            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR8B0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbOpciones As New System.Windows.Forms.ComboBox
        ' Makes the blank-status option the default choice.
        cmbtipo.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2()
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()


        ' Field references use Crystal formula syntax against the stored procedure's result; cost
        ' centre gets an empty field name.
        mPREFILTRO.campoCia = "{sp_RPT_NominaPeriodosAnteriores_;1.CLAVE_EMPRESA}"
        mPREFILTRO.campoSuc = "{sp_RPT_NominaPeriodosAnteriores_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_NominaPeriodosAnteriores_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = ""
        mPREFILTRO.campoPuesto = "{sp_RPT_NominaPeriodosAnteriores_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_NominaPeriodosAnteriores_;1.CLAVE_FACTOR}"

        cmbOpciones.Items.Add("Departamento")
        cmbOpciones.Items.Add("Centro Costo")
        cmbOpciones.Items.Add("Puesto")
        cmbOpciones.Items.Add("Tipo Trabajador")
        cmbOpciones.Items.Add("Sucursal")
        cmbOpciones.Items.Add("General")

        ' The order of these items is the order in which the grouping options are offered.
        mPREFILTRO.cmbOpciones = cmbOpciones
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False

        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()

    End Sub

    Private Sub NR8B0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control as Tab would.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub TXTPERIODO_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXTPERIODO.KeyDown
        If e.KeyCode = Keys.F4 Then
            Ayuda()
        End If
    End Sub

    Private Sub TXTPERIODO_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTPERIODO.DoubleClick
        Ayuda()
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, _
 txtPeriodo.GotFocus, btnAceptar.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"

        ElseIf sender Is TXTPERIODO Then
            ' VB names are case-insensitive, so TXTPERIODO is the same control as txtPeriodo.
            sbpMensaje.Text = "<F4> Ayuda de Períodos"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub txtPeriodo_KeyPress(ByVal sender As Object, _
     ByVal e As System.Windows.Forms.KeyPressEventArgs) _
 Handles txtPeriodo.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' SoloNumeros returns 0 to reject a key; marking the event handled discards the character.
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String) As Short
        ' Backspace (8) is always let through so the user can still delete.
        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If
        ' InStr gives 0 when the character is not a digit: "a" yields 0 and is rejected, while "5"
        ' yields 5 and is kept.
        If InStr("1234567890", Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If
    End Function

    Public Function Ayuda()
        If mPREFILTRO.validaListas() Then
            cadena()
            ' Grouping returns each period only once in the help list.
            Sql = Sql + " GROUP BY CLAVE_PERIODO ORDER By CLAVE_PERIODO"

            dt = DataAccess.SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)
            ' No rows means the selected company and branches have no stored periods.
            If dt.Rows.Count = 0 Then
                MessageBox.Show("El periodo no esta disponible para consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else
                ' Opens the period lookup seeded with the current text; a returned row fills the
                ' box and moves focus to Accept.
                row = Funciones.ayudaF4x_(dt, txtPeriodo.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")

                If Not row Is Nothing Then
                    txtPeriodo.Text = row("CLAVE_PERIODO").TRIM
                    btnAceptar.Focus()
                End If
            End If
        End If
    End Function

    Public Function cadena()
        Sql = "select CLAVE_PERIODO from dbTRABAJAD_HIST where CLAVE_COMPANIA = '" + mPREFILTRO.chklCompanias.SelectedValue.TRIM + "'"

        ' A branch condition is added only when some branches are unchecked; with all checked,
        ' every branch of the company qualifies.
        If mPREFILTRO.chklSucursales.CheckedItems.Count <> mPREFILTRO.chklSucursales.Items.Count Then
            Sql = Sql + " And " & mPREFILTRO.armaCadenaSQL(mPREFILTRO.chklSucursales, "CLAVE_SUCURSAL", "(", ")")
            ' Drops the last five characters of the combined string, so the result depends on the
            ' exact tail armaCadenaSQL produces.
            Sql = Mid(Sql, 1, Len(Sql) - 5)
        End If

    End Function

    Public Function validaInfo() As Boolean
        If txtPeriodo.Text = "" Then
            txtPeriodo.Focus()
            MessageBox.Show("Se necesita capturar el Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False
        End If
        cadena()
        ' Single quotes are doubled so the period stays one literal, e.g. A'1 becomes 'A''1'.
        Sql = Sql + " and CLAVE_PERIODO='" + txtPeriodo.Text.Replace("'", "''") + "' GROUP BY CLAVE_PERIODO"
        dt = DataAccess.SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)
        ' An unknown period clears the box and blocks the report.
        If dt.Rows.Count = 0 Then
            txtPeriodo.Focus()
            MessageBox.Show("El Periodo no esta disponible para consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPeriodo.Text = ""
            Return False
        Else

            sbpMensaje.Text = ""
            Return True

        End If
    End Function
End Class
