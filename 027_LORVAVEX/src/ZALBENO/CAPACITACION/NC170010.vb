' A form that collects a year, a company representative, a place and a list date, and shows a
' report built from them in a modal viewer. The year box filters each key press through
' NumerosAnios, so only digits that extend a valid year prefix get in. When Reporte is clicked,
' validaAnio must pass before the report is logged on, given its four parameters and shown.
Namespace ZALBENO.CAPACITACION
Public Class NC170010

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub NC170010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Starting with the current four-digit year lets validaAnio pass without any typing.
        txtAnio.Text = CStr(Date.Now.Year)
        dtpFecha.Value = Date.Now
    End Sub

    Private Sub NC170010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, the same as Tab.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim Cadena As String = ""
        Try
            If validaAnio() = True Then
                ' Both buttons stay disabled while the report is built. The Finally block turns
                ' them back on after success, after an exception, or after validation fails.
                Me.btnReporte.Enabled = False
                Me.btnCancelar.Enabled = False
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim cryRpt As New LORVAVEX.NC170010_R

                Dim visor As New CR_VISOR
                ' Logon is applied to the report before its parameters are set and before it is
                ' given to the viewer.
                Call visor.ReporteLogon(cryRpt)

                'PARAMETROS
                cryRpt.SetParameterValue("@anio", txtAnio.Text.Trim)
                cryRpt.SetParameterValue("@RepEmpresa", txtRepEmpresa.Text.Trim)
                cryRpt.SetParameterValue("@Lugar", txtLugar.Text.Trim)
                cryRpt.SetParameterValue("@FechaLista", dtpFecha.Value)

                visor.crvVisor.ReportSource = cryRpt
                ' ShowDialog blocks, so the viewer and report are disposed only after the user
                ' closes the viewer.
                visor.ShowDialog()
                visor.Dispose()
                cryRpt.Dispose()
            End If
        Catch ex As Exception
            ' Exceptions are shown with the method name as a prefix and are not rethrown.
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Me.btnReporte.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Only year digits can be typed: the first must be 1 or 2, then "19" allows 7-9 and "20"
    ''' allows any digit, so typed years run 1970-2099. Any other current text leaves vld empty, so
    ''' only backspace passes.
    ''' </summary>
    Private Sub txtAnio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnio.KeyPress
        Dim respuesta As Short
        Dim vld As String
        Select Case txtAnio.Text.Length
            Case Is = 0
                vld = "12"
            Case Is = 1
                If Me.txtAnio.Text = "1" Then
                    vld = "9"
                ElseIf Me.txtAnio.Text = "2" Then
                    vld = "0"
                End If
            Case Is = 2
                If Me.txtAnio.Text = "19" Then
                    vld = "789"
                ElseIf Me.txtAnio.Text.Length = 2 And Me.txtAnio.Text = "20" Then
                    vld = "1234567890"
                End If
            Case Is = 3
                vld = "1234567890"
        End Select
        respuesta = CShort(Asc(e.KeyChar))
        respuesta = NumerosAnios(respuesta, DirectCast(sender, System.Windows.Forms.TextBox).Text, vld)
        If respuesta = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the key code to accept the key, or 0 to reject it. For example, with "19" typed, the
    ''' key '5' is not found in "789", so it returns 0 and KeyPress marks the key handled.
    ''' </summary>
    Public Function NumerosAnios(ByVal KeyAscii As Short, ByVal texto As String, ByVal anio As String) As Short
        ' Backspace (code 8) is accepted before the allowed set is checked, so deleting always
        ' works.
        If KeyAscii = 8 Then
            Return KeyAscii
        End If

        If InStr(anio, Chr(KeyAscii)) = 0 Then
            Return 0
        End If
        Return KeyAscii
    End Function

    ''' <summary>
    ''' Checks only that the text is present and four characters long. For example, "197" is
    ''' rejected as badly captured, and focus returns to the box before the message appears.
    ''' </summary>
    Public Function validaAnio() As Boolean
        If txtAnio.Text = String.Empty Then
            txtAnio.Focus()
            MessageBox.Show("Necesita capturar el año a Consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf txtAnio.Text.Length < 4 Then
            txtAnio.Focus()
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function
End Class
End Namespace
