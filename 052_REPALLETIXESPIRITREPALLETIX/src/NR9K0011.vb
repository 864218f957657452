' Builds one of twenty Crystal Reports documents for an employee picked on this form, with a
' signer's key and name on most of them. On load the form caches three employee tables, which feed
' the F4 and double-click lookup dialogs. The accept button first runs ValidaEmpleado, which
' checks both keys against the database and fills the name labels. Only after that does it load
' the .rpt file chosen by the combo index, set its parameters and show it in a modal viewer. The
' combo index decides three things that must stay in step: which file loads, which parameters are
' set and which optional controls are visible.
Imports LORVAVEX.PROCNASA, LORVAVEX.PROCNASA.DataAccess, LORVAVEX.PROCNASA.Funciones, LORVAVEX.ESPIRIT.MOD_GLOBAL
Public Class NR9K0011
    Inherits System.Windows.Forms.Form
    Private da As DataHelper
    ''' <summary>
    ''' Filled in the Load handler from CLS_CATALOGOS.GetTrabajadoresActivos,
    ''' GetTrabajadoresNoActivos and GetTrabajadoresTodos, and used as row sources for the lookup
    ''' grids.
    ''' </summary>
    Dim dtV As DataTable, dtT As DataTable, dtNV As DataTable
    ''' <summary>
    ''' Holds the row last picked in Ayuda; it is shared at form level, while the two lookup subs
    ''' declare their own local row.
    ''' </summary>
    Private row As DataRow
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' Nothing happens unless ValidaEmpleado returns True. The buttons and the wait cursor are
    ''' restored in Finally on every path, including a failed validation or an exception.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim cryRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim vwr As CR_VISOR = Nothing
        Try
            If ValidaEmpleado() Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                Dim pathR As String = Application.StartupPath & "\reportes\"
                cryRpt = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The case order must match the order of the combo items, because the index alone
                ' picks the file. An index outside 0 to 19 matches no case, so no file is loaded
                ' before parameters are set.
                Select Case cmbTipoDocumento.SelectedIndex
                    ' OpenReportByTempCopy makes Crystal load a temporary copy, so the file under
                    ' the reportes folder is not held open while the report is shown.
                    Case 0 : cryRpt.Load(pathR & "carta_banorte.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 1 : cryRpt.Load(pathR & "carta_consulado.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 2 : cryRpt.Load(pathR & "carta_guarderia_1.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 3 : cryRpt.Load(pathR & "carta_guarderia_2.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 4 : cryRpt.Load(pathR & "carta_ingresos_planta.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 5 : cryRpt.Load(pathR & "carta_ingresos_eventual.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 6 : cryRpt.Load(pathR & "carta_invitacion_junta.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 7 : cryRpt.Load(pathR & "carta_justificacion.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 8 : cryRpt.Load(pathR & "carta_laboral_eventual.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 9 : cryRpt.Load(pathR & "carta_laboral_eventual_fijo.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 10 : cryRpt.Load(pathR & "carta_recomendacion.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 11 : cryRpt.Load(pathR & "carta_reposicion_tarjeta.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 12 : cryRpt.Load(pathR & "descuentos_prestamos.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 13 : cryRpt.Load(pathR & "recibo_multiple.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 14 : cryRpt.Load(pathR & "registro_patronal.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 15 : cryRpt.Load(pathR & "resguardo_equipo.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 16 : cryRpt.Load(pathR & "resguardo_micros.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 17 : cryRpt.Load(pathR & "solicitud_uniformes.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 18 : cryRpt.Load(pathR & "carrer_profile.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    Case 19 : cryRpt.Load(pathR & "master_data_sheet.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                End Select
                vwr = New CR_VISOR
                ' The viewer's logon routine runs on the report before any parameter is set and
                ' before the report is given to the viewer control.
                vwr.ReporteLogon(cryRpt)

                ' Every document receives the trimmed employee key, whatever its index.
                cryRpt.SetParameterValue("@CLAVE_TRABAJADOR", txtTrabajador.Text.Trim)
                ' @FECHA is sent only for indexes 6 and 7, which are the same indexes where the
                ' date picker is shown.
                If cmbTipoDocumento.SelectedIndex = 6 Then cryRpt.SetParameterValue("@FECHA", dtpFecha.Value)
                If cmbTipoDocumento.SelectedIndex = 7 Then cryRpt.SetParameterValue("@FECHA", dtpFecha.Value)
                ' Indexes 0 to 9 here and 10 to 12 below set the same two signer parameters.
                ' Together they cover 0 to 12, the range where txtCveFirma is visible, so
                ' lblfirmatrabajador already holds the name ValidaEmpleado looked up. For example,
                ' index 13 (recibo_multiple) gets only @CLAVE_TRABAJADOR.
                If cmbTipoDocumento.SelectedIndex = 0 Or cmbTipoDocumento.SelectedIndex = 1 Or cmbTipoDocumento.SelectedIndex = 2 Or cmbTipoDocumento.SelectedIndex = 3 Or cmbTipoDocumento.SelectedIndex = 4 Or cmbTipoDocumento.SelectedIndex = 5 Or cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 7 Or cmbTipoDocumento.SelectedIndex = 8 Or cmbTipoDocumento.SelectedIndex = 9 Then   'Cartas con logotipo
                    cryRpt.SetParameterValue("@CLAVE_FIRMA", txtCveFirma.Text.Trim)
                    cryRpt.SetParameterValue("@NOMBRE_FIRMA", lblfirmatrabajador.Text.Trim)
                End If
                If cmbTipoDocumento.SelectedIndex = 10 Or cmbTipoDocumento.SelectedIndex = 11 Or cmbTipoDocumento.SelectedIndex = 12 Then   'Cartas con solo texto
                    cryRpt.SetParameterValue("@CLAVE_FIRMA", txtCveFirma.Text.Trim)
                    cryRpt.SetParameterValue("@NOMBRE_FIRMA", lblfirmatrabajador.Text.Trim)
                End If
                vwr.crvVisor.ReportSource = cryRpt
                ' ShowDialog blocks until the viewer closes, and only then does Finally dispose
                ' the viewer and close the report.
                vwr.ShowDialog()
            End If
        Catch ex As Exception
            ' Any failure is reported with the method name as a prefix and is not rethrown.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            If vwr IsNot Nothing Then vwr.Dispose()
            If cryRpt IsNot Nothing Then
                cryRpt.Close()
                cryRpt.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Setting SelectedIndex to 0 raises SelectedIndexChanged, so index 0's layout (signer shown,
    ''' date hidden) is applied before the employee caches are loaded.
    ''' </summary>
    Private Sub NR9K0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTrabajador.Text = ""
        cmbTipoDocumento.SelectedIndex = 0
        dtV = CLS_CATALOGOS.GetTrabajadoresActivos 'DATOS DE LA AYUDA DE TRABAJADORES
        dtNV = CLS_CATALOGOS.GetTrabajadoresNoActivos
        dtT = CLS_CATALOGOS.GetTrabajadoresTodos
    End Sub
    ''' <summary>
    ''' Key code 13 is Enter; it only moves focus to the accept button and does not click it.
    ''' </summary>
    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = 13 Then
            btnAceptar.Focus()
        End If
    End Sub
    ''' <summary>
    ''' One handler serves four controls and puts a hint in the status panel. Both key boxes show
    ''' the F4 hint because both have F4 handlers below.
    ''' </summary>
    Private Sub txtTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.GotFocus, cmbTipoDocumento.GotFocus, txtCveFirma.GotFocus, btnAceptar.GotFocus
        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is cmbTipoDocumento Then
            sbpMensaje.Text = "Seleccione el Tipo de Documento a Generar"
        ElseIf sender Is txtCveFirma Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Passes the key code and the current text to SoloNumeros, and a returned 0 marks the
    ''' keystroke as handled so the character is dropped.
    ''' </summary>
    Private Sub txtDescuento_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim intKeyascii As Short
        intKeyascii = Asc(e.KeyChar)
        intKeyascii = SoloNumeros(intKeyascii, CType(sender, TextBox).Text)
        If intKeyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' F4 opens the lookup over all employees, listed by name.
    ''' </summary>
    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTrabajadoresByNombre_()
        End If
    End Sub
    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        ayudaTrabajadoresByNombre_()
    End Sub

    ''' <summary>
    ''' Chooses the lookup source by document index: 0 uses dtNV, 1 uses dtT and any other index
    ''' uses dtV. The search is prefilled with the current key text. On a pick it writes both the
    ''' key and the name and moves focus to accept.
    ''' </summary>
    Function Ayuda()
        If cmbTipoDocumento.SelectedIndex = 0 Then
            row = ayudaF4x_(dtNV, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")
        ElseIf cmbTipoDocumento.SelectedIndex = 1 Then
            row = ayudaF4x_(dtT, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")
        Else
            row = ayudaF4x_(dtV, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")
        End If
        If Not row Is Nothing Then
            txtTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM
            lblTrabajador.Text = row("nombre_completo").TRIM
            btnAceptar.Focus()
        End If
    End Function
    ''' <summary>
    ''' Returns True only when the employee key exists and, if the signer box is visible, the signer
    ''' key exists too. A hidden signer box skips the second check entirely. On each failure it
    ''' focuses the bad box, warns, and clears the matching name label; for a key that was not found
    ''' it also clears the key itself.
    ''' </summary>
    Function ValidaEmpleado() As Boolean
        Dim StrSQL As String = ""
        Dim Texto As String = ""
        If txtTrabajador.Text = String.Empty Then
            txtTrabajador.Focus()
            MessageBox.Show("Necesita capturar la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            lblTrabajador.Text = ""
            Return False
        Else
            Texto = "La Clave del Trabajador no existe"

            ' Single quotes are doubled so the key stays inside the SQL literal, for example O'N
            ' becomes O''N. If several rows match, only the first is used.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & txtTrabajador.Text.Trim.Replace("'", "''") & "'", gCONFIG.CONN_STRING_BOOK)

            If dt.Rows.Count = 0 Then
                txtTrabajador.Focus()
                MessageBox.Show(Texto, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtTrabajador.Text = ""
                lblTrabajador.Text = ""
                Return False
            Else
                ' The three columns are trimmed and joined with single spaces, so "ANA", "RUIZ"
                ' and "SOTO" become "ANA RUIZ SOTO".
                lblTrabajador.Text = dt.Rows(0).Item("txt91").TRIM & " " & dt.Rows(0).Item("txt92").TRIM & " " & dt.Rows(0).Item("txt93").TRIM
                If txtCveFirma.Text = String.Empty And txtCveFirma.Visible = True Then
                    txtCveFirma.Focus()
                    MessageBox.Show("Necesita capturar la Clave del Representante para Firma", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    lblfirmatrabajador.Text = ""
                    Return False
                Else
                    If txtCveFirma.Visible = True Then
                        Texto = "La Clave del Trabajador no existe"
                        ' Reuses the same query as the employee check, here keyed by the signer
                        ' box, and the warning text is the same as well.
                        Dim dt2 As DataTable = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & txtCveFirma.Text.Trim.Replace("'", "''") & "'", gCONFIG.CONN_STRING_BOOK)
                        If dt2.Rows.Count = 0 Then
                            txtCveFirma.Focus()
                            MessageBox.Show(Texto, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            txtCveFirma.Text = ""
                            lblfirmatrabajador.Text = ""
                            Return False
                        Else
                            lblfirmatrabajador.Text = dt2.Rows(0).Item("txt91").TRIM & " " & dt2.Rows(0).Item("txt92").TRIM & " " & dt2.Rows(0).Item("txt93").TRIM
                        End If
                    End If
                    ' Reached when the signer box is hidden or the signer key was found.
                    Return True
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the key code unchanged to accept it, or 0 to reject it. Backspace (8) is always
    ''' accepted. A digit is accepted. A dot (46) is accepted only when texto has no dot yet, so
    ''' with "12" typing "." returns 46, while with "12.5" InStr finds the dot at 4 and the result
    ''' stays 0.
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
                Case 46 '   .
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Opens the name-sorted lookup over dtT with an empty filter and writes back only the key. The
    ''' name label is filled later, when ValidaEmpleado runs.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim row As DataRow

            row = ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not row Is Nothing Then
                Me.txtTrabajador.Text = Trim(row("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same lookup as above, but the chosen key goes to the signer box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_Firma_()
        Try
            Dim row As DataRow

            row = ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not row Is Nothing Then
                Me.txtCveFirma.Text = Trim(row("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadoresByNombre_Firma_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the date picker only for indexes 6 and 7, with a caption for each of them. Shows the
    ''' signer controls for 0 to 12 and hides them for 13 to 19, which also makes ValidaEmpleado
    ''' skip the signer check. These ranges must match the parameter blocks in btnAceptar_Click.
    ''' </summary>
    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        If cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 7 Then
            Label6.Visible = True
            dtpFecha.Visible = True
        Else
            Label6.Visible = False
            dtpFecha.Visible = False
        End If
        If cmbTipoDocumento.SelectedIndex = 6 Then
            Label6.Text = "Fecha de la Junta"
        End If
        If cmbTipoDocumento.SelectedIndex = 7 Then
            Label6.Text = "Día a Justificar"
        End If
        If cmbTipoDocumento.SelectedIndex = 0 Or cmbTipoDocumento.SelectedIndex = 1 Or cmbTipoDocumento.SelectedIndex = 2 Or cmbTipoDocumento.SelectedIndex = 3 Or cmbTipoDocumento.SelectedIndex = 4 Or cmbTipoDocumento.SelectedIndex = 5 Or cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 7 Or cmbTipoDocumento.SelectedIndex = 8 Or cmbTipoDocumento.SelectedIndex = 9 Or cmbTipoDocumento.SelectedIndex = 10 Or cmbTipoDocumento.SelectedIndex = 11 Or cmbTipoDocumento.SelectedIndex = 12 Then
            lblfirma.Visible = True
            lblfirmatrabajador.Visible = True
            txtCveFirma.Visible = True
        Else
            lblfirma.Visible = False
            lblfirmatrabajador.Visible = False
            txtCveFirma.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Double-click on the signer box opens the same employee lookup, filling the signer key.
    ''' </summary>
    Private Sub txtCveFirma_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCveFirma.DoubleClick
        ayudaTrabajadoresByNombre_Firma_()
    End Sub

    ''' <summary>
    ''' F4 on the signer box does the same as a double-click.
    ''' </summary>
    Private Sub txtCveFirma_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCveFirma.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTrabajadoresByNombre_Firma_()
        End If
    End Sub
End Class
