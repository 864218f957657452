' Lets the user pick an employee by key and a document type, then opens the matching Crystal
' report in a modal viewer. The full employee table is loaded once when the form loads, and the F4
' or double-click lookup searches that table to fill the key box. On accept, the key is first
' checked against the database, then checked for blank, before a report is chosen by combo
' position, logged on, given parameters and shown. Index 10 is the only type with extra schedule
' parameters, and the combo's change handler shows those inputs only for that index.
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT

Public Class NR9K0011
    Inherits System.Windows.Forms.Form
    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private dtTRABAJADORES As DataTable
    Private row As DataRow

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim rep As ReportDocument = Nothing
        Dim vis As CR_VISOR = Nothing
        Try
            If ValidaEmpleado() = True Then
                If ValidaCamposVacios() = True Then
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor

                    ' The report is chosen only by the combo's position, so reordering the combo
                    ' items changes which report opens. An index outside 0–11, such as -1, leaves
                    ' rep as Nothing, and the next calls throw into the Catch below.
                    Select Case cmbTipoDocumento.SelectedIndex
                        Case 0
                            rep = New Carta_Recomendacion_1
                        Case 1
                            rep = New Carta_Recomendacion_2
                        Case 2
                            rep = New Constancia_de_Sueldos
                        Case 3
                            rep = New Constancia_de_Trabajo_1
                        Case 4
                            rep = New Constancia_de_Trabajo_2
                        Case 5
                            rep = New Constancia_IMSS
                        Case 6
                            rep = New Constancia_Infonavit
                        Case 7
                            rep = New Paquete_Baja
                        Case 8
                            rep = New Solicitud_Practicas_Internas
                        Case 9
                            rep = New Tramite_Banamex
                        Case 10
                            rep = New Carta_Guarderia
                        Case 11
                            rep = New Evaluacion
                    End Select
                    vis = New CR_VISOR
                    ' Logon is done on the report before its parameters and source are set.
                    vis.ReporteLogon(rep)
                    rep.SetParameterValue("@CLAVE_TRABAJADOR", txtTrabajador.Text.Trim)
                    ' These values come from the inputs that cmbTipoDocumento_SelectedIndexChanged
                    ' makes visible for this same index.
                    If cmbTipoDocumento.SelectedIndex = 10 Then
                        rep.SetParameterValue("@Entrada", txtEntrada.Text.Trim)
                        rep.SetParameterValue("@Salida", txtSalida.Text.Trim)
                        rep.SetParameterValue("@Descanso", cmbDescanso.Text.Trim)
                    End If
                    vis.crvVisor.ReportSource = rep
                    ' ShowDialog blocks until the viewer closes, so the cleanup in Finally runs
                    ' only after the user has finished with the report.
                    vis.ShowDialog()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Finally runs after success, failed validation and exceptions alike, so the buttons
            ' and cursor are restored and the viewer and report are released in every case.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If Not vis Is Nothing Then
                vis.Dispose()
            End If
            If Not rep Is Nothing Then
                rep.Close()
                rep.Dispose()
            End If
        End Try
    End Sub

    Private Sub NR9K0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTrabajador.Text = ""
        cmbTipoDocumento.SelectedIndex = 0
        ' The lookup works on this snapshot, so employees added after the form opens do not appear
        ' in it until the form is loaded again.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodos
    End Sub

    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus like Tab. For key presses in child controls to reach this form
        ' handler, KeyPreview must be enabled on the form.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.GotFocus, cmbTipoDocumento.GotFocus, btnAceptar.GotFocus
        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is cmbTipoDocumento Then
            sbpMensaje.Text = "Seleccione el Tipo de Documento a Generar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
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

    Public Function ValidaEmpleado() As Boolean
        ' Apostrophes in the trimmed key are doubled so they cannot end the SQL string literal.
        Dim DtTrabajador As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & Replace(Me.txtTrabajador.Text.Trim, "'", "''") & "'", gCONFIG.CONN_STRING_BOOK)

        If DtTrabajador.Rows.Count = 0 Then
            txtTrabajador.Focus()
            MessageBox.Show("La Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTrabajador.Text = ""
            lblTrabajador.Text = ""
            Return False
        Else
            ' The three columns of the first matching row are trimmed and joined with single
            ' spaces to fill the name label.
            lblTrabajador.Text = (DtTrabajador.Rows(0).Item("txt91").TRIM & " " & DtTrabajador.Rows(0).Item("txt92").TRIM & " " & DtTrabajador.Rows(0).Item("txt93").TRIM)
            Return True
        End If
    End Function

    Public Function ValidaCamposVacios() As Boolean
        If txtTrabajador.Text = "" Then
            MessageBox.Show("Seleccione la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the key code to accept a key, or 0 to reject it. Backspace (8) and digits pass. '.'
    ''' (46) passes only when texto has no dot yet: with "12" the result is 46, with "1.2" it is 0.
    ''' 'a' gives 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        Select Case Keyascii
            Case 46
                If InStr(texto, ".") = 0 Then
                    SoloNumeros = Keyascii
                End If
        End Select
    End Function

    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim drTrabajador As DataRow
            ' The lookup lists the nombre_completo and CLAVE_TRABAJADOR columns of the table
            ' loaded at form load.
            drTrabajador = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not (drTrabajador Is Nothing) Then
                ' Only the key is filled here. The name label is refreshed later, when
                ' ValidaEmpleado runs on accept.
                txtTrabajador.Text = Trim(drTrabajador.Item("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        ' This index must stay in step with the Case 10 parameter block in btnAceptar_Click, or
        ' the schedule inputs will show for the wrong report.
        If cmbTipoDocumento.SelectedIndex = 10 Then
            txtEntrada.Visible = True
            txtSalida.Visible = True
            cmbDescanso.Visible = True
            lblEntrada.Visible = True
            lblSalida.Visible = True
            lblDescanso.Visible = True
        Else
            txtEntrada.Visible = False
            txtSalida.Visible = False
            cmbDescanso.Visible = False
            lblEntrada.Visible = False
            lblSalida.Visible = False
            lblDescanso.Visible = False
        End If
    End Sub
End Class
