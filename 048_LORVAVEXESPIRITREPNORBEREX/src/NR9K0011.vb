' Produces a printable personnel document for one worker. The user enters a worker key, either by
' typing it or by picking it with F4 or a double-click in a lookup over the full worker catalog
' loaded when the form opens, and picks a document type from the combo. Accept then checks the key
' against table dbenc77 and loads the .rpt file mapped to the combo's index. The loaded report is
' handed to the CR_VISOR viewer, given the key as its @CLAVE_TRABAJADOR parameter and shown
' modally. The order of the combo's items must match the Select Case in btnAceptar_Click, because
' only the index is used to choose the file.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Public Class NR9K0011
    Dim da As DataHelper
    Dim dtV As DataTable
    ''' <summary>
    ''' Full worker catalog filled in NR9K0011_Load; ayudaTrabajadoresByNombre_ searches this table,
    ''' so lookups depend on the form having loaded first.
    ''' </summary>
    Dim dtT As DataTable
    Dim dtNV As DataTable
    Dim row As DataRow

    ''' <summary>
    ''' Runs validation, then load, logon, parameter and display in that order; any exception is
    ''' reported in a message box, and Finally always cleans up and restores the UI, including when
    ''' validation fails.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim crWorkBook As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim crForma As CR_VISOR = Nothing
        Try
            If ValidaEmpleado() Then
                ' The buttons and cursor are changed only after validation passes; Finally puts
                ' them back whichever way the method ends.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                Dim ruta As String

                ' The folder is resolved next to the executable, and the trailing backslash is
                ' needed because each file name is appended directly.
                ruta = Application.StartupPath & "\reportes\"
                'Declaración de Crystal Reports
                crWorkBook = New CrystalDecisions.CrystalReports.Engine.ReportDocument

                ' Indexes 0 to 23 come in pairs of two variants of the same document (for example,
                ' 12 and 13 are the two "Constancia de ingresos" files), and 24 to 28 each have
                ' one file. Index 27 loads the same file as index 4. An index outside 0 to 28
                ' matches no case, so no file is loaded.
                Select Case cmbTipoDocumento.SelectedIndex
                    Case 0
                        'Accion disciplinaria DALVAREX
                        crWorkBook.Load(ruta & "Accion disciplinaria DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 1
                        'Accion disciplinaria JALSAVEL
                        crWorkBook.Load(ruta & "Accion disciplinaria JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 2
                        'Aviso de Baja DALVAREX
                        crWorkBook.Load(ruta & "Aviso de Baja DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 3
                        'Aviso de Baja JALSAVEL
                        crWorkBook.Load(ruta & "Aviso de Baja JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 4
                        'Aviso Vencimiento de Contrato
                        crWorkBook.Load(ruta & "Aviso Vencimiento de Contrato.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 5
                        'Aviso Vencimiento de Contrato JALSAVEL
                        crWorkBook.Load(ruta & "Aviso Vencimiento de Contrato JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 6
                        'Cambio de Puesto - Sueldo DALVAREX
                        crWorkBook.Load(ruta & "Cambio de Puesto - Sueldo DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 7
                        'Cambio de Puesto - Sueldo JALSAVEL
                        crWorkBook.Load(ruta & "Cambio de Puesto - Sueldo JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 8
                        'Carta de Confidencialidad DALVAREX
                        crWorkBook.Load(ruta & "Carta de Confidencialidad DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 9
                        'Carta de Confidencialidad JALSAVEL
                        crWorkBook.Load(ruta & "Carta de Confidencialidad JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 10
                        'Carta de Renuncia DALVAREX
                        crWorkBook.Load(ruta & "Carta de Renuncia DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 11
                        'Carta de Renuncia JALSAVEL
                        crWorkBook.Load(ruta & "Carta de Renuncia JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 12
                        'Constancia de ingresos DALVAREX
                        crWorkBook.Load(ruta & "Constancia de ingresos DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 13
                        'Constancia de ingresos JALSAVEL
                        crWorkBook.Load(ruta & "Constancia de ingresos JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 14
                        'Constancia laboral de salida DALVAREX
                        crWorkBook.Load(ruta & "Constancia laboral de salida DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 15
                        'Constancia laboral de salida JALSAVEL
                        crWorkBook.Load(ruta & "Constancia laboral de salida JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 16
                        'Formato de vacaciones  DALVAREX
                        crWorkBook.Load(ruta & "Formato de vacaciones  DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 17
                        'Formato de vacaciones  JALSAVEL
                        crWorkBook.Load(ruta & "Formato de vacaciones  JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 18
                        'Hoja de Ruta DALVAREX
                        crWorkBook.Load(ruta & "Hoja de Ruta DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 19
                        'Hoja de Ruta JALSAVEL
                        crWorkBook.Load(ruta & "Hoja de Ruta JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 20
                        'Solicitud de Permiso DALVAREX
                        crWorkBook.Load(ruta & "Solicitud de Permiso DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 21
                        'Solicitud de Permiso JALSAVEL
                        crWorkBook.Load(ruta & "Solicitud de Permiso JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 22
                        'Solicitud de Adhesión a Fondo de Ahorro DALVAREX
                        crWorkBook.Load(ruta & "Solicitud de Adhesión a Fondo de Ahorro DALVAREX.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 23
                        'Solicitud de Adhesión a Fondo de Ahorro JALSAVEL
                        crWorkBook.Load(ruta & "Solicitud de Adhesión a Fondo de Ahorro JALSAVEL.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 24
                        'Carta Guarderia
                        crWorkBook.Load(ruta & "Carta Guarderia.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 25
                        'Carta Ingresos
                        crWorkBook.Load(ruta & "Carta Ingresos.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 26
                        'Constancia Laboral de Salida
                        crWorkBook.Load(ruta & "Constancia Laboral de Salida.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 27
                        'Aviso Vencimiento de Contrato
                        crWorkBook.Load(ruta & "Aviso Vencimiento de Contrato.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
                    Case 28
                        'Paquete Alta
                        crWorkBook.Load(ruta & "Paquete Alta.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)

                End Select


                ' The viewer is created only after the file is loaded, because ReporteLogon
                ' receives the loaded document before the parameter is set and before it is
                ' displayed.
                crForma = New CR_VISOR
                crForma.ReporteLogon(crWorkBook)

                ' Every .rpt that can be selected is fed this same parameter name, and the key is
                ' trimmed first, so " 0123 " is passed as "0123".
                crWorkBook.SetParameterValue("@CLAVE_TRABAJADOR", txtTrabajador.Text.Trim)


                crForma.crvVisor.ReportSource = crWorkBook
                ' ShowDialog blocks until the viewer closes, so the Finally block disposes the
                ' viewer and document only after the user is done with them.
                crForma.ShowDialog()


            End If

            Exit Sub
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Either object may still be Nothing here when validation failed or an exception came
            ' before it was created, hence the checks; the document is closed before it is
            ' disposed.
            If crForma IsNot Nothing Then crForma.Dispose()
            If crWorkBook IsNot Nothing Then
                crWorkBook.Close()
                crWorkBook.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Clears the name labels, preselects the first document type so Accept always has an index,
    ''' and loads the catalogs; only dtT is read elsewhere in this form.
    ''' </summary>
    Private Sub NR9K0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTrabajador.Text = ""
        lblRepresentante.Text = ""
        lblPuesto.Text = ""
        cmbTipoDocumento.SelectedIndex = 0

        dtV = CLS_CATALOGOS.GetTrabajadoresActivos
        dtNV = CLS_CATALOGOS.GetTrabajadoresNoActivos
        dtT = CLS_CATALOGOS.GetTrabajadoresTodos
    End Sub
    ''' <summary>
    ''' Pressing Enter is turned into a Tab keystroke, moving focus to the next control in tab
    ''' order.
    ''' </summary>
    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    ''' <summary>
    ''' One handler serves four controls and tells them apart by comparing the sender's identity,
    ''' showing a hint in the status bar; focusing the Accept button clears the hint.
    ''' </summary>
    Private Sub txtTrabajador_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.GotFocus, cmbTipoDocumento.GotFocus, txtRepresentante.GotFocus, btnAceptar.GotFocus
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
            ' Mode 1 writes the chosen key into the worker box; F4 and double-click share this
            ' path.
            ayudaTrabajadoresByNombre_(1)
        End If
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        ayudaTrabajadoresByNombre_(1)
    End Sub
    Private Sub txtRepresentante_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRepresentante.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Mode 2 writes the chosen key into the representative box; the report receives only
            ' the worker key as a parameter.
            ayudaTrabajadoresByNombre_(2)
        End If
    End Sub

    Private Sub txtRepresentante_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRepresentante.DoubleClick
        ayudaTrabajadoresByNombre_(2)
    End Sub
    ''' <summary>
    ''' Looks up the key in dbenc77 with an extra filter on cve343. With no rows, it refocuses and
    ''' clears the worker box and label and returns False, which makes btnAceptar_Click skip the
    ''' report. Otherwise it fills the label with the full name and returns True.
    ''' </summary>
    Public Function ValidaEmpleado() As Boolean
        'En la tabla dbenc77 el campo txt91 contiene el nombre, 
        'txt92 APELLIDO_PATERNO;  txt93 APELLIDO_MATERNO

        'campo cve107 CLAVE_TRABAJADOR

        Dim where As String
        ' This local table shadows the form's dtT field, so validation never replaces the catalog
        ' used by the lookup.
        Dim dtT As DataTable
        where = " AND (UPPER(cve343) = 'Si' or UPPER(cve343) = 'No')"
        ' Single quotes in the key are doubled before being concatenated into the SQL, so O'X
        ' becomes O''X inside the literal.
        dtT = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & txtTrabajador.Text.Trim().Replace("'", "''") & "'" & where, gCONFIG.CONN_STRING_BOOK)

        If dtT.Rows.Count = 0 Then
            txtTrabajador.Focus()
            MessageBox.Show("La Clave del Trabajador no existe o el Trabajador no se encuentra activo", "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTrabajador.Text = ""
            lblTrabajador.Text = ""

            Return False
        Else
            ' Only the first row is used, even if several match. Each part is trimmed and joined
            ' with single spaces, so "ANA ", "LOPEZ ", "RUIZ" gives "ANA LOPEZ RUIZ".
            lblTrabajador.Text = dtT.Rows(0)("txt91").TRIM & " " & dtT.Rows(0)("txt92").TRIM & " " & dtT.Rows(0)("txt93").TRIM
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only an exactly empty text fails; a key made only of spaces passes this check.
    ''' </summary>
    Public Function ValidaCamposVacios() As Boolean

        If txtTrabajador.Text = "" Then
            MessageBox.Show("Seleccione la Clave del Trabajador", "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns the key code to keep, or 0 to drop the key. Backspace (8) and digits pass. Code 46
    ''' ('.') is not a digit, so the result is first set to 0, and the Select then restores it only
    ''' when texto has no '.'. For example, texto "12" with 46 gives 46, while texto "12.5" with 46
    ''' gives 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        'si ya existe un punto en la variable texto, no se agregará otro
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Return SoloNumeros

        Else
            ' InStr is 1-based and returns 0 when the character is not among the digits.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
            Select Case Keyascii
                Case 46 'punto valido
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Opens the lookup over the full catalog with nombre_completo shown as "Nombre" and
    ''' CLAVE_TRABAJADOR as "Clave", then copies the chosen row's trimmed key into the box picked by
    ''' v. A Nothing result leaves the box unchanged, and any v other than 1 or 2 discards the
    ''' selection.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_(ByVal v As Integer)
        Try


            Dim result As DataRow
            result = Funciones.ayudaF4x_(dtT, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", _
                "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If v = 1 Then
                If Not result Is Nothing Then
                    txtTrabajador.Text = Trim(result("CLAVE_TRABAJADOR"))
                End If
            ElseIf v = 2 Then
                If Not result Is Nothing Then
                    txtRepresentante.Text = Trim(result("CLAVE_TRABAJADOR"))
                End If
            End If


        Catch ex As Exception
            ' Errors from the lookup are shown here instead of reaching the key or click handler
            ' that called it.
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbTipoDocumento_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedValueChanged

    End Sub

    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged

    End Sub
End Class
