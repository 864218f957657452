' Shows the rows of dtRes in a grid, and lets the user open the stored XML for the selected row or
' export the grid to Excel. The caller sets dtRes, Anio and TipoConcepto before the form loads.
' Double-clicking a row and BarButtonItem1 both run loadxml, which looks up the XML by the focused
' row's UUID and by Anio, then shows it in a modal xINC470010 dialog.
Imports System.Linq
Imports GarreVel.BusinessLayer
Imports GarreVel.BusinessComponent
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes


Public Class xINC440010


    Private ReciboBAL As CLS_ReciboNomina_BAL

    Public Property dtRes As DataTable
    Public Property Anio As Integer
    Public Property TipoConcepto As Integer

    Public Sub loadxml()
        Try
            Dim xmlstring As String = String.Empty

            ReciboBAL = New CLS_ReciboNomina_BAL()
            ' loadxml does nothing when dtRes is empty, so nothing can be opened until data has
            ' been passed in.
            If (dtRes IsNot Nothing AndAlso dtRes.Rows.Count > 0) Then

                Dim focusedRowHandle = GridViewXMLxEmp.FocusedRowHandle
                Dim xStrUUIDString As String = GridViewXMLxEmp.GetRowCellValue(focusedRowHandle, "UUID")


                ' If the lookup returns no rows, xmlstring stays empty and the dialog still opens,
                ' with only the UUID filled in.
                Dim dt = ReciboBAL.getXMLPorEmpleado("", Anio, xStrUUIDString)

                If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                    xmlstring = dt(0)("XMLSAT")

                End If

                ' Using disposes the dialog once ShowDialog returns.
                Using xform = New xINC470010 With {.xmlString = xmlstring, .UUIDString = xStrUUIDString}
                    xform.ShowDialog()
                End Using

            End If

        Catch ex As Exception

            MessageBox.Show($"loadxml: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
    End Sub

    Private Sub xINC440010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Text = "XML por Usuario"
            FormNameBarStaticItem.Caption = "xINC440010"

            If (dtRes IsNot Nothing AndAlso dtRes.Rows.Count > 0) Then
                GridControlXMLxEmp.DataSource = dtRes
                Me.GridViewXMLxEmp.BestFitColumns()

                ' Columns(14) is the fifteenth column by zero-based index, so hiding the right
                ' column depends on the column order of dtRes.
                If TipoConcepto < 0 Then
                    GridViewXMLxEmp.Columns(14).Visible = False
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        loadxml()
    End Sub

    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        Try
            ' The flag blocks a second export while one is running, and Finally restores the flag
            ' and the cursor even when the export throws.
            If bEnableEvents Then
                bEnableEvents = False
                Cursor = Cursors.WaitCursor
                If (GridViewXMLxEmp.RowCount > 0) Then

                    CLS_Excel.ExportAndOpenExcelFile(GridControlXMLxEmp)

                Else

                    MessageBox.Show("No se encontraron registros para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If

            End If

        Catch ex As Exception

            MessageBox.Show($"BarButtonItem2_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub GridViewXMLxEmp_DoubleClick(sender As Object, e As EventArgs) Handles GridViewXMLxEmp.DoubleClick
        loadxml()
    End Sub
End Class
