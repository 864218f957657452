' A form that lets the user choose a worker status (active, inactive or all) and a range of worker
' keys, then shows a report filtered by that range, that status and the company and branch chosen
' in a prefilter control. On load it caches one worker table per status, and the combo's selected
' index decides which table backs both the F4 lookup and the existence check made when a key box
' loses focus. The shared flag lContinua turns that check off while a lookup is open. On accept,
' the prefilter's formula is extended with the key range and an activo condition, assigned to the
' report and shown in a modal viewer.
Imports LORVAVEX.ESPIRIT
Public Class NR8D0011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in Load; its Filtro property supplies the start of the record selection formula.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO
    ''' <summary>
    ''' Filled once in SetCatalogosGenerales; cmbtipo index 0 uses the active table, 1 the inactive
    ''' table, and any other index this full table.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtTRABAJADORES_ACTIVOS As DataTable
    Dim dtTRABAJADORES_INACTIVOS As DataTable
    ''' <summary>
    ''' Kept False while a lookup dialog runs, so that txts_LostFocus skips its existence check when
    ''' the lookup takes focus from the key box.
    ''' </summary>
    Private lContinua As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Catalogs are loaded before the prefilter is built; the department list and its button are
    ''' disabled and campoDepto is left empty, so only the company and branch fields are given to
    ''' the prefilter.
    ''' </summary>
    Private Sub NR8D0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetCatalogosGenerales()
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        mPREFILTRO.campoCia = "{sp_RPT_CredencialesDeReloj_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_CredencialesDeReloj_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""
        ' Selecting the first entry (active workers) can raise SelectedIndexChanged, which clears
        ' both key boxes.
        cmbtipo.SelectedIndex = 0
    End Sub

    Private Sub NR8D0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter is turned into Tab, so pressing Enter moves to the next field.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txts_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAl.KeyDown, txtDel.KeyDown
        ' F4 opens the worker lookup; lContinua is restored afterwards, because AyudaEmpleados
        ' catches its own exceptions and always returns.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            If sender Is txtDel Then
                AyudaEmpleados(txtDel)
            ElseIf sender Is txtAl Then
                AyudaEmpleados(txtAl)
            End If
            lContinua = True
        End If

    End Sub

    Private Sub txts_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAl.DoubleClick, txtDel.DoubleClick

        ' Double-clicking a key box opens the same lookup as F4.
        lContinua = False
        If sender Is txtDel Then
            AyudaEmpleados(txtDel)
        ElseIf sender Is txtAl Then
            AyudaEmpleados(txtAl)
        End If
        lContinua = True

    End Sub

    ''' <summary>
    ''' Runs the lookup on the table matching cmbtipo; if a row comes back, its trimmed
    ''' CLAVE_TRABAJADOR replaces the box text, and if nothing is picked the text stays unchanged.
    ''' </summary>
    Private Sub AyudaEmpleados(ByVal txtEmpleado As TextBox)
        Try
            Dim renglon As DataRow
            If Me.cmbtipo.SelectedIndex = 0 Then
                renglon = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES_ACTIVOS, txtEmpleado.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            ElseIf Me.cmbtipo.SelectedIndex = 1 Then
                renglon = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES_INACTIVOS, txtEmpleado.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            Else
                renglon = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, txtEmpleado.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            End If

            If Not renglon Is Nothing Then
                txtEmpleado.Text = renglon.Item("CLAVE_TRABAJADOR").trim
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaEmpleados : " & ex.Message)
        End Try
    End Sub

    Private Sub txts_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDel.LostFocus, txtAl.LostFocus
        Try
            ' Skipped while a lookup is open; otherwise the box that lost focus is checked against
            ' the current table.
            If lContinua Then
                If sender Is txtDel Then
                    PierdeFoco(txtDel)
                Else
                    PierdeFoco(txtAl)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txts_LostFocus : " & ex.Message)
        End Try

    End Sub

#Region "Botones"

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim cFiltro As String = ""
        Dim rptReporte As NR8D0011_R = Nothing
        Dim f As CR_VISOR = Nothing
        Try
            ' Prefilter lists are validated first, then the key range; if either fails, nothing is
            ' built, but Finally still re-enables the buttons.
            If mPREFILTRO.validaListas Then
                If validaEmpleado() Then
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor
                    rptReporte = New NR8D0011_R
                    f = New CR_VISOR
                    f.ReporteLogon(rptReporte)
                    cFiltro = mPREFILTRO.Filtro
                    ' Single quotes are doubled so that a key stays inside its quoted literal in
                    ' the formula, e.g. O'A becomes 'O''A'.
                    Dim cDel As String = txtDel.Text.Trim.Replace("'", "''")
                    Dim cAl As String = txtAl.Text.Trim.Replace("'", "''")
                    If Me.cmbtipo.SelectedIndex = 0 Then
                        ' The range compares keys as text, so Del "10" and Al "9" also takes in
                        ' keys such as "5".
                        cFiltro = cFiltro & " AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} >= '" & cDel & "' AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} <= '" & cAl & "' AND {sp_RPT_CredencialesDeReloj_;1.activo} = 'SI'"
                    ElseIf Me.cmbtipo.SelectedIndex = 1 Then
                        cFiltro = cFiltro & " AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} >= '" & cDel & "' AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} <= '" & cAl & "' AND {sp_RPT_CredencialesDeReloj_;1.activo} = 'NO'"
                    Else
                        cFiltro = cFiltro & " AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} >= '" & cDel & "' AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} <= '" & cAl & "'"
                    End If

                    ' The full formula is the prefilter text followed by the key range and, for
                    ' index 0 or 1, an activo = 'SI' or 'NO' condition.
                    rptReporte.RecordSelectionFormula = cFiltro

                    f.crvVisor.ReportSource = rptReporte
                    f.ShowDialog()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' The viewer and report are disposed after the modal dialog closes or after an error,
            ' and the buttons and cursor are restored in every case.
            If Not f Is Nothing Then f.Dispose()
            If Not rptReporte Is Nothing Then rptReporte.Dispose()
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it without showing any report.
        Me.Dispose(True)
    End Sub

#End Region

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, _
    txtDel.GotFocus, txtAl.GotFocus, btnAceptar.GotFocus
        ' Puts a hint in the status bar for the control that received focus.
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is txtDel Or sender Is txtAl Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

#Region "Procedures"

    Private Sub SetCatalogosGenerales()
        ' The tables are read once per form load, so changes to worker data made later are not
        ' seen until the form is reopened.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodos()
        dtTRABAJADORES_ACTIVOS = CLS_TRABAJADOR.GetTrabajadoresActivos()
        dtTRABAJADORES_INACTIVOS = CLS_CATALOGOS.GetTrabajadoresNoActivos()
    End Sub

    Private Sub PierdeFoco(ByVal txtEmpleado As TextBox)
        ' An empty box is not checked here; validaEmpleado rejects it on accept.
        If txtEmpleado.Text.Trim <> String.Empty Then
            sbpMensaje.Text = ""
            Dim listaFiltrada() As DataRow
            Dim cClave As String = txtEmpleado.Text.Trim.Replace("'", "''")
            If Me.cmbtipo.SelectedIndex = 0 Then
                listaFiltrada = dtTRABAJADORES_ACTIVOS.Select("CLAVE_TRABAJADOR='" & cClave & "'")
            ElseIf Me.cmbtipo.SelectedIndex = 1 Then
                listaFiltrada = dtTRABAJADORES_INACTIVOS.Select("CLAVE_TRABAJADOR='" & cClave & "'")
            Else
                listaFiltrada = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & cClave & "'")
            End If
            ' A key missing from the table for the current status shows a warning, clears the box
            ' and returns focus to it.
            If listaFiltrada.Length < 1 Then
                MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtEmpleado.Text = ""
                txtEmpleado.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when both keys are present and Del is not greater than Al as text, e.g.
    ''' Del "B10", Al "B2" passes because "B10" sorts before "B2".
    ''' </summary>
    Public Function validaEmpleado() As Boolean
        If txtDel.Text.Trim = String.Empty Then
            MessageBox.Show("Debe capturar el campo Del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDel.Focus()
            Return False
        ElseIf txtAl.Text.Trim = String.Empty Then
            MessageBox.Show("Debe capturar el campo Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAl.Focus()
            Return False
        ElseIf txtDel.Text.Trim > txtAl.Text.Trim Then
            MessageBox.Show("El campo Del trabajador no puede ser mayor que Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Only the Al box is cleared and focused, so the user enters a new upper bound.
            txtAl.Text = ""
            txtAl.Focus()
            Return False
        Else
            Return True
        End If

    End Function
#End Region

    ''' <summary>
    ''' Both keys are cleared because a key valid for one status table may not exist in another.
    ''' </summary>
    Private Sub cmbtipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbtipo.SelectedIndexChanged
        txtAl.Text = ""
        txtDel.Text = ""
    End Sub

End Class
