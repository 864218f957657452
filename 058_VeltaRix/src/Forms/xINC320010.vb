Imports GarreVel.BusinessLayer

Namespace Forms

    ''' <summary>
    ''' "Conceptos Visor" (opción AEA del menú).
    ''' Lista las reglas de conceptos del visor (ReglasConceptosVisor_BAL.All); doble clic en una abre su
    ''' editor xINC330010 (045) con su clave y, al cerrarlo, la lista se vuelve a leer.
    ''' </summary>
    Public Class xINC320010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents GridReglas As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}

        Public Sub New()
            MyBase.New()
            Text = "Conceptos Visor"
            FormNameBarStaticItem.Caption = "xINC320010"
            ClientPanel.Controls.Add(GridReglas)
        End Sub

        Private Sub CargaReglas()
            Try
                GridReglas.DataSource = New ReglasConceptosVisor_BAL().All()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub xINC320010_Load(sender As Object, e As EventArgs) Handles Me.Load
            CargaReglas()
        End Sub

        Private Sub GridReglas_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridReglas.CellDoubleClick
            If e.RowIndex < 0 OrElse Not GridReglas.Columns.Contains("Clave") Then Return
            Using Editor As New xINC330010 With {.ClaveConcepto = GridReglas.Rows(e.RowIndex).Cells("Clave").Value.ToString}
                Editor.ShowDialog()
            End Using
            CargaReglas()
        End Sub

    End Class
End Namespace
