''' <summary>
''' Collects a worker code and a date range, and opens a report viewer with those three values as
''' report parameters. The worker table is loaded once when the form loads. When the code box loses
''' focus, the code is looked up in that table, and Aceptar is enabled only on a match. F4 or a
''' double-click opens a lookup over the same table. `lContinua` is cleared while that lookup is
''' open, so the focus loss it causes skips the check. Aceptar checks the dates before it builds the
''' report.
''' </summary>
Public Class NR9X0010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después del llamado a InitializeComponent()

    End Sub

    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    ''' <summary>
    ''' True normally; false only while the worker lookup is open, so that `txtTrabajador_LostFocus`
    ''' skips its check during that time.
    ''' </summary>
    Dim lContinua As Boolean = True

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim vrBrowse As CR_VISOR
        Try
            ' When the dates fail the check, `validaFechas` has already warned the user, and no
            ' report is built.
            If validaFechas() = True Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                Dim obj As New NR9X0011_R
                vrBrowse = New CR_VISOR
                vrBrowse.ReporteLogon(obj)

                obj.SetParameterValue("@clave_trabajador", Me.txtTrabajador.Text.Trim)
                obj.SetParameterValue("@fecha_i", Me.dtpFechaInicial.Value)
                obj.SetParameterValue("@fecha_f", Me.dtpFechaFinal.Value)

                vrBrowse.crvVisor.ReportSource = obj
                ' `ShowDialog` blocks until the viewer is closed; only then are the viewer and
                ' report disposed.
                vrBrowse.ShowDialog()
                vrBrowse.Dispose()
                obj.Close()
                obj.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Runs on every path, including failed dates and exceptions, so both buttons are
            ' always re-enabled here.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9K0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblTrabajador.Text = ""
        ' Every later code check and lookup searches this one copy of the worker table, taken when
        ' the form loads.
        Me.dt = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresTodos
    End Sub

    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'Validacion con tecla enter
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles txtTrabajador.GotFocus, btnAceptar.GotFocus, dtpFechaInicial.GotFocus, dtpFechaFinal.GotFocus

        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"

        ElseIf sender Is dtpFechaInicial Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"

        ElseIf sender Is dtpFechaFinal Then
            sbpMensaje.Text = "Seleccione la Fecha Final"

        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""

        End If
    End Sub

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ' The lookup only fills in the code; the name label is set by the check that runs when
            ' the box next loses focus.
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.LostFocus
        If lContinua = True Then
            ' An empty code is not checked; it clears the name and disables Aceptar.
            If Me.txtTrabajador.Text = String.Empty Then
                Me.lblTrabajador.Text = ""
                btnAceptar.Enabled = False
                Exit Sub
            End If

            Dim at() As DataRow
            ' Single quotes are doubled to keep the code inside the filter literal; for example,
            ' O'1 becomes 'O''1'. Only the first matching row is used.
            at = Me.dt.Select("CLAVE_TRABAJADOR='" + Me.txtTrabajador.Text.Trim.Replace("'", "''") + "'")

            If at.Length > 0 Then
                Me.lblTrabajador.Text = at(0)("nombre_completo").TRIM
                btnAceptar.Enabled = True
            Else
                ' On an unknown code, focus returns to the box, the code and name are cleared, and
                ' Aceptar stays disabled until a valid code is entered.
                Me.txtTrabajador.Focus()
                Me.txtTrabajador.Text = ""
                Me.lblTrabajador.Text = ""
                MessageBox.Show("La Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnAceptar.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a lookup seeded with the current text, with the code as the first column; on a
    ''' selection it fills both the code and the name.
    ''' </summary>
    Function Ayuda()
        row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(Me.dt, Me.txtTrabajador.Text, "Ayuda de Empledos", _
            "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")
        If Not row Is Nothing Then
            Me.txtTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM
            Me.lblTrabajador.Text = row("nombre_completo").TRIM

        End If
    End Function

    Public Function validaFechas() As Boolean
        ' Only a final date strictly earlier than the initial date fails; equal dates pass. On
        ' failure, the final date is reset to the current time.
        If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then
            Me.dtpFechaFinal.Focus()
            Me.dtpFechaFinal.Value = DateTime.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim row As DataRow
            Dim sHelp As String = "nombre_completo"
            ' Starts with empty search text and the name as the first column; only the code is
            ' copied back from the chosen row.
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(Me.dt, "", "Catálogo de Trabajadores", _
                sHelp, "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not row Is Nothing Then
                Me.txtTrabajador.Text = Trim(CType(row.Item("CLAVE_TRABAJADOR"), String))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub
End Class
