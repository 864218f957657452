' Lets the user pick one installation project. On load it reads the project list through
' CLS_Project.DeserializeProjects, keeps that list in Proyectos, and copies each entry's Id,
' configuration name and folder into a DataTable that a read-only grid displays. Aceptar, Enter or
' a double-click on a data row all go through Elegir, which maps the current grid row back to its
' list entry, stores it in ProjectInfo and closes with OK. Cancelar or Esc closes with Cancel and
' leaves ProjectInfo untouched.
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

Namespace CHK_NET.Forms

    ''' <summary>
    ''' Selector de proyecto (instalación): lista los proyectos de Projects.xml (CLS_Project) y, con
    ''' Aceptar o doble clic, deja el elegido en ProjectInfo y cierra con DialogResult.OK.
    ''' </summary>
    Public Class xCNC120011
        Inherits DevExpress.XtraEditors.XtraForm

        ''' <summary>
        ''' Read-only with single full-row selection, so CurrentRow identifies exactly one project.
        ''' </summary>
        Private WithEvents GridProyectos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .RowHeadersVisible = False}
        Private WithEvents SimpleButtonAceptar As New DevExpress.XtraEditors.SimpleButton With {.Text = "Aceptar", .Dock = DockStyle.Right, .Width = 90}
        Private WithEvents SimpleButtonCancelar As New DevExpress.XtraEditors.SimpleButton With {.Text = "Cancelar", .Dock = DockStyle.Right, .Width = 90, .DialogResult = DialogResult.Cancel}
        Private ReadOnly PanelBotones As New Panel With {.Dock = DockStyle.Bottom, .Height = 32, .Padding = New Padding(4)}
        ''' <summary>
        ''' Stays Nothing if loading failed, which Elegir checks before indexing.
        ''' </summary>
        Private Proyectos As List(Of CLS_ProjectInfo)

        ''' <summary>El proyecto elegido; Nothing si no se eligió ninguno.</summary>
        Public Property ProjectInfo As CLS_ProjectInfo

        Public Sub New()
            Text = "Proyectos"
            Name = "xCNC120011"
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(480, 300)
            PanelBotones.Controls.Add(SimpleButtonAceptar)
            PanelBotones.Controls.Add(SimpleButtonCancelar)
            Controls.Add(GridProyectos)
            Controls.Add(PanelBotones)
            AcceptButton = SimpleButtonAceptar
            CancelButton = SimpleButtonCancelar
        End Sub

        Private Sub xCNC120011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Try
                ' Any failure while reading or filling is only reported in a message box; the grid
                ' stays empty and the form stays open.
                Proyectos = New CLS_Project().DeserializeProjects()
                Dim Tabla As New DataTable
                Tabla.Columns.Add("Id", GetType(Integer))
                Tabla.Columns.Add("Configuracion", GetType(String))
                Tabla.Columns.Add("Carpeta", GetType(String))
                For Each Proyecto As CLS_ProjectInfo In Proyectos
                    ' Rows are added in list order, so a row's index in the table equals its
                    ' project's index in Proyectos.
                    Tabla.Rows.Add(Proyecto.Id, Proyecto.ConfigurationName, Proyecto.Directory)
                Next
                GridProyectos.DataSource = Tabla
            Catch ex As Exception
                MessageBox.Show(String.Format("xCNC120011_Load: {0}", ex.Message))
            End Try
        End Sub

        Private Sub Elegir()
            ' With no current row or no loaded list, the dialog stays open without a result.
            If GridProyectos.CurrentRow Is Nothing OrElse Proyectos Is Nothing Then Exit Sub
            ProjectInfo = Proyectos(GridProyectos.CurrentRow.Index)
            ' Setting DialogResult on a modal form already ends ShowDialog; Close also ends a form
            ' that was shown modelessly.
            DialogResult = DialogResult.OK
            Close()
        End Sub

        Private Sub SimpleButtonAceptar_Click(sender As Object, e As EventArgs) Handles SimpleButtonAceptar.Click
            Elegir()
        End Sub

        Private Sub GridProyectos_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridProyectos.CellDoubleClick
            ' RowIndex is -1 for the column header, so double-clicking a header does not choose a
            ' project.
            If e.RowIndex >= 0 Then Elegir()
        End Sub

    End Class

End Namespace
