' Lets the user choose an Excel file and load it through CLS_VISORSATNOMINA_BAL.GetDataExcel.
' Browsing only fills the path box, and loading reads the path back from that box. A path typed by
' hand is therefore treated the same as one picked in the dialog. Success and failure are both
' reported in message boxes.
Imports GarreVel.BusinessLayer

Namespace Forms

    ''' <summary>
    ''' "Carga Excel Visor SAT" (opción AAJ del menú).
    ''' Pide el archivo Excel que se descarga del visor de nómina del SAT y lo carga en los libros del visor
    ''' (CLS_VISORSATNOMINA_BAL.GetDataExcel).
    ''' </summary>
    Public Class xINC180010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly txtArchivo As New TextBox With {.Width = 420}
        ''' <summary>
        ''' WithEvents is required so the Handles clauses below can attach the click handlers.
        ''' </summary>
        Private WithEvents btnBuscar As New Button With {.Text = "...", .AutoSize = True}
        Private WithEvents btnCargar As New Button With {.Text = "Cargar", .AutoSize = True}

        Public Sub New()
            MyBase.New()
            Text = "Carga Excel Visor SAT"
            FormNameBarStaticItem.Caption = "xINC180010"
            ' The panel is docked to the top and sizes itself, so the label, path box and both
            ' buttons sit in one row in the order they are added.
            Dim Filtros As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            Filtros.Controls.AddRange(New Control() {New Label With {.Text = "Archivo", .AutoSize = True}, txtArchivo, btnBuscar, btnCargar})
            ClientPanel.Controls.Add(Filtros)
        End Sub

        Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
            Using Dialogo As New OpenFileDialog With {.Filter = "Excel (*.xls;*.xlsx)|*.xls;*.xlsx"}
                ' A cancelled dialog leaves any earlier path in the box unchanged.
                If Dialogo.ShowDialog() = DialogResult.OK Then txtArchivo.Text = Dialogo.FileName
            End Using
        End Sub

        Private Sub btnCargar_Click(sender As Object, e As EventArgs) Handles btnCargar.Click
            ' File.Exists returns False for empty text, a directory or a missing file, so the load
            ' is never attempted without an existing file.
            If Not IO.File.Exists(txtArchivo.Text) Then
                MessageBox.Show("Seleccione el archivo Excel del visor", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Try
                Cursor = Cursors.WaitCursor
                Call New CLS_VISORSATNOMINA_BAL().GetDataExcel(txtArchivo.Text)
                MessageBox.Show("Proceso finalizado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Restoring the cursor in Finally means an exception from GetDataExcel, already
                ' shown above, never leaves the wait cursor on.
                Cursor = Cursors.Default
            End Try
        End Sub

    End Class
End Namespace
