Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Namespace eBook.Forms

    ''' <summary>
    ''' Muestra un tablero de control (DashBoardId; lo abre xEBC360011 en modo de consulta): corre su reporte y enseña
    ''' el primer nivel, los grupos de la primera columna de niveles con cuántos registros tienen y la suma de sus
    ''' datos. Doble clic en un grupo baja al nivel siguiente dentro de él; pasado el último nivel se ven los registros.
    ''' Regresar sube un nivel.
    ''' </summary>
    Public Class EC340020
        Inherits eBookGeneralRibbonForm

        Public Property DashBoardId As Integer

        Protected Tablero As CLS_TABLEROCONTROL
        Private Datos As DataTable
        Private ReadOnly Filtros As New List(Of KeyValuePair(Of String, Object))

        Protected ReadOnly PanelBotones As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
        Private ReadOnly EtiquetaRuta As New Label With {.AutoSize = True, .Margin = New Padding(3, 8, 3, 3)}
        Private WithEvents BotonRegresar As New Button With {.Text = "Regresar", .Width = 85}
        Private ReadOnly BotonCerrar As New Button With {.Text = "Cerrar", .Width = 85, .DialogResult = DialogResult.Cancel}
        Private WithEvents Rejilla As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                                            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

        Public Sub New()
            MyBase.New()
            Name = "EC340020"
            Text = "Tablero de Control"
            FormNameBarStaticItem.Caption = Name
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(640, 440)
            PanelBotones.Controls.Add(BotonRegresar)
            PanelBotones.Controls.Add(BotonCerrar)
            PanelBotones.Controls.Add(EtiquetaRuta)
            CancelButton = BotonCerrar
            ClientPanel.Controls.Add(Rejilla)
            ClientPanel.Controls.Add(PanelBotones)
        End Sub

        Private Sub EC340020_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Carga()
        End Sub

        ''' <summary>Lee el tablero, corre su reporte y muestra su primer nivel.</summary>
        Protected Sub Carga()
            Try
                Tablero = New CLS_TABLEROCONTROL(DashBoardId, True)
                Text = Tablero.Nombre
                Datos = Tablero.GetData()
                Filtros.Clear()
                Muestra()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub Muestra()
            Rejilla.DataSource = Tablero.Agrupa(Datos, Filtros)
            EtiquetaRuta.Text = String.Join(" > ", Filtros.Select(Function(f) String.Format("{0} = {1}", f.Key, f.Value)))
        End Sub

        Private Sub Rejilla_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Rejilla.CellDoubleClick
            Try
                Dim Niveles As List(Of String) = CLS_TABLEROCONTROL.Columnas(Tablero.Niveles)
                If e.RowIndex < 0 OrElse Filtros.Count >= Niveles.Count Then Exit Sub
                Dim Nivel As String = Niveles(Filtros.Count)
                Filtros.Add(New KeyValuePair(Of String, Object)(Nivel, CType(Rejilla.Rows(e.RowIndex).DataBoundItem, DataRowView).Row(Nivel)))
                Muestra()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub BotonRegresar_Click(sender As Object, e As EventArgs) Handles BotonRegresar.Click
            If Filtros.Count = 0 Then Exit Sub
            Filtros.RemoveAt(Filtros.Count - 1)
            Muestra()
        End Sub

    End Class

End Namespace
