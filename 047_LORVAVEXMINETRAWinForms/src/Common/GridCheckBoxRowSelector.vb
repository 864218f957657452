Imports DevExpress.XtraGrid.Views.Grid

Namespace Common

    ''' <summary>
    ''' Selección de varios renglones de una rejilla (los recibos a exportar, cancelar, ...): la
    ''' vista pasa a selección múltiple de renglones completos y esta clase da cuántos y cuáles
    ''' renglones marcó el usuario, como DataRowView de su origen de datos.
    ''' </summary>
    Public Class GridCheckBoxRowSelector

        Private ReadOnly m_View As GridView

        Public Sub New(ByVal View As GridView)
            m_View = View
            m_View.OptionsSelection.MultiSelect = True
            Dim Rejilla As DevExpress.XtraGrid.GridControl = m_View.GridControl
            If Rejilla IsNot Nothing Then
                Rejilla.MultiSelect = True
                Rejilla.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            End If
        End Sub

        ''' <summary>Los renglones marcados, en el orden de la rejilla.</summary>
        Private Function RenglonesMarcados() As List(Of Integer)
            Dim Rejilla As DevExpress.XtraGrid.GridControl = m_View.GridControl
            If Rejilla Is Nothing Then Return New List(Of Integer)
            Return Rejilla.SelectedRows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Index).OrderBy(Function(i) i).ToList()
        End Function

        Public ReadOnly Property SelectedCount As Integer
            Get
                Return RenglonesMarcados().Count
            End Get
        End Property

        ''' <summary>El renglón marcado número Index (base 0) como DataRowView.</summary>
        Public Function GetSelectedRow(ByVal Index As Integer) As DataRowView
            Dim Renglon As Integer = RenglonesMarcados()(Index)
            Dim Elemento As Object = m_View.GridControl.Rows(Renglon).DataBoundItem
            If TypeOf Elemento Is DataRowView Then Return CType(Elemento, DataRowView)
            Dim Fila As DataRow = m_View.GetDataRow(Renglon)
            Return If(Fila Is Nothing, Nothing, Fila.Table.DefaultView(Fila.Table.Rows.IndexOf(Fila)))
        End Function

        Public Sub ClearSelection()
            m_View.GridControl?.ClearSelection()
        End Sub

        ''' <summary>True cuando están marcados todos los renglones (y hay alguno).</summary>
        Public ReadOnly Property IsSelectedAll As Boolean
            Get
                Dim Total As Integer = m_View.RowCount
                Return Total > 0 AndAlso SelectedCount = Total
            End Get
        End Property

    End Class

End Namespace
