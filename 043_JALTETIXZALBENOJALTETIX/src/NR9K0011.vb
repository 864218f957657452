' Builds and shows a Crystal Reports document for an employee key, chosen from twenty-two document
' types in a combo box. On load the form clears its labels and loads three worker catalogs. F4 or
' a double-click on the worker or representative box opens a lookup over the full catalog and
' copies the chosen key back. On accept, ValidaEmpleado queries the book database to fill the name
' and position labels, and ValidaCamposVacios checks the required boxes. Only after both pass is
' the report created, logged on, given its parameters and shown modally. Indices 4, 6, 13 and 17
' need a representative, and the same four-index test is repeated in the visibility handler, both
' validators and the parameter step.
Imports LORVAVEX.PROCNASA
Imports System.Windows.Forms.MessageBox
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
' Imports LORVAVEX.PROCNASA.frmAyudaF4x_ : forma interna (Friend) de PROCNASA, que se llama por Funciones.ayudaF4x_.

Public Class NR9K0011
    Inherits System.Windows.Forms.Form

    Private da As DataHelper
    ''' <summary>
    ''' Filled in Load with the active, non-active and all-worker catalogs. Only dtT is passed to
    ''' the lookup dialog.
    ''' </summary>
    Dim dtV, dtT, dtNV As DataTable
    Dim row As DataRow

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Runs in a fixed order: validate, build the report, set its parameters, show it modally, then
    ''' release everything in Finally.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim REP As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim Reporte As CR_VISOR = Nothing
        Try
            ' Both checks must pass. ValidaEmpleado also fills lblRepresentante and lblPuesto,
            ' which are later sent as report parameters.
            If ValidaEmpleado() Then
                If ValidaCamposVacios() Then
                    ' Disabling both buttons stops a second click while the report loads. Finally
                    ' turns them back on whatever the outcome.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor
                    ' The combo index picks the report class, so the order of the combo items must
                    ' match these cases. With no matching case REP stays Nothing, a later call on
                    ' it fails, and the Catch block shows the message.
                    Select Case cmbTipoDocumento.SelectedIndex
                        Case 0
                            REP = New RPT_RENUNCIAVOLUNTARIA_FLAMENCO
                        Case 1
                            REP = New RPT_PAQUETEBAJA
                        Case 2
                            REP = New CARTABIENVENIDA
                        Case 3
                            REP = New CARTAINFONAVIT
                        Case 4
                            REP = New CARTARECOMENDACION
                        Case 5
                            REP = New RENUNCIA
                        Case 6
                            REP = New CONSTANCIAS_DE_INGRESOS
                        Case 7
                            REP = New ENTREVISTA_DE_SALIDA
                        Case 8
                            REP = New HOJA_RUTA_INDIVIDUAL
                        Case 9
                            REP = New PRACTICAS_INTERNAS
                        Case 10
                            REP = New INVITACION_CURSO_INDUCCION
                        Case 11
                            REP = New REQUISITOSCONTRATACION
                        Case 12
                            REP = New FMOVIMIENTOS
                        Case 13
                            REP = New CARTABANCO_SI_ELECTOR
                        Case 14
                            REP = New CARTAGASTOS_MEDICOSMAYORES
                        Case 15
                            REP = New CARTA_PRORROGA_INFONAVIT
                        Case 16
                            REP = New PAQUETE_VAYAS
                        Case 17
                            REP = New REGLAMENTO_LOCKERS
                        Case 18
                            REP = New CONSTANCIA_GUARDERIA
                        Case 19
                            REP = New HOJA_RUTA_NEW
                        Case 20
                            REP = New RESGUARDO_UNIFORMES
                        Case 21
                            REP = New ACUERDO_DE_CONFIDENCIALIDAD
                    End Select

                    Reporte = New CR_VISOR
                    Reporte.ReporteLogon(REP)
                    ' This parameter is set on every document type, so each report must define
                    ' @CLAVE_TRABAJADOR.
                    REP.SetParameterValue("@CLAVE_TRABAJADOR", txtTrabajador.Text.Trim)
                    ' Only the representative document types get these two extra parameters. The
                    ' label texts come from the second query in ValidaEmpleado.
                    If cmbTipoDocumento.SelectedIndex = 13 Or cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 4 Or cmbTipoDocumento.SelectedIndex = 17 Then
                        REP.SetParameterValue("@REPRESENTANTE", lblRepresentante.Text.Trim)
                        REP.SetParameterValue("@PUESTO", lblPuesto.Text.Trim)
                    End If
                    Reporte.crvVisor.ReportSource = REP
                    ' ShowDialog blocks until the viewer closes, so the disposal in Finally runs
                    ' only after the user is done with the report.
                    Reporte.ShowDialog()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Finally runs after success, after a failed validation, or after an exception. Either
            ' object may still be Nothing, hence the checks.
            If Reporte IsNot Nothing Then Reporte.Dispose()
            If REP IsNot Nothing Then
                REP.Close()
                REP.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex to 0 raises SelectedValueChanged. Index 0 is not a representative
    ''' type, so the representative controls start hidden.
    ''' </summary>
    Private Sub NR9K0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTrabajador.Text = ""
        lblRepresentante.Text = ""
        lblPuesto.Text = ""
        cmbTipoDocumento.SelectedIndex = 0

        ' The catalogs are loaded once each time the form opens. The F4 lookup therefore lists
        ' workers of every status from dtT.
        dtV = CLS_CATALOGOS.GetTrabajadoresActivos()
        dtNV = CLS_CATALOGOS.GetTrabajadoresNoActivos()
        dtT = CLS_CATALOGOS.GetTrabajadoresTodos()
    End Sub

    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turns Enter into Tab so the user moves to the next control instead of triggering a
        ' default action.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    ''' <summary>
    ''' One handler serves four controls and writes a status-bar hint that depends on which control
    ''' took focus. The button clears the hint.
    ''' </summary>
    Private Sub txtTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.GotFocus, btnAceptar.GotFocus, cmbTipoDocumento.GotFocus, txtRepresentante.GotFocus
        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is cmbTipoDocumento Then
            sbpMensaje.Text = "Seleccione el Tipo de Documento a Generar"
        ElseIf sender Is txtRepresentante Then
            sbpMensaje.Text = "<F4> Ayuda de Representante"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Argument 1 sends the selected key to txtTrabajador; 2 sends it to txtRepresentante.
            ayudaTrabajadoresByNombre_(1)
        End If
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        ayudaTrabajadoresByNombre_(1)
    End Sub

    Private Sub txtRepresentante_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRepresentante.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTrabajadoresByNombre_(2)
        End If
    End Sub

    Private Sub txtRepresentante_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRepresentante.DoubleClick
        ayudaTrabajadoresByNombre_(2)
    End Sub

    ''' <summary>
    ''' Single quotes in the keys are doubled before being concatenated into the SQL. The name label
    ''' joins the three trimmed columns with spaces, so values "A ", "B", "C" give "A B C". On a
    ''' miss the function refocuses the box, clears it and its labels, and returns False.
    ''' </summary>
    Public Function ValidaEmpleado() As Boolean
        ' The same extra filter is appended to both the worker and the representative query.
        Dim where As String = " AND (UPPER(cve343) = 'Si' or UPPER(cve343) = 'No')"
        Dim dtTrabajador As DataTable = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & txtTrabajador.Text.Trim.Replace("'", "''") & "'" & where, gCONFIG.CONN_STRING_BOOK)
        If dtTrabajador.Rows.Count = 0 Then
            txtTrabajador.Focus()
            MessageBox.Show("La Clave del Trabajador no existe o el Trabajador no se encuentra activo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTrabajador.Text = ""
            lblTrabajador.Text = ""
            Return False
        Else
            lblTrabajador.Text = dtTrabajador.Rows(0)("txt91").TRIM & " " & dtTrabajador.Rows(0)("txt92").TRIM & " " & dtTrabajador.Rows(0)("txt93").TRIM
            If cmbTipoDocumento.SelectedIndex = 13 Or cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 4 Or cmbTipoDocumento.SelectedIndex = 17 Then
                ' The representative query adds txt463, which is shown in lblPuesto and later sent
                ' as @PUESTO.
                dtTrabajador = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93, txt463 from dbenc77 where cve107 = '" & txtRepresentante.Text.Trim.Replace("'", "''") & "'" & where, gCONFIG.CONN_STRING_BOOK)
                If dtTrabajador.Rows.Count = 0 Then
                    txtRepresentante.Focus()
                    MessageBox.Show("La Clave del Trabajador no existe o el Trabajador no se encuentra activo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtRepresentante.Text = ""
                    lblRepresentante.Text = ""
                    lblPuesto.Text = ""
                    Return False
                Else
                    lblRepresentante.Text = dtTrabajador.Rows(0)("txt91").TRIM & " " & dtTrabajador.Rows(0)("txt92").TRIM & " " & dtTrabajador.Rows(0)("txt93").TRIM
                    lblPuesto.Text = dtTrabajador.Rows(0)("txt463").TRIM
                End If
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares the raw text with "", so the worker key is always required and the representative
    ''' key is required only for the four representative types.
    ''' </summary>
    Public Function ValidaCamposVacios() As Boolean
        If txtTrabajador.Text = "" Then
            MessageBox.Show("Seleccione la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If cmbTipoDocumento.SelectedIndex = 13 Or cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 4 Or cmbTipoDocumento.SelectedIndex = 17 Then
            If txtRepresentante.Text = "" Then
                MessageBox.Show("Seleccione la Clave del Representante", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the key code to accept a character, or 0 to reject it. Backspace (8) passes at once,
    ''' and digits pass. A "." passes only when texto has no dot yet: with texto "12" it returns 46,
    ''' and with "12.5" it returns 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Aceptar solo números.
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
            Case Asc(".")
                If InStr(texto, ".") = 0 Then
                    SoloNumeros = Keyascii
                End If
        End Select
    End Function

    ''' <summary>
    ''' Opens the shared lookup over dtT, showing nombre_completo as Nombre and keyed by
    ''' CLAVE_TRABAJADOR. A Nothing row, as on cancel, leaves the target box unchanged. A v other
    ''' than 1 or 2 discards the result.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_(ByVal v As Integer)
        Dim row As DataRow
        Try
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If v = 1 Then
                If Not row Is Nothing Then
                    ' Only the key is copied. The name label is filled later by ValidaEmpleado
                    ' when the user accepts.
                    txtTrabajador.Text = Trim(row("CLAVE_TRABAJADOR"))
                End If
            ElseIf v = 2 Then
                If Not row Is Nothing Then
                    txtRepresentante.Text = Trim(row("CLAVE_TRABAJADOR"))
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbTipoDocumento_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedValueChanged
        ' Shows or hides the representative box, its labels and the position label, using the same
        ' four indices that the validators and the parameter step check.
        If cmbTipoDocumento.SelectedIndex = 13 Or cmbTipoDocumento.SelectedIndex = 6 Or cmbTipoDocumento.SelectedIndex = 4 Or cmbTipoDocumento.SelectedIndex = 17 Then
            Label6.Visible = True
            Label7.Visible = True
            txtRepresentante.Visible = True
            lblRepresentante.Visible = True
            lblPuesto.Visible = True
        Else
            Label6.Visible = False
            Label7.Visible = False
            txtRepresentante.Visible = False
            lblRepresentante.Visible = False
            lblPuesto.Visible = False
        End If
    End Sub

End Class
