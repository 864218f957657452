' Shows a report in a viewer on this form, optionally limited to a range of keys, and releases the
' report when the form is disposed. Load keeps the report in rptReporte so the Disposed handler
' can close it later.
Namespace ESPIRIT.CALCULO
Public Class NR100010
    Inherits System.Windows.Forms.Form
    Public ClaveIni As String
    Public ClaveFin As String
    Public Reporte As String
    Private rptReporte As LORVAVEX.RPT_RECIBO_ClaveTrabajador

    Private Sub NR100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim na_rpt_reportes As New LORVAVEX.RPT_RECIBO_ClaveTrabajador
            rptReporte = na_rpt_reportes

            na_rpt_reportes.SetDatabaseLogon("<DB_USER>", "<DB_PASSWORD>")
            ' The filter applies only when both bounds are non-empty. Otherwise the report runs
            ' with its own selection.
            If ClaveIni <> "" And ClaveFin <> "" Then
                ' Doubling quotes keeps a key such as O'B inside the literal as 'O''B'. Both
                ' bounds are inclusive, and rows must also have cve343 = 'Si'.
                na_rpt_reportes.RecordSelectionFormula = "{dbENC77.cve107} >= '" & Replace(ClaveIni, "'", "''") & "' AND {dbENC77.cve107} <= '" & Replace(ClaveFin, "'", "''") & "' AND {dbENC77.cve343} = 'Si'"
            End If

            crvReporte.ReportSource = na_rpt_reportes

        Catch ex As Exception

            MessageBox.Show("NR100010_Load: " & ex.Message)

        End Try

    End Sub

    Private Sub NR100010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub btnRegresar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegresar.Click
        ' Disposing raises Disposed, which closes the report.
        Me.Dispose(True)
    End Sub

    Private Sub NR100010_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' This is Nothing if construction failed in Load.
        If rptReporte IsNot Nothing Then
            rptReporte.Close()
            rptReporte.Dispose()
            rptReporte = Nothing
        End If
    End Sub
End Class
End Namespace
