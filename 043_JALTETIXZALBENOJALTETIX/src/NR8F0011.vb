' Builds and shows a worker report for either a single worker key or a range of keys. On load, the
' full worker catalog is read into the shared dt table. The F4 and double-click lookups then pick
' keys from that table in memory. On accept, ValidaEmpleado checks the typed keys against the
' database, and the keys are passed as report parameters to a viewer dialog. The two radio buttons
' switch between single and range mode, which controls whether the final-key box is shown and
' which value fills the final parameter.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT

Public Class NR8F0011
    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' Worker catalog loaded once in NR8F0011_Load and read by both lookup routines; Ayuda also
    ''' sets a RowFilter on its DefaultView.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Holds the last row picked in Ayuda; ayudaTrabajadoresByNombre_ declares its own local row
    ''' instead.
    ''' </summary>
    Dim row As DataRow

    ''' <summary>
    ''' Runs only when ValidaEmpleado passes, so the report never opens with an empty or unknown
    ''' initial key.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try

            If ValidaEmpleado() Then
                ' Buttons are disabled while the report is built and shown; the Finally block
                ' turns them back on even when validation fails or an exception is raised.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                Using objRPT As New NR8F0010_R

                '** Crear instancia de clase para visualizar el reporte
                Using objVisor As New CR_VISOR
                ' Logon is applied to the report before any parameter or ReportSource is set on
                ' it.
                objVisor.ReporteLogon(objRPT)   '** Aplicamos uso y seguridad en reportes

                '** Enviar parámetros al reporte
                objRPT.SetParameterValue("@CLAVE_TRABAJADOR_INICIAL", txtTrabajador.Text.Trim)
                ' In single mode the initial key fills both parameters, so typing 0105 sends 0105
                ' as both initial and final and the range covers one worker.
                If rbTrabajadores.Checked Then
                    objRPT.SetParameterValue("@CLAVE_TRABAJADOR_FINAL", txtAlTrabajador.Text.Trim)
                Else
                    objRPT.SetParameterValue("@CLAVE_TRABAJADOR_FINAL", txtTrabajador.Text.Trim)
                End If
                '** Enviar instuycción para visor de reportes
                objVisor.crvVisor.ReportSource = objRPT
                ' ShowDialog blocks until the viewer is closed; the report is then closed, and
                ' both Using blocks dispose the viewer and the report.
                objVisor.ShowDialog()
                objRPT.Close()
                End Using
                End Using
            End If

        Catch ex As Exception
            ' The handler name is put in front of the error text so the user can see where the
            ' failure came from.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub    'btnAceptar_Click

    Private Sub NR8F0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTrabajador.Text = ""
        ' Loads every worker once per form load; later lookups search this table without going
        ' back to the database.
        dt = CLS_CATALOGOS.GetTrabajadoresTodos()
    End Sub

    Private Sub NR8F0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like Tab, moving focus to the next control.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub   'NR8F0011_KeyDown

    Private Sub txtCampos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown, _
        txtAlTrabajador.KeyDown
        ' The argument 1 or 2 tells the lookup which box receives the chosen key.
        If e.KeyCode = Keys.F4 Then
            If sender Is txtTrabajador Then
                ayudaTrabajadoresByNombre_(1)
            ElseIf sender Is txtAlTrabajador Then
                ayudaTrabajadoresByNombre_(2)
            End If
        End If
    End Sub    'txtCampos_KeyDown

    Private Sub txtCampos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick, _
            txtAlTrabajador.DoubleClick
        If sender Is txtTrabajador Then
            ayudaTrabajadoresByNombre_(1)
        ElseIf sender Is txtAlTrabajador Then
            ayudaTrabajadoresByNombre_(2)
        End If
    End Sub    'txtCampos_DoubleClick

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtTrabajador.GotFocus, txtAlTrabajador.GotFocus, rbTrabajador.GotFocus, rbTrabajadores.GotFocus, btnAceptar.GotFocus

        ' Each focused control puts its own hint in the status bar; the accept button clears it.
        If sender Is rbTrabajador Then sbpMensaje.Text = "Historial Laboral Por Trabajador"
        If sender Is rbTrabajadores Then sbpMensaje.Text = "Historial Laboral Por Rango de Trabajadores"
        If sender Is txtTrabajador Then sbpMensaje.Text = "<F4> Ayuda de Empleados"
        If sender Is txtAlTrabajador Then sbpMensaje.Text = "<F4> Ayuda de Empleados"
        If sender Is btnAceptar Then sbpMensaje.Text = ""
    End Sub    'Campos_GotFocus


    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbTrabajador.CheckedChanged, rbTrabajadores.CheckedChanged
        If sender Is rbTrabajador Then
            ' Single mode hides the final-key box and its label and empties the box.
            Label2.Visible = False
            txtAlTrabajador.Text = ""
            txtAlTrabajador.Visible = False
        ElseIf sender Is rbTrabajadores Then
            Label2.Visible = True
            txtAlTrabajador.Visible = True
            ' The worker name is filled only in single mode, so it is cleared when switching to
            ' range mode.
            lblTrabajador.Text = ""
        End If
    End Sub    'rb_CheckedChanged

    ''' <summary>
    ''' Opens the lookup keyed on CLAVE_TRABAJADOR, seeded with the current text of the target box;
    ''' option 1 targets the initial box and any other value targets the final box.
    ''' </summary>
    Public Function Ayuda(ByVal opcion As Integer)
        If opcion = 1 Then          'CLAVE DE TRABAJADOR INICIAL
            row = Funciones.ayudaF4x_(dt, txtTrabajador.Text, "Ayuda de Empledos", _
                        "CLAVE_TRABAJADOR", "Clave Trabajador", _
                        "nombre_completo", "Nombre Trabajador", _
                        "", "", "", "")
            If Not row Is Nothing Then
                txtTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM()
                ' The name label is set only in single mode, matching what ValidaEmpleado does.
                If rbTrabajador.Checked Then _
                    lblTrabajador.Text = row("nombre_completo").TRIM()
                txtTrabajador.Focus()
            End If
        Else                        'CLAVE DE TRABAJADOR FINAL
            ' Limits the choices to keys at or above the initial key, compared as text, so an
            ' initial key of 0105 hides 0104; single quotes are doubled to keep the filter literal
            ' valid.
            dt.DefaultView.RowFilter = "CLAVE_TRABAJADOR >='" & txtTrabajador.Text.Trim().Replace("'", "''") & "'"
            row = Funciones.ayudaF4x_(dt, txtAlTrabajador.Text, "Ayuda de Empledos", _
                       "CLAVE_TRABAJADOR", "Clave Trabajador", _
                       "nombre_completo", "Nombre Trabajador", _
                       "", "", "", "")
            If Not row Is Nothing Then
                txtAlTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM()
                txtAlTrabajador.Focus()
            End If
        End If
    End Function    'Ayuda

    ''' <summary>
    ''' Returns False at the first failed check, after focusing the offending box and showing a
    ''' message. Returns True once the initial key exists in the database and, in range mode, the
    ''' final key is present, not below the initial key, and exists.
    ''' </summary>
    Function ValidaEmpleado() As Boolean
        Dim dtPercTraba As DataTable

        If txtTrabajador.Text = String.Empty Then
            txtTrabajador.Focus()
            MessageBox.Show("Necesita capturar la Clave del Trabajador", "Presione el botón para continuar", _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            lblTrabajador.Text = ""
            Return False
        End If

        ' Looks up the trimmed initial key with single quotes doubled; the three returned text
        ' columns supply the worker's name.
        dtPercTraba = SqlHelper.ExecuteDatatable( _
                                    "select txt91, txt92, txt93 " & _
                                        "from dbenc77 where cve107 = '" & txtTrabajador.Text.Trim.Replace("'", "''") & "'", _
                                        gconfig.CONN_STRING_BOOK)
        If dtPercTraba.Rows.Count = 0 Then
            txtTrabajador.Focus()
            MessageBox.Show("La clave del Trabajador no existe", "Presione el botón para continuar", _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' An unknown key is erased so the user must enter it again.
            txtTrabajador.Text = ""
            lblTrabajador.Text = ""
            Return False
        End If

        ' Joins the three name columns with single spaces into the label.
        If rbTrabajador.Checked Then
            lblTrabajador.Text = dtPercTraba.Rows(0).Item("txt91").TRIM() & " " & _
                                dtPercTraba.Rows(0).Item("txt92").TRIM() & " " & _
                                dtPercTraba.Rows(0).Item("txt93").TRIM()
        Else
            If txtAlTrabajador.Text = String.Empty Then
                txtAlTrabajador.Focus()
                MessageBox.Show("Necesita capturar la Clave del Trabajador", "Presione el botón para continuar", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' The keys are compared as strings, not numbers, so "20" counts as greater than "100"
            ' and is rejected as an initial key above the final key.
            If txtTrabajador.Text.Trim > txtAlTrabajador.Text.Trim Then
                MessageBox.Show("La Clave Inicial de Trabajador debe ser menor que la Clave Final", "Presione el botón para continuar", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtAlTrabajador.Text = ""
                Return False
            End If
            ' The final key is checked only for existence; its name columns are not used.
            dtPercTraba = SqlHelper.ExecuteDatatable( _
            "select txt91, txt92, txt93 " & _
                "from dbenc77 where cve107 = '" & txtAlTrabajador.Text.Trim.Replace("'", "''") & "'", _
                gconfig.CONN_STRING_BOOK)
            If dtPercTraba.Rows.Count = 0 Then
                txtAlTrabajador.Focus()
                MessageBox.Show("La clave del Trabajador no existe", "Presione el botón para continuar", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtAlTrabajador.Text = ""
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Opens the lookup with the name column first and an empty search text, then writes the chosen
    ''' key, trimmed, into the box selected by opcion. Errors are shown in a message box and not
    ''' raised to the caller.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_(ByVal opcion As Integer)
        Dim row As DataRow

        If opcion = 1 Then          'CLAVE DE TRABAJADOR INICIAL
            Try
                row = Funciones.ayudaF4x_(dt, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", _
                        "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
                If Not row Is Nothing Then txtTrabajador.Text = Trim(CStr(row.Item("CLAVE_TRABAJADOR")))
            Catch ex As Exception
                MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
            End Try
        Else
            Try                 'CLAVE DE TRABAJADOR FINAL
                row = Funciones.ayudaF4x_(dt, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", _
                        "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
                If Not row Is Nothing Then txtAlTrabajador.Text = Trim(CStr(row.Item("CLAVE_TRABAJADOR")))
            Catch ex As Exception
                MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
            End Try
        End If
    End Sub
End Class
