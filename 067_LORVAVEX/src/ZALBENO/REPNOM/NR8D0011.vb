' Form for printing clock credentials for a range of worker keys, restricted by a company and
' branch prefilter and by a status choice in cmbtipo (0 active, 1 inactive, any other index all).
' On load it fills three worker tables once, and these back both the F4 or double-click lookup and
' the check run when a key box loses focus. The lContinua flag is the state shared between these
' handlers: it keeps the focus check from running while a lookup is open. Accept validates the
' prefilter lists and the key range, then joins the prefilter formula with range and status
' clauses and shows the report modally.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.Funciones

Namespace ZALBENO.REPNOM
Public Class NR8D0011
    'Proyecto: Lorvavex
    'Programa: NR8D0011
    'Descripcion: Credenciales de Reloj
#Region "Declaraciones"
    ''' <summary>
    ''' Created and placed on pnlPrefiltro in Load; btnAceptar relies on its validaListas and Filtro
    ''' members.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO

    ''' <summary>
    ''' Worker catalogs loaded once by SetCatalogosGenerales; cmbtipo picks which one the lookup and
    ''' the focus check use.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtTRABAJADORES_ACTIVOS As DataTable
    Dim dtTRABAJADORES_INACTIVOS As DataTable
    ''' <summary>
    ''' False only while a lookup is open, so LostFocus raised as the lookup takes focus does not
    ''' check a key that is still being chosen.
    ''' </summary>
    Private lContinua As Boolean = True
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Eventos"

    Private Sub NR8D0011_Load(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MyBase.Load
        'propiedades de la forma
        SetCatalogosGenerales()

        mPREFILTRO = New CTRL_PREFILTRO
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)

        'Seleccionamos TODOS los items de las listas del prefiltro
        mPREFILTRO.CheckAllItems()
        ' Department selection is disabled and campoDepto is left empty, so only company and
        ' branch field names are given to the prefilter.
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False

        mPREFILTRO.campoCia = "{sp_RPT_CredencialesDeReloj_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_CredencialesDeReloj_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""

        ' Setting the index raises cmbtipo_SelectedIndexChanged, which clears both key boxes, and
        ' starts the form on active workers.
        cmbtipo.SelectedIndex = 0

    End Sub

    Private Sub NR8D0011_KeyDown(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.KeyEventArgs) _
                              Handles MyBase.KeyDown
        ' Sends a Tab keystroke so Enter moves focus to the next control.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub txts_KeyDown(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.KeyEventArgs) _
       Handles txtDel.KeyDown, txtAl.KeyDown
        ' The flag is set around the lookup so that txts_LostFocus skips its check until a key has
        ' been chosen.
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

    Private Sub txts_DoubleClick(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles txtDel.DoubleClick, txtAl.DoubleClick
        lContinua = False
        If sender Is txtDel Then
            AyudaEmpleados(txtDel)
        ElseIf sender Is txtAl Then
            AyudaEmpleados(txtAl)
        End If
        lContinua = True
    End Sub

    ''' <summary>
    ''' Uses the table that matches cmbtipo, with the box's current text as the starting search. A
    ''' returned row writes its trimmed CLAVE_TRABAJADOR into the box; Nothing leaves the text
    ''' unchanged.
    ''' </summary>
    Private Sub AyudaEmpleados(ByVal txtEmpleado As TextBox)
        Dim rowRegistro As DataRow

        Try
            If cmbtipo.SelectedIndex = 0 Then
                rowRegistro = ayudaF4x_(dtTRABAJADORES_ACTIVOS, txtEmpleado.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", _
                                                                          "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            ElseIf cmbtipo.SelectedIndex = 1 Then
                rowRegistro = ayudaF4x_(dtTRABAJADORES_INACTIVOS, txtEmpleado.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", _
                                                                            "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            Else
                rowRegistro = ayudaF4x_(dtTRABAJADORES, txtEmpleado.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", _
                                                                            "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            End If



            If Not rowRegistro Is Nothing Then
                txtEmpleado.Text = rowRegistro("CLAVE_TRABAJADOR").trim
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaEmpleados : " & ex.Message)
        End Try
    End Sub

    Private Sub txts_LostFocus(ByVal sender As Object, _
       ByVal e As System.EventArgs) _
       Handles txtDel.LostFocus, txtAl.LostFocus

        Try
            ' Skips the check while AyudaEmpleados is running.
            If Not lContinua Then Exit Sub

            If sender Is txtDel Then
                PierdeFoco(txtDel)
            Else
                PierdeFoco(txtAl)
            End If

        Catch ex As Exception
            MessageBox.Show("txts_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
                            Handles btnAceptar.Click
        Dim rptREPORTE As LORVAVEX.NR8D0011_R
        Dim visREPORTE As CR_VISOR
        Dim s_formula As String = ""

        Try


            ' Prefilter lists are checked first, then the key range; either failure stops before
            ' any report object is created.
            If Not mPREFILTRO.validaListas Then Exit Sub
            If Not validaEmpleado() Then Exit Sub


            'inhabilitamos los botones
            Me.btnAceptar.Enabled = False
            Me.btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            rptREPORTE = New LORVAVEX.NR8D0011_R
            visREPORTE = New CR_VISOR

            'LIMPIAMOS EL FILTRO
            visREPORTE.ReporteLogon(rptREPORTE)

            ' Range and status clauses are appended to the prefilter formula with AND. Keys are
            ' trimmed and single quotes doubled, so a key A'1 becomes 'A''1'. Index 0 adds activo
            ' = 'SI', index 1 adds 'NO', and any other index adds no status clause.
            s_formula = mPREFILTRO.Filtro

            If cmbtipo.SelectedIndex = 0 Then
                s_formula &= " AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} >= '" & Me.txtDel.Text.Trim.Replace("'", "''") & "' AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} <= '" & Me.txtAl.Text.Trim.Replace("'", "''") & "' AND {sp_RPT_CredencialesDeReloj_;1.activo} = 'SI'"
            ElseIf cmbtipo.SelectedIndex = 1 Then
                s_formula &= " AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} >= '" & Me.txtDel.Text.Trim.Replace("'", "''") & "' AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} <= '" & Me.txtAl.Text.Trim.Replace("'", "''") & "' AND {sp_RPT_CredencialesDeReloj_;1.activo} = 'NO'"
            Else
                s_formula &= " AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} >= '" & Me.txtDel.Text.Trim.Replace("'", "''") & "' AND {sp_RPT_CredencialesDeReloj_;1.CLAVE_TRABAJADOR} <= '" & Me.txtAl.Text.Trim.Replace("'", "''") & "'"
            End If

            'formula
            rptREPORTE.RecordSelectionFormula = s_formula

            'selecciona el reporte
            visREPORTE.crvVisor.ReportSource = rptREPORTE
            ' ShowDialog blocks until the viewer closes, so the Finally block disposes the viewer
            ' and report only after viewing.
            visREPORTE.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            If Not visREPORTE Is Nothing Then visREPORTE.Dispose()
            If Not rptREPORTE Is Nothing Then rptREPORTE.Dispose()
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
                            Handles btnCancelar.Click
        ' Closes the form by disposing it directly.
        Dispose(True)
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
                                Handles pnlPrefiltro.GotFocus, _
                                        txtDel.GotFocus, txtAl.GotFocus, _
                                        btnAceptar.GotFocus

        ' Shows a status-bar hint for the control that gained focus; btnAceptar clears it.
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is txtDel Or sender Is txtAl Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub

#End Region

#Region "Metodos y Funciones"
    Private Sub SetCatalogosGenerales()


        ' Active and all workers come from CLS_TRABAJADOR, while inactive workers come from
        ' CLS_CATALOGOS.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodos
        dtTRABAJADORES_ACTIVOS = CLS_TRABAJADOR.GetTrabajadoresActivos
        dtTRABAJADORES_INACTIVOS = CLS_CATALOGOS.GetTrabajadoresNoActivos

    End Sub

    Private Sub PierdeFoco(ByVal txtEmpleado As TextBox)

        Dim lRow As DataRow

        ' An empty box passes here; validaEmpleado reports it when Accept is pressed.
        If Not txtEmpleado.Text.Trim = String.Empty Then

            sbpMensaje.Text = ""
            Dim rows As DataRow()
            If cmbtipo.SelectedIndex = 0 Then
                ' Exact match on the trimmed key, with quotes doubled for the DataTable.Select
                ' expression.
                rows = Me.dtTRABAJADORES_ACTIVOS.Select("CLAVE_TRABAJADOR='" & txtEmpleado.Text.Trim.Replace("'", "''") & "'") '8D00109
            ElseIf cmbtipo.SelectedIndex = 1 Then
                rows = Me.dtTRABAJADORES_INACTIVOS.Select("CLAVE_TRABAJADOR='" & txtEmpleado.Text.Trim.Replace("'", "''") & "'")
            Else
                rows = Me.dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtEmpleado.Text.Trim.Replace("'", "''") & "'") '8D00109
            End If


            ' An unknown key is reported, cleared and given focus again, so the user must re-enter
            ' it.
            If rows.Length < 1 Then 'Si el trabajador no existe
                MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtEmpleado.Text = ""
                txtEmpleado.Focus()
                Exit Sub
            End If
        End If
    End Sub

    Function validaEmpleado() As Boolean
        If txtDel.Text.Trim = String.Empty Then
            MessageBox.Show("Debe capturar el campo Del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtDel.Focus()
            Return False
        ElseIf txtAl.Text.Trim = String.Empty Then

            MessageBox.Show("Debe capturar el campo Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtAl.Focus()
            Return False

        ElseIf txtDel.Text.Trim > txtAl.Text.Trim Then

            MessageBox.Show("El campo Del trabajador no puede ser mayor que Al Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtAl.Text = ""
            txtAl.Focus()
            Return False

        End If
        Return True
    End Function

    ''' <summary>
    ''' Both keys are cleared because a key valid for one status may not exist in the table for the
    ''' new status.
    ''' </summary>
    Private Sub cmbtipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbtipo.SelectedIndexChanged
        txtAl.Text = ""
        txtDel.Text = ""
    End Sub

#End Region


End Class
End Namespace
