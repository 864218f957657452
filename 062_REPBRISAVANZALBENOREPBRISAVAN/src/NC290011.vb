' Lets the user pick a worker by key and then opens a report filtered to that worker. The full
' worker table is loaded once when the form loads, and both typed keys and the lookup dialog are
' resolved against that in-memory table. The lcontinua flag keeps LostFocus validation from firing
' while the lookup dialog has focus. The report button builds the report, logs it on, sets its
' parameter and shows it in a modal viewer, then releases both objects.
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA

Public Class NC290011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' All workers, filled in Load. Both the LostFocus check and the F4/double-click help read this
    ''' table instead of querying the database again.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    ''' <summary>
    ''' False only while the lookup dialog is open. Opening the dialog takes focus from the key box,
    ''' and without this flag LostFocus would validate a half-typed key.
    ''' </summary>
    Private lcontinua As Boolean = True

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub NC290010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtTRABAJADORES = GetTrabajadoresTodos()
    End Sub

    Private Sub NC290010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter acts like Tab, so pressing Enter in the key box moves focus away and runs the
            ' LostFocus validation.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lcontinua = False
            ayudaTrabajadores_()
            lcontinua = True
        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lcontinua = False
        ayudaTrabajadores_()
        lcontinua = True
    End Sub

    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            If lcontinua Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then
                    ' Quotes are doubled so the Select filter stays well formed, e.g. a key of A'B
                    ' becomes CLAVE_TRABAJADOR ='A''B'. An empty box skips the lookup and leaves
                    ' the name label as it was.
                    Dim lrow() As DataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR ='" & txtClaveTrabajador.Text.Trim.Replace("'", "''") & "'")
                    If lrow.Length > 0 Then
                        lblNombre.Text = Trim(lrow(0).Item("nombre_completo"))
                    Else
                        MessageBox.Show("La clave de trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveTrabajador.Text = ""
                        lblNombre.Text = ""
                        ' An unknown key clears both fields and returns focus, so the user must
                        ' retype before moving on.
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim lReporte As NC290011_R = Nothing
        Dim lForma As CR_VISOR = Nothing
        Try
            ' The buttons stay disabled while the report is built and viewed. Finally re-enables
            ' them and disposes the viewer and report, whether the dialog closed normally or
            ' threw.
            btnReporte.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            lReporte = New NC290011_R
            lForma = New CR_VISOR
            lForma.ReporteLogon(lReporte)
            ' The box text is passed as it stands, trimmed and possibly empty.
            lReporte.SetParameterValue("@CLAVE_TRABAJADOR", txtClaveTrabajador.Text.Trim)

            lForma.crvVisor.ReportSource = lReporte
            lForma.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
            If Not lForma Is Nothing Then lForma.Dispose()
            If Not lReporte Is Nothing Then
                lReporte.Close()
                lReporte.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Public Sub ayudaTrabajadores_()
        Try
            ' Shows the lookup over dtTRABAJADORES, seeded with the current text, and returns the
            ' chosen row. The trailing empty strings leave the extra column slots unused.
            Dim lrow As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, txtClaveTrabajador.Text.Trim, "Trabajadores con Cursos Tomados", _
                        "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            ' Nothing means the user picked no row, so the fields are left untouched.
            If Not lrow Is Nothing Then
                txtClaveTrabajador.Text = Trim(lrow.Item("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(lrow.Item("nombre_completo"))
                txtClaveTrabajador.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

End Class
