Namespace eBook.Forms

    ''' <summary>
    ''' Árbol de los tableros de control (botón Arbol de xEBC360011): las carpetas con lo que contienen, desde la raíz
    ''' (MENU20 = 0), carpetas primero y cada grupo por nombre, de la tabla TABLEROS que le pasa la lista.
    ''' </summary>
    Public Class xEBC420011
        Inherits eBookGeneralRibbonForm

        Public Property TABLEROS As DataTable

        Private ReadOnly Arbol As New TreeView With {.Dock = DockStyle.Fill}
        Private ReadOnly BotonCerrar As New Button With {.Text = "Cerrar", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

        Public Sub New()
            MyBase.New()
            Name = "xEBC420011"
            Text = "Arbol de Tableros de Control"
            FormNameBarStaticItem.Caption = Name
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(420, 460)
            ClientPanel.Controls.Add(Arbol)
            ClientPanel.Controls.Add(BotonCerrar)
            CancelButton = BotonCerrar
        End Sub

        Private Sub xEBC420011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Try
                Arbol.Nodes.Clear()
                If TABLEROS IsNot Nothing Then Agrega(Arbol.Nodes, 0, New HashSet(Of Integer))
                Arbol.ExpandAll()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>Agrega los elementos de la carpeta y, bajo cada carpeta, los suyos (Vistas evita ciclos).</summary>
        Private Sub Agrega(ByVal Nodos As TreeNodeCollection, ByVal Carpeta As Integer, ByVal Vistas As HashSet(Of Integer))
            If Not Vistas.Add(Carpeta) Then Exit Sub
            For Each dr As DataRow In TABLEROS.Select("MENU20 = " & Carpeta, "FORREP20, NOMBRE20")
                Dim Nodo As TreeNode = Nodos.Add(dr("NOMBRE20").ToString.Trim)
                Nodo.Tag = dr("ID")
                If dr("FORREP20").ToString.Trim = "M" Then Agrega(Nodo.Nodes, CInt(dr("ID")), Vistas)
            Next
        End Sub

    End Class

End Namespace
