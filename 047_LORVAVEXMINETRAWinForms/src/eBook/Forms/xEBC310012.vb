' Edits one comma-separated column list of a dashboard: its levels when the constructor gets 1,
' its data otherwise. On load it reads the dashboard, puts the columns it already has into the
' list, and offers the report's columns in the combo, only numeric ones for data. Agregar, Quitar
' and Subir edit the list, and Aceptar joins it back into Niveles or Datos and saves. IdTablero
' and AdvancedMode must be set before the form loads.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Namespace eBook.Forms

    ''' <summary>
    ''' Columnas de un tablero de control (lo abre xEBC360011 para el tablero IdTablero): con Tipo 1 sus niveles,
    ''' las columnas del reporte por las que se agrupa en orden; con Tipo 2 sus datos, las columnas numéricas que se
    ''' suman en cada grupo. Las columnas se escogen de las que da el reporte del tablero; en AdvancedMode también se
    ''' pueden escribir.
    ''' </summary>
    Public Class xEBC310012
        Inherits eBookGeneralRibbonForm

        Public Property IdTablero As Integer
        Public Property AdvancedMode As Boolean

        ''' <summary>
        ''' Fixed at construction. Any value other than 1 is treated as data, in the title, on load
        ''' and on save.
        ''' </summary>
        Private ReadOnly Tipo As Integer
        Private Tablero As CLS_TABLEROCONTROL

        Private ReadOnly ComboColumna As New ComboBox With {.Location = New Point(12, 12), .Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly ListaColumnas As New ListBox With {.Location = New Point(12, 42), .Size = New Size(220, 150)}
        Private WithEvents BotonAgregar As New Button With {.Text = "Agregar", .Location = New Point(240, 10), .Width = 85}
        Private WithEvents BotonQuitar As New Button With {.Text = "Quitar", .Location = New Point(240, 42), .Width = 85}
        Private WithEvents BotonSubir As New Button With {.Text = "Subir", .Location = New Point(240, 72), .Width = 85}
        Private WithEvents BotonAceptar As New Button With {.Text = "Aceptar", .Location = New Point(240, 136), .Width = 85}
        Private WithEvents BotonCancelar As New Button With {.Text = "Cancelar", .Location = New Point(240, 168), .Width = 85, .DialogResult = DialogResult.Cancel}

        Public Sub New(ByVal Tipo As Integer)
            MyBase.New()
            Me.Tipo = Tipo
            Name = "xEBC310012"
            Text = If(Tipo = 1, "Niveles del Tablero", "Datos del Tablero")
            FormNameBarStaticItem.Caption = Name
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(340, 260)
            ClientPanel.Controls.AddRange(New Control() {ComboColumna, ListaColumnas, BotonAgregar, BotonQuitar, BotonSubir, BotonAceptar, BotonCancelar})
            CancelButton = BotonCancelar
        End Sub

        Private Sub xEBC310012_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Try
                ' DropDown lets the user type a name that the report does not offer. Agregar reads
                ' the combo's Text, so typed names are accepted.
                If AdvancedMode Then ComboColumna.DropDownStyle = ComboBoxStyle.DropDown
                Tablero = New CLS_TABLEROCONTROL(IdTablero, True)
                ' Loaded first so the stored order is shown unchanged.
                ListaColumnas.Items.AddRange(CLS_TABLEROCONTROL.Columnas(If(Tipo = 1, Tablero.Niveles, Tablero.Datos)).ToArray())
                For Each Columna As DataColumn In Tablero.GetData().Columns
                    ' Levels accept any column. Data accept only these numeric types, so a Decimal
                    ' amount is offered but a String or DateTime column is not.
                    If Tipo = 1 OrElse {GetType(Decimal), GetType(Double), GetType(Single), GetType(Integer), GetType(Long), GetType(Short)}.Contains(Columna.DataType) Then
                        ComboColumna.Items.Add(Columna.ColumnName)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub BotonAgregar_Click(sender As Object, e As EventArgs) Handles BotonAgregar.Click
            Dim Columna As String = ComboColumna.Text.Trim
            ' The name is trimmed and blanks are ignored. Contains compares exact strings, so
            ' "Monto" and "monto" would both be added.
            If Columna <> "" AndAlso Not ListaColumnas.Items.Contains(Columna) Then ListaColumnas.Items.Add(Columna)
        End Sub

        Private Sub BotonQuitar_Click(sender As Object, e As EventArgs) Handles BotonQuitar.Click
            If ListaColumnas.SelectedIndex >= 0 Then ListaColumnas.Items.RemoveAt(ListaColumnas.SelectedIndex)
        End Sub

        Private Sub BotonSubir_Click(sender As Object, e As EventArgs) Handles BotonSubir.Click
            Dim i As Integer = ListaColumnas.SelectedIndex
            ' Covers both no selection (-1) and the first item (0), which cannot move up.
            If i < 1 Then Exit Sub
            Dim Columna As Object = ListaColumnas.Items(i)
            ListaColumnas.Items.RemoveAt(i)
            ListaColumnas.Items.Insert(i - 1, Columna)
            ' Re-selects the moved item so repeated clicks keep raising it. For example, selecting
            ' C in A,B,C gives A,C,B with C at index 1.
            ListaColumnas.SelectedIndex = i - 1
        End Sub

        Private Sub BotonAceptar_Click(sender As Object, e As EventArgs) Handles BotonAceptar.Click
            Try
                ' List order becomes the stored order, and therefore the grouping order for
                ' levels. An empty list stores an empty string.
                Dim Lista As String = String.Join(",", ListaColumnas.Items.Cast(Of String))
                If Tipo = 1 Then Tablero.Niveles = Lista Else Tablero.Datos = Lista
                Tablero.Save()
                ' Closes the modal form with OK, which makes xEBC320011 reload the dashboard. On
                ' error the form stays open.
                DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class

End Namespace
