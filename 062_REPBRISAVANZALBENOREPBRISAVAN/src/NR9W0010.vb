' Builds a fixed-width text report of per-employee earnings, deductions and net amounts, then
' opens the written file. The report covers one of three selections: the current period, a past
' period key, or a year plus a two-month bimester. btnAceptar_Click validates according to the
' checked radio button and then calls writeRpt_. writeRpt_ picks the CLS_CATALOGOS query by the
' same radio button, writes a header and one padded line per row to the path in txtPath, and
' formats each amount through rellenaNumero_. Handlers share form fields: fecha is set only by
' cmbBimestre_SelectedIndexChanged and read by writeRpt_, while dt and row are overwritten in turn
' by Ayuda, validaPeriodo and writeRpt_.
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.Funciones
Imports LORVAVEX.ESPIRIT.PROCNASA_CORE
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.Funciones.AYUDAF4
Imports System.Data.SqlClient
Imports System.Data
Imports System.IO
Public Class NR9W0010
    Inherits System.Windows.Forms.Form
    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' Shared result table. Ayuda and validaPeriodo fill it with period keys and writeRpt_ replaces
    ''' it with report rows, so its contents depend on the last caller.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Also serves as the loop variable of writeRpt_'s For Each and as the row picked in Ayuda's
    ''' lookup.
    ''' </summary>
    Dim row As DataRow
    ''' <summary>
    ''' Month-and-day suffix in the form "/MM/01", set by cmbBimestre_SelectedIndexChanged and
    ''' appended to a year in writeRpt_; it stays Nothing until a bimester index is selected.
    ''' </summary>
    Dim fecha As String

    ''' <summary>
    ''' The past-period mode needs a key that exists in the history table, the bimonthly mode needs
    ''' a four-character year, and the current mode goes straight to the report. An Exit Sub inside
    ''' Try still runs Finally, so the buttons and cursor are restored on every path.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            If rbAnteriores.Checked Then
                If Not validaPeriodo() Then
                    Exit Sub
                End If
            ElseIf rbBimestral.Checked Then
                If Not validaAno() Then
                    Exit Sub
                End If
            End If

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' Exceptions from opening the output file happen before writeRpt_'s own Try, so the
            ' Catch below reports them.
            writeRpt_()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9W0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setAnioBimestre()
    End Sub

    ''' <summary>
    ''' Turns Enter into a Tab keystroke so that Enter advances focus the way Tab does.
    ''' </summary>
    Private Sub NR9W0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtPeriodo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPeriodo.KeyDown
        If e.KeyCode = Keys.F4 Then
            Ayuda()
        End If
    End Sub

    Private Sub txtPeriodo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.DoubleClick
        Ayuda()
    End Sub

    ''' <summary>
    ''' A cancelled dialog does not keep the previous path; it resets txtPath to the fixed default
    ''' file at the drive root.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.FileName = "NOMIEXCELL.TXT"
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
        Else
            txtPath.Text = "C:\NOMIEXCELL.TXT"
        End If
    End Sub

    ''' <summary>
    ''' Shows a hint for the focused field in the status panel; focus on the accept button clears
    ''' it.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnio.GotFocus, cmbBimestre.GotFocus, txtPeriodo.GotFocus, btnAceptar.GotFocus
        If sender Is txtAnio Then
            sbpMensaje.Text = "Capture el Año a Consultar"
        ElseIf sender Is cmbBimestre Then
            sbpMensaje.Text = "Seleccione el Bimestre a Consultar"
        ElseIf sender Is txtPeriodo Then
            sbpMensaje.Text = "<F4> Ayuda de Periodos"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Panel5 is shown for the current and past-period modes and Panel6 only for the current mode,
    ''' while the bimonthly mode hides both. The branch follows the sender only, without reading its
    ''' Checked value, and the event is raised for the radio being cleared as well as for the one
    ''' being set.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbActual.CheckedChanged, rbAnteriores.CheckedChanged, rbBimestral.CheckedChanged
        If sender Is rbActual Then
            Panel5.Visible = True
            Panel6.Visible = True
        ElseIf sender Is rbAnteriores Then
            Panel6.Visible = False
            Panel5.Visible = True
        ElseIf sender Is rbBimestral Then
            Panel6.Visible = False
            Panel5.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Each bimester stores the first day of the month after it as "/MM/01", and the last bimester
    ''' wraps to "/01/01", which writeRpt_ pairs with the next year. For example, index 1
    ''' (March–April) in 2023 gives 2023/05/01, and index 5 in 2023 gives 2024/01/01.
    ''' </summary>
    Private Sub cmbBimestre_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBimestre.SelectedIndexChanged
        If cmbBimestre.SelectedIndex = 0 Then
            lblBimestre.Text = "Enero - Febrero"
            fecha = "/03/01"
        ElseIf cmbBimestre.SelectedIndex = 1 Then
            lblBimestre.Text = "Marzo - Abril"
            fecha = "/05/01"
        ElseIf cmbBimestre.SelectedIndex = 2 Then
            lblBimestre.Text = "Mayo - Junio"
            fecha = "/07/01"
        ElseIf cmbBimestre.SelectedIndex = 3 Then
            lblBimestre.Text = "Julio - Agosto"
            fecha = "/09/01"
        ElseIf cmbBimestre.SelectedIndex = 4 Then
            lblBimestre.Text = "Septiembre - Octubre"
            fecha = "/11/01"
        ElseIf cmbBimestre.SelectedIndex = 5 Then
            lblBimestre.Text = "Noviembre - Diciembre"
            fecha = "/01/01"
        End If
    End Sub

    ''' <summary>
    ''' Called from Load, it defaults the year to today's year and the bimester to the one holding
    ''' today's month; in April, for instance, index 1 is chosen. Setting SelectedIndex raises
    ''' cmbBimestre_SelectedIndexChanged, which is what first fills fecha and the bimester label. It
    ''' returns no value.
    ''' </summary>
    Function setAnioBimestre()
        Dim anno As Integer = DateTime.Now.Year
        txtAnio.Text = anno

        Select Case DateTime.Now.Month
            Case 1, 2
                cmbBimestre.SelectedIndex = 0
            Case 3, 4
                cmbBimestre.SelectedIndex = 1
            Case 5, 6
                cmbBimestre.SelectedIndex = 2
            Case 7, 8
                cmbBimestre.SelectedIndex = 3
            Case 9, 10
                cmbBimestre.SelectedIndex = 4
            Case 11, 12
                cmbBimestre.SelectedIndex = 5
        End Select
    End Function

    ''' <summary>
    ''' Allows the next digit by the current text length, assuming typing at the end. The first
    ''' digit is 1 or 2, then 9 after "1" and 0 after "2", then 7–9 after "19" and any digit after "20",
    ''' then any digit. Typed years are therefore 1970–2099. At 4 or more characters, or on an
    ''' unlisted prefix, intercalar stays Nothing and only backspace is accepted.
    ''' </summary>
    Private Sub txtAnio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnio.KeyPress
        Dim intercalar$
        Select Case txtAnio.Text.Length
            Case 0
                intercalar = "12"
            Case 1
                If txtAnio.Text = "1" Then
                    intercalar = "9"
                ElseIf txtAnio.Text = "2" Then
                    intercalar = "0"
                End If
            Case 2
                If txtAnio.Text = "19" Then
                    intercalar = "789"
                ElseIf txtAnio.Text.Length = 2 And txtAnio.Text = "20" Then
                    intercalar = "1234567890"
                End If
            Case 3
                intercalar = "1234567890"
        End Select

        Dim KeyAscii As Short
        KeyAscii = Asc(e.KeyChar)
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, System.Windows.Forms.TextBox).Text, intercalar)
        ' SoloNumeros returns 0 to reject the key; setting Handled then stops the character from
        ' reaching the text box.
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Past-period keys accept only digits and backspace. Keys picked through Ayuda are assigned to
    ''' Text directly and so skip this filter.
    ''' </summary>
    Private Sub txtPeriodo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPeriodo.KeyPress
        Dim KeyAscii As Short
        KeyAscii = Asc(e.KeyChar)
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, System.Windows.Forms.TextBox).Text, "1234567890")
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Backspace (code 8) always passes. Any other character passes only if it appears in the
    ''' allowed-character string passed as ano; otherwise 0 is returned, so typing 5 against "789"
    ''' yields 0. A Nothing string rejects everything but backspace, since InStr finds nothing in
    ''' it.
    ''' </summary>
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short
        If KeyAscii = 8 Then
            Return KeyAscii
        End If

        If InStr(ano, Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            Return KeyAscii
        End If
    End Function


    ''' <summary>
    ''' Lists each distinct period key in the history table, opens the F4 lookup seeded with the
    ''' current text, and copies the picked key, trimmed, into txtPeriodo. When no row comes back,
    ''' the text is left unchanged. It overwrites the shared dt and row fields and returns no value.
    ''' </summary>
    Function Ayuda()
        Dim strSql As String
        strSql = "select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO ORDER By CLAVE_PERIODO"
        dt = ExecuteDatatable(strSql, gCONFIG.CONN_STRING_BOOK)
        row = ayudaF4x_(dt, txtPeriodo.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
        If Not row Is Nothing Then
            txtPeriodo.Text = row.Item("CLAVE_PERIODO").TRIM
        End If
    End Function

    ''' <summary>
    ''' Only the length is checked here; digit and range rules are enforced while typing, in
    ''' txtAnio_KeyPress.
    ''' </summary>
    Public Function validaAno() As Boolean
        If txtAnio.Text.Length < 4 Then
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the report to txtPath, replacing any existing file, then opens it. Output is one
    ''' header block and one fixed-width line per row of the table chosen by the checked mode. The
    ''' writer is created outside the Try, so a bad path fails in the caller. Inside the Try, any
    ''' error closes the writer and leaves the lines already written.
    ''' </summary>
    Private Sub writeRpt_()
        Dim ISPT As String
        Dim VACCIONES, PRIMA_VACCIONAL, AGUINALDO, COMPENSACION, REEMBOLSO_MEDICO As String
        Dim AJUSTE_INTEGRACION, INGRESOS_SAN_LUIS, EXPLOSIVOS, VALES_ALIMENTO As String
        Dim DESPENSA, GUARDERIA, SEGURO_VIDA, CREDITOS_INFONAVIT, FARMACIAS, INGRESOS_HIDALGO As String
        Dim VALES_DESPENSA, AJUSTES, REEMBOLSO_MEDICO72, REEMBOLSO_OFTALMOLOGICO, ANTEOJOS As String
        Dim PRESTAMO_PLANEACION_FINANCIERA, ODEDUC, DEDUCCIONES, NETO, TOTAL_PERCEPCIONES As String
        Dim PTU As String
        Dim CREDITOS_FONACOT As String
        Dim PRESTACIONES_ENERO_FEBRERO_INFONACOR As String
        Dim SEGURO_FERRARI, COMPLEMENTO_CUOTA_INBURSA, COMPLEMENTO_FERRARI, COMPLEMENTO_CRUZUL, PRESTAM_PERS_INBURSA_EXPLOSIVOS As String
        Dim empleado, nombre As String
        Dim DEVOLUCION_CREDITOS_INFONAVIT As String
        Dim DVAC, CONCEPTO_03, DIAS, DVIG As String
        Dim objWrite As New System.IO.StreamWriter(txtPath.Text)

        Try
            If rbActual.Checked Then
                dt = CLS_CATALOGOS.GetConceptosPeriodoActual
                objwrite.WriteLine(" Periodo Actual")
            ElseIf rbAnteriores.Checked Then
                dt = CLS_CATALOGOS.GetConceptosByPeriodo(txtPeriodo.Text.Trim)
                objwrite.WriteLine(" Periodo: " & txtPeriodo.Text.Trim)
            ElseIf rbBimestral.Checked Then
                Dim anoAux As String
                ' The last bimester's date falls in January of the following year, so its year is
                ' incremented. The trimmed text is converted to a number, so "2023" + 1 gives
                ' 2024, which joins fecha as "2024/01/01". The year and bimester passed separately
                ' stay unchanged.
                If cmbBimestre.SelectedIndex <> 5 Then
                    anoAux = txtAnio.Text.Trim
                Else
                    anoAux = txtAnio.Text.Trim + 1
                End If
                dt = CLS_CATALOGOS.GetConceptosVariabilidad(txtAnio.Text.Trim, cmbBimestre.Text.Trim, anoAux & fecha)
                ' The heading shows the year as typed, for every bimester.
                objwrite.WriteLine("Año: " & txtAnio.Text.Trim & ", Bimestre: " & cmbBimestre.Text.Trim)
            End If

            ' The column captions line up only as long as every field below keeps its fixed width.
            objwrite.WriteLine(" CLAVE       NOMBRE EMPLEADO                 DVIG      DVAC    01           03        04        05       10        11        12        15        16        17        18        19        20        21        22        27        29        30       40        41        42        45       PRESTA    T. PERC   IMPTOS    SSOCIAL   ALIMENTOS  S.VIDA    FONACOT   F.EMP     F.TRAB    VALES     65         70       O DEDUC   T DEDUC     NETO ")
            objwrite.WriteLine("----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------- ")
            objwrite.WriteLine()
            objwrite.WriteLine()
            ' row here is the shared form field, so after the loop it holds the last report row.
            If Not dt.Rows Is Nothing Then
                For Each row In dt.Rows
                    ' The employee key is trimmed, padded with eight spaces and cut to eight
                    ' characters. "A12" therefore becomes "A12" plus five spaces, and longer keys
                    ' are truncated.
                    empleado = row.Item("CLAVE_TRABAJADOR").trim
                    empleado &= "        "
                    empleado = Mid(empleado, 1, 8)

                    ' The name is cut to 20 characters, then padded and cut to 30, so every name
                    ' field is 30 wide with at least 10 trailing spaces.
                    nombre = row.Item("nombre").trim
                    nombre = Mid(nombre, 1, 20)
                    nombre &= "                              "
                    nombre = Mid(nombre, 1, 30)

                    ' Each amount field is one space plus a nine-character number, ten characters
                    ' wide; this first field has two leading spaces. Every amount column must
                    ' convert to Decimal, so a null value raises an error that ends the report at
                    ' that row.
                    DVAC = "  " & rellenaNumero_(row.Item("01"), 9)
                    CONCEPTO_03 = " " & rellenaNumero_(row.Item("03"), 9)
                    VACCIONES = " " & rellenaNumero_(row.Item("04"), 9)
                    PRIMA_VACCIONAL = " " & rellenaNumero_(row.Item("05"), 9)
                    AGUINALDO = " " & rellenaNumero_(row.Item("10"), 9)
                    COMPENSACION = " " & rellenaNumero_(row.Item("11"), 9)
                    REEMBOLSO_MEDICO = " " & rellenaNumero_(row.Item("12"), 9)
                    AJUSTE_INTEGRACION = " " & rellenaNumero_(row.Item("15"), 9)
                    INGRESOS_SAN_LUIS = " " & rellenaNumero_(row.Item("16"), 9)
                    EXPLOSIVOS = " " & rellenaNumero_(row.Item("17"), 9)
                    VALES_ALIMENTO = " " & rellenaNumero_(row.Item("18"), 9)
                    DESPENSA = " " & rellenaNumero_(row.Item("19"), 9)
                    GUARDERIA = " " & rellenaNumero_(row.Item("20"), 9)
                    SEGURO_VIDA = " " & rellenaNumero_(row.Item("21"), 9)
                    CREDITOS_INFONAVIT = " " & rellenaNumero_(row.Item("22"), 9)
                    FARMACIAS = " " & rellenaNumero_(row.Item("27"), 9)
                    INGRESOS_HIDALGO = " " & rellenaNumero_(row.Item("29"), 9)
                    VALES_DESPENSA = " " & rellenaNumero_(row.Item("30"), 9)
                    AJUSTES = " " & rellenaNumero_(row.Item("40"), 9)
                    REEMBOLSO_MEDICO72 = " " & rellenaNumero_(row.Item("41"), 9)
                    REEMBOLSO_OFTALMOLOGICO = " " & rellenaNumero_(row.Item("42"), 9)
                    ANTEOJOS = " " & rellenaNumero_(row.Item("45"), 9)
                    PRESTAMO_PLANEACION_FINANCIERA = " " & rellenaNumero_(row.Item("PRESTA"), 9)
                    TOTAL_PERCEPCIONES = " " & rellenaNumero_(row.Item("PERC"), 9)
                    ISPT = " " & rellenaNumero_(row.Item("IMPUESTO"), 9)
                    CREDITOS_FONACOT = " " & rellenaNumero_(row.Item("52"), 9)
                    PRESTACIONES_ENERO_FEBRERO_INFONACOR = " " & rellenaNumero_(row.Item("54"), 9)
                    SEGURO_FERRARI = " " & rellenaNumero_(row.Item("61"), 9)
                    COMPLEMENTO_CUOTA_INBURSA = " " & rellenaNumero_(row.Item("64"), 9)
                    COMPLEMENTO_FERRARI = " " & rellenaNumero_(row.Item("67"), 9)
                    COMPLEMENTO_CRUZUL = " " & rellenaNumero_(row.Item("67A"), 9)
                    PRESTAM_PERS_INBURSA_EXPLOSIVOS = " " & rellenaNumero_(row.Item("68"), 9)
                    DEVOLUCION_CREDITOS_INFONAVIT = " " & rellenaNumero_(row.Item("65"), 9)
                    PTU = " " & rellenaNumero_(row.Item("70"), 9)
                    ODEDUC = " " & rellenaNumero_(row.Item("ODEDUC"), 9)
                    DEDUCCIONES = " " & rellenaNumero_(row.Item("DEDU"), 9)
                    NETO = " " & rellenaNumero_(row.Item("NETO"), 9)
                    DIAS = " " & rellenaNumero_(row.Item("DIAS"), 9)
                    DVIG = " " & rellenaNumero_(row.Item("DVIG"), 9)

                    ' Field order here, not variable names, sets the columns. After the name come
                    ' DVIG, then DIAS, then the "01" column held in DVAC, then 03 onward, with
                    ' column 65 written after 68 and before 70.
                    objWrite.WriteLine(" " & empleado & nombre & DVIG & DIAS & DVAC & CONCEPTO_03 & VACCIONES & PRIMA_VACCIONAL & AGUINALDO & COMPENSACION & REEMBOLSO_MEDICO & AJUSTE_INTEGRACION & INGRESOS_SAN_LUIS & EXPLOSIVOS & VALES_ALIMENTO & DESPENSA & GUARDERIA & SEGURO_VIDA & CREDITOS_INFONAVIT & FARMACIAS & INGRESOS_HIDALGO & VALES_DESPENSA & AJUSTES & REEMBOLSO_MEDICO72 & REEMBOLSO_OFTALMOLOGICO & ANTEOJOS & PRESTAMO_PLANEACION_FINANCIERA & TOTAL_PERCEPCIONES & ISPT & CREDITOS_FONACOT & PRESTACIONES_ENERO_FEBRERO_INFONACOR & SEGURO_FERRARI & COMPLEMENTO_CUOTA_INBURSA & COMPLEMENTO_FERRARI & COMPLEMENTO_CRUZUL & PRESTAM_PERS_INBURSA_EXPLOSIVOS & DEVOLUCION_CREDITOS_INFONAVIT & PTU & ODEDUC & DEDUCCIONES & NETO & " ")
                Next
            End If
            ' Closing flushes the file to disk before it is opened through Process.Start.
            objWrite.Close()
            MessageBox.Show("Se ha generado el Reporte", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start(txtPath.Text)

        Catch ex As Exception
            objWrite.Close()
            MessageBox.Show("writeRpt_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rounds to two decimals and left-pads with spaces to Longitud, based on the CStr length.
    ''' Decimal.Round sends midpoints to even, so 2.345 becomes 2.34. For example, 1234.56 has 7
    ''' characters, so 2 spaces give "  1234.56". Zero is always "     0.00", and other values keep
    ''' their own scale, at most two places. A value whose text is Longitud characters or longer
    ''' gets no padding and widens the line.
    ''' </summary>
    Function rellenaNumero_(ByVal Numero As Decimal, ByVal Longitud As Integer) As String
        Dim i As Integer
        Dim var As String
        Numero = Decimal.Round(Numero, 2)
        var$ = ""

        If Numero = 0 Then
            rellenaNumero_ = "     0.00"
        Else
            For i = 0 To Longitud - Len(CStr(Numero)) - 1
                var = var + " "
            Next
            var = var & Numero
            rellenaNumero_ = var
        End If
    End Function

    ''' <summary>
    ''' Rejects an empty key, then queries the history table for that exact key through a parameter.
    ''' Zero rows means the period cannot be reported, so the box is cleared and focused. The query
    ''' result replaces the shared dt.
    ''' </summary>
    Public Function validaPeriodo() As Boolean
        Dim strComm As String
        If txtPeriodo.Text = "" Then
            txtPeriodo.Focus()
            MessageBox.Show("Se necesita capturar el Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        strComm = strComm + "select CLAVE_PERIODO from dbTRABNOMI_HIST WHERE CLAVE_PERIODO=@periodo GROUP BY CLAVE_PERIODO"
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            Using cmd As New SqlCommand(strComm, cn)
                cmd.Parameters.AddWithValue("@periodo", txtPeriodo.Text.Trim)
                dt = New DataTable
                Using adp As New SqlDataAdapter(cmd)
                    adp.Fill(dt)
                End Using
            End Using
        End Using
        If dt.Rows.Count = 0 Then
            txtPeriodo.Focus()
            MessageBox.Show("El Periodo no esta disponible para consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPeriodo.Text = ""
            Return False
        End If
        Return True
    End Function

End Class
