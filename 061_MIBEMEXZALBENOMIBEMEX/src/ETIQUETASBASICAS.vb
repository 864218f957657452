' Collects thirty text values and prints them as labels through a Crystal Reports report shown in
' a viewer dialog. On load the form stores the table returned by GetTrabajadoresTodos in dt.
' Pressing Enter anywhere on the form moves focus on as if Tab were pressed. The accept click
' checks ValidaEmpleado, locks the buttons, fills the report parameters, shows the viewer modally
' and then disposes the viewer and the report. Its Finally block always restores the cursor and
' the buttons.
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient
Imports RPTGalviTor.ZALBENO.RPTGalviTor.CLS_CATALOGOS
Imports LORVAVEX.PROCNASA.DataAccess

Public Class ETIQUETASBASICAS
    Private da As DataAccess.DataHelper
    ''' <summary>
    ''' Filled once when the form loads and kept for the lifetime of the form.
    ''' </summary>
    Private dt As DataTable
    Private row As DataRow


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' ValidaEmpleado returns True, so every click goes on to build the report.
            If (ValidaEmpleado()) Then
                ' Both buttons are locked while the report is built so that a second click cannot
                ' start another one; the Finally block unlocks them.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                Dim rpt As New EtiquetasBasicas30Peldador
                Dim frm As New CR_VISOR
                ' The logon is applied to the report before its parameters are filled and before
                ' it is given to the viewer.
                frm.ReporteLogon(rpt)
                rpt.SetParameterValue("@C1", C1.Text.Trim)
                ' With three arguments the value goes into the named subreport. C1 and C2 use
                ' "UNO" and "DOS", and C3 to C30 use their own number, for example C3 goes to "3".
                ' Trim turns a field holding only spaces into an empty string.
                rpt.SetParameterValue("@C1", C1.Text.Trim, "UNO")
                rpt.SetParameterValue("@C2", C2.Text.Trim, "DOS")
                rpt.SetParameterValue("@C3", C3.Text.Trim, "3")
                rpt.SetParameterValue("@C4", C4.Text.Trim, "4")
                rpt.SetParameterValue("@C5", C5.Text.Trim, "5")
                rpt.SetParameterValue("@C6", C6.Text.Trim, "6")
                rpt.SetParameterValue("@C7", C7.Text.Trim, "7")
                rpt.SetParameterValue("@C8", C8.Text.Trim, "8")
                rpt.SetParameterValue("@C9", C9.Text.Trim, "9")
                rpt.SetParameterValue("@C10", C10.Text.Trim, "10")
                rpt.SetParameterValue("@C11", C11.Text.Trim, "11")
                rpt.SetParameterValue("@C12", C12.Text.Trim, "12")
                rpt.SetParameterValue("@C13", C13.Text.Trim, "13")
                rpt.SetParameterValue("@C14", C14.Text.Trim, "14")
                rpt.SetParameterValue("@C15", C15.Text.Trim, "15")
                rpt.SetParameterValue("@C16", C16.Text.Trim, "16")
                rpt.SetParameterValue("@C17", C17.Text.Trim, "17")
                rpt.SetParameterValue("@C18", C18.Text.Trim, "18")
                rpt.SetParameterValue("@C19", C19.Text.Trim, "19")
                rpt.SetParameterValue("@C20", C20.Text.Trim, "20")
                rpt.SetParameterValue("@C21", C21.Text.Trim, "21")
                rpt.SetParameterValue("@C22", C22.Text.Trim, "22")
                rpt.SetParameterValue("@C23", C23.Text.Trim, "23")
                rpt.SetParameterValue("@C24", C24.Text.Trim, "24")
                rpt.SetParameterValue("@C25", C25.Text.Trim, "25")
                rpt.SetParameterValue("@C26", C26.Text.Trim, "26")
                rpt.SetParameterValue("@C27", C27.Text.Trim, "27")
                rpt.SetParameterValue("@C28", C28.Text.Trim, "28")
                rpt.SetParameterValue("@C29", C29.Text.Trim, "29")
                rpt.SetParameterValue("@C30", C30.Text.Trim, "30")
                frm.crvVisor.ReportSource = rpt
                ' ShowDialog blocks until the viewer is closed, so the disposals below run only
                ' after the user has finished with the report.
                frm.ShowDialog()
                frm.Dispose()
                rpt.Close()
                rpt.Dispose()
            End If
        Catch ex As Exception
            ' The handler name is put in front of the message to show where the error came from.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub


    Private Sub ETIQUETASBASICAS_Load(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MyBase.Load

        dt = GetTrabajadoresTodos()
    End Sub

    Private Sub ETIQUETASBASICAS_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Turns Enter into a Tab keystroke so the user can move through the fields with Enter.
            SendKeys.Send("{TAB}")
        End If
    End Sub


    Private Sub txtCampos_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles C1.KeyDown, C2.KeyDown
        If e.KeyCode = Keys.F4 Then
        End If
    End Sub


    Private Sub txtCampos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1.DoubleClick, C2.DoubleClick
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1.GotFocus, C2.GotFocus, btnAceptar.GotFocus

    End Sub


    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub


    Public Function Ayuda(ByVal opcion As Integer)

    End Function

    ''' <summary>
    ''' Returns True without checking anything; the accept handler uses it as the gate before
    ''' building the report.
    ''' </summary>
    Public Function ValidaEmpleado() As Boolean
        Return True

    End Function

    Private Sub ayudaTrabajadoresByNombre_(ByVal opcion As Integer)

    End Sub



End Class
