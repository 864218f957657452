' Lists the causes of separation from dbENC200 in a read-only grid and opens NC610010_01 modally
' to add or edit one. On load the grid style is built before the data is bound, because the
' style's mapping name "CAUSAS" must match the table name that Fill uses. Both dialogs get this
' form's adapter and DataSet objects, so they work on the same data the grid shows.
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ZALBENO.CALCULO.FINIQUITOS
Public Class NC610010
    Inherits System.Windows.Forms.Form

    ' *********************************************************************************
    ' * DATA ACCESS
    ' *********************************************************************************
    Private daCAUSAS As CLS_DATA
    Private dsCAUSAS As DataSet

    Private Sub NC610010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        GetCausasSeparacion_()
    End Sub

    Private Sub NC610010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub NC610010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The constructor with no argument is used for a new cause; the DataSet passed below
            ' is the same object the grid is bound to.
            Dim FCAU As New NC610010_01()

            FCAU.DataAdapterCausas = daCAUSAS
            FCAU.DataSetCausas = dsCAUSAS

            FCAU.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
            FCAU.Dispose()
        Catch ex As exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message())
        End Try
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim vNumDoc As String
            ' Reads index 1 of the current row, counted in the column order set by SetTableStyle_
            ' (NUM_DOC, Clave, Descripción).
            vNumDoc = dgCausas(dgCausas.CurrentRowIndex, 1)

            Dim FCU As New NC610010_01(vNumDoc.Trim())
            FCU.DataAdapterCausas = daCAUSAS
            FCU.DataSetCausas = dsCAUSAS

            FCU.ShowDialog()
            FCU.Dispose()
        Catch ex As exception
            MessageBox.Show("btnEditar_Click : " & ex.Message())
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose()
    End Sub

    Private Sub dgCausas_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgCausas.CurrentCellChanged
        Dim dgcCelda As DataGridCell
        ' Every cell change moves the current cell back to column 0 and highlights the whole row.
        dgcCelda.RowNumber = dgCausas.CurrentRowIndex
        dgcCelda.ColumnNumber = 0
        dgCausas.CurrentCell = dgcCelda
        dgCausas.Select(dgcCelda.RowNumber)
    End Sub

    Private Sub GetCausasSeparacion_()
        Try

            ' CVE_ENC is loaded but has no column style, so it never shows in the grid.
            Dim SQL_GET As String = "SELECT CVE_ENC, NUM_DOC, cve332 AS CLAVE_CAUSA, txt547 AS descripcion " & _
                                    "FROM dbENC200"

            daCAUSAS = New CLS_DATA()
            daCAUSAS.SetConnection_(gCONFIG.CONN_STRING_BOOK)
            daCAUSAS.SetDataAdapter_(SQL_GET)

            dsCAUSAS = New DataSet()
            daCAUSAS.DataAdapter.Fill(dsCAUSAS, "CAUSAS")
            ' Stops the grid from offering a blank row for new entries; new causes come only
            ' through NC610010_01.
            dsCAUSAS.Tables("CAUSAS").DefaultView.AllowNew = False
            dgCausas.DataSource = dsCAUSAS.Tables("CAUSAS")

            ' Row 0 is selected only when rows exist, because an empty table has no row 0.
            If dsCAUSAS.Tables("CAUSAS").Rows.Count > 0 Then
                dgCausas.Select(0)
            End If

        Catch ex As exception
            MessageBox.Show("GetCausasSeparacion_ : " & ex.Message())
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Try
            ' Uses the style already at index 0; if there is none, the exception goes to the
            ' message box.
            Dim tsCausas As DataGridTableStyle = dgCausas.TableStyles(0)
            tsCausas.MappingName = "CAUSAS"

            Dim bcColumna As New DataGridTextBoxColumn
            bcColumna.MappingName = "NUM_DOC"
            bcColumna.HeaderText = "NUM_DOC"
            ' A width of 0 hides NUM_DOC but keeps it first in the column order.
            bcColumna.Width = 0
            tsCausas.GridColumnStyles.Add(bcColumna)

            bcColumna = New DataGridTextBoxColumn
            bcColumna.MappingName = "CLAVE_CAUSA"
            bcColumna.HeaderText = "Clave"
            bcColumna.Width = 50
            tsCausas.GridColumnStyles.Add(bcColumna)

            bcColumna = New DataGridTextBoxColumn
            bcColumna.MappingName = "descripcion"
            bcColumna.HeaderText = "Descripción"
            bcColumna.Width = 580
            tsCausas.GridColumnStyles.Add(bcColumna)

            tsCausas.RowHeadersVisible = False
            tsCausas.ReadOnly = True

        Catch ex As exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message())
        End Try
    End Sub

End Class
End Namespace
