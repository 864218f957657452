' A Windows Forms user control whose constructor builds its child controls through the designer's
' InitializeComponent. It ties its own load, key and dispose events, the btnAdd, btnEdit and
' btnBorrar clicks and a grid's cell changes to handler methods through Handles clauses.
Namespace CAPTURAS
Partial Public Class CTRL_CATALOGO
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub CTRL_CATALOGO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    Private Sub CTRL_CATALOGO_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub
    Private Sub CTRL_CATALOGO_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
    End Sub

    ''' <summary>
    ''' Bound to the DataGrid member's CurrentCellChanged event, whatever the method name says.
    ''' </summary>
    Private Sub dgCatalogo_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid.CurrentCellChanged
    End Sub
End Class
End Namespace
