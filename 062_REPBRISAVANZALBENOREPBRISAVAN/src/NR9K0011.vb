' A form that takes a worker's key, typed in or picked from a lookup, checks it against the
' database and opens the chosen letter or report for that worker in a viewer form. Load fills
' three worker tables that the lookup dialogs search. Accept first calls ValidaEmpleado, which
' also fills the name label. It then builds the report that matches the combo index, passes the
' trimmed key as @CLAVE_TRABAJADOR and releases the viewer and report in Finally.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Public Class NR9K0011
    Private da As DataHelper
    ''' <summary>
    ''' dtV holds active workers, dtNV workers not active and dtT all workers; they are filled only
    ''' in Load, so later changes are not seen until the form is opened again.
    ''' </summary>
    Private dtV, dtT, dtNV As DataTable
    ''' <summary>
    ''' Holds the row last returned by Ayuda's lookup dialog.
    ''' </summary>
    Private row As DataRow

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim frm As CR_VISOR = Nothing
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing

        Try
            If ValidaEmpleado() = True Then

                ' The buttons are disabled and the wait cursor shown while the report is built;
                ' Finally restores both even when an exception is raised.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                ' Each index from 0 to 11 maps to one report class, so a new item in the document
                ' combo needs a matching case here.
                Select Case cmbTipoDocumento.SelectedIndex

                    Case 0
                        rptDocument = New CARTA_CONSTANCIA_DE_TRABAJO_BRISAVAN()

                    Case 1
                        rptDocument = New CARTA_CONSTANCIA_TRABAJO_BRISAVAN()

                    Case 2
                        rptDocument = New CARTA_RECOMENDACION_BRISAVAN()

                    Case 3
                        rptDocument = New CARTA_REPOSICION_TARJETA_BANCO_BRISAVAN()

                    Case 4
                        rptDocument = New CARTA_INGRESOS_BRISAVAN_C_PROPINAS()

                    Case 5
                        rptDocument = New CARTA_INGRESOS_PARA_INFONAVIT_BRISAVAN()

                    Case 6
                        rptDocument = New CARTA_INGRESOS_BRISAVAN_S_PROPINAS()

                    Case 7
                        rptDocument = New CARTA_GUARDERIA_BRISAVAN()

                    Case 8
                        rptDocument = New CARTA_PATRONAL_DATOS_IMSS_BRISAVAN()

                    Case 9
                        rptDocument = New carrer_profile()

                    Case 10
                        rptDocument = New MOVIMIENTOS_DE_PERSONAL()

                    Case 11
                        rptDocument = New master_data_sheet()

                End Select


                frm = New CR_VISOR
                ' The report goes through ReporteLogon before its parameter is set and before it
                ' becomes the viewer's source.
                frm.ReporteLogon(rptDocument)

                ' The key is trimmed the same way as in ValidaEmpleado, so the report receives the
                ' key that was validated.
                rptDocument.SetParameterValue("@CLAVE_TRABAJADOR", Me.txtTrabajador.Text.Trim)

                frm.crvVisor.ReportSource = rptDocument

                ' ShowDialog blocks until the viewer closes, so the disposal in Finally runs only
                ' after the user is done with the report.
                frm.ShowDialog()

            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)

        Finally
            If frm IsNot Nothing Then frm.Dispose()
            If rptDocument IsNot Nothing Then
                ' The report is closed before it is disposed.
                rptDocument.Close()
                rptDocument.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try


    End Sub

    Private Sub NR9K0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.lblTrabajador.Text = ""

        Me.cmbTipoDocumento.SelectedIndex = 0

        ' The three tables are loaded once here and reused by every lookup.
        dtV = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresActivos()
        dtNV = CLS_CATALOGOS.GetTrabajadoresNoActivos()
        dtT = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresTodos()

    End Sub

    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Pressing Enter is turned into Tab so the user moves to the next field.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves three controls and shows a status-bar hint for whichever one took focus.
    ''' </summary>
    Private Sub txtTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.GotFocus, cmbTipoDocumento.GotFocus, btnAceptar.GotFocus
        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is cmbTipoDocumento Then
            sbpMensaje.Text = "Seleccione el Tipo de Documento a Generar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Marks the key as handled, so it is dropped, when SoloNumeros returns 0 for it.
    ''' </summary>
    Private Sub txtDescuento_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTrabajadoresByNombre_()
        End If
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        ayudaTrabajadoresByNombre_()
    End Sub

    ''' <summary>
    ''' The lookup table depends on the document type: index 0 searches workers not active, index 1
    ''' all workers, and any other index active workers. When the dialog returns Nothing, the fields
    ''' stay unchanged.
    ''' </summary>
    Public Function Ayuda()
        If cmbTipoDocumento.SelectedIndex = 0 Then
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtNV, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")

        ElseIf cmbTipoDocumento.SelectedIndex = 1 Then
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtT, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")

        Else
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtV, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")

        End If

        If Not row Is Nothing Then
            txtTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM
            lblTrabajador.Text = row("nombre_completo").TRIM
            btnAceptar.Focus()

        End If
    End Function

    Public Function ValidaEmpleado() As Boolean
        Dim dt As DataTable
        Dim query As String = ""
        Dim msg As String = ""

        ' Only an exactly empty box is caught here; spaces alone pass on and are trimmed away in
        ' the query.
        If Me.txtTrabajador.Text = String.Empty Then
            Me.txtTrabajador.Focus()
            MessageBox.Show("Necesita capturar la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.lblTrabajador.Text = ""
            Return (False)
        End If

        msg = "La Clave del Trabajador no existe"

        ' Single quotes are doubled so the key stays inside the string literal, so O'Neil becomes
        ' 'O''Neil'. No row means the key is unknown.
        dt = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & txtTrabajador.Text.Trim.Replace("'", "''") & "'", LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
        If (dt.Rows.Count = 0) Then
            Me.txtTrabajador.Focus()
            MessageBox.Show(msg, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtTrabajador.Text = ""
            Me.lblTrabajador.Text = ""
            Return (False)
        Else
            ' The name is built from the first row's three text columns, each trimmed and joined
            ' by single spaces.
            Me.lblTrabajador.Text = dt.Rows(0).Item("txt91").TRIM & " " & dt.Rows(0).Item("txt92").TRIM & " " & dt.Rows(0).Item("txt93").TRIM
            Return (True)
        End If

    End Function

    ''' <summary>
    ''' Backspace (8) and digits return their own code, and every other key returns 0. A period (46)
    ''' is allowed only once: with text "12" it returns 46, and with "12.5" it returns 0.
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

            If Keyascii = 46 Then
                If InStr(texto, ".") = 0 Then
                    SoloNumeros = Keyascii
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Searches all workers by name and writes back only the key; the name label is filled later,
    ''' when ValidaEmpleado runs on Accept.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim r As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not r Is Nothing Then
                txtTrabajador.Text = Trim(r("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub


End Class
