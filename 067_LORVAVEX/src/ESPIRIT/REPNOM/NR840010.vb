' Lets the user pick an employee key, checks that it exists in the database and then opens a
' receipt report filtered to that employee. The employee catalog is loaded once into dt when the
' form loads, and the F4 and double-click lookups search that cached table. Pressing Accept runs
' ValidaEmpleado, which queries the database directly and fills the name label, before the report
' viewer opens as a modal dialog.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient

Namespace ESPIRIT.REPNOM
Public Class NR840010
    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Both buttons are disabled while the report is built so it cannot be started twice, and
    ''' Finally re-enables them whether validation fails, the report throws or the viewer closes.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If ValidaEmpleado() = True Then

                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                ''----aquí va el proceso y abre el reporte
                Dim reporteSeleccionado As New RPT_RECIBO_ClaveTrabajador
                Dim objeto As New CR_VISOR
                objeto.ReporteLogon(reporteSeleccionado)
                ' The filter is applied before the report is handed to the viewer, so it opens
                ' already limited to rows whose cve107 equals the trimmed key.
                reporteSeleccionado.RecordSelectionFormula = "{dbENC77.cve107}='" & txtTrabajador.Text.Trim() & "'"
                objeto.crvVisor.ReportSource = reporteSeleccionado
                ' ShowDialog blocks until the viewer closes, so the Finally block runs only after
                ' that.
                objeto.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR840010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTrabajador.Text = ""

        ' The catalog is read once here, so employees added while the form stays open will not
        ' appear in the lookups.
        dt = CLS_CATALOGOS.GetTrabajadoresTodos()

    End Sub

    Private Sub txtTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTrabajadoresByNombre_()
        End If
    End Sub

    Private Sub txtTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.DoubleClick
        ayudaTrabajadoresByNombre_()
    End Sub
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrabajador.GotFocus, btnAceptar.GotFocus
        If sender Is txtTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Empleados"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Opens the lookup pre-filtered by the text already typed, fills both the key and the name,
    ''' then moves focus to Accept.
    ''' </summary>
    Function Ayuda()
        row = ayudaF4x_(dt, txtTrabajador.Text, "Ayuda de Empledos", "CLAVE_TRABAJADOR", "Clave Trabajador", "nombre_completo", "Nombre Trabajador", "", "", "", "")
        If Not row Is Nothing Then
            txtTrabajador.Text = row("CLAVE_TRABAJADOR").TRIM
            lblTrabajador.Text = row("nombre_completo").TRIM
            btnAceptar.Focus()
        End If
    End Function

    ''' <summary>
    ''' The empty check compares the untrimmed text, so a key of spaces passes it and is queried as
    ''' an empty string. Apostrophes are doubled, so O'Neil becomes 'O''Neil' in the query.
    ''' </summary>
    Function ValidaEmpleado() As Boolean
        If txtTrabajador.Text = String.Empty Then
            txtTrabajador.Focus()
            MessageBox.Show("Necesita capturar la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            lblTrabajador.Text = ""
            Return False
        Else
            'consulta en la BD
            Dim dtTrabajador As DataTable = SqlHelper.ExecuteDatatable("select txt91, txt92, txt93 from dbenc77 where cve107 = '" & txtTrabajador.Text.Trim().Replace("'", "''") & "'", gCONFIG.CONN_STRING_BOOK)
            If dtTrabajador.Rows.Count = 0 Then
                txtTrabajador.Focus()
                MessageBox.Show("La clave del Trabajador no existe o no se encuentra activo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' The unknown key is cleared so the user has to enter it again.
                txtTrabajador.Text = ""
                lblTrabajador.Text = ""
                Return False
            Else
                lblTrabajador.Text = dtTrabajador.Rows(0)("txt91").TRIM & " " & dtTrabajador.Rows(0)("txt92").TRIM & " " & dtTrabajador.Rows(0)("txt93").TRIM
                Return True
            End If
        End If
    End Function

    Private Sub NR840010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same way Tab does.
            ProcessTabKey(True)
        End If
    End Sub


    Private Sub ayudaTrabajadoresByNombre_()
        Try
            ' Searches by name first, with the key as the second column, and always starts
            ' unfiltered.
            Dim row As DataRow = ayudaF4x_(dt, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not row Is Nothing Then
                ' Only the key is filled here, and the name label is set later by ValidaEmpleado
                ' when Accept is pressed.
                txtTrabajador.Text = Trim(row("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
