' Edits the name of a dashboard folder or dashboard and, for a dashboard, the report it reads.
' Both public constructors build a CLS_TABLEROCONTROL, either empty with Tipo and Carpeta set or
' loaded by Id, and hand it to the private constructor. That constructor builds the controls and
' shows the report fields only for Tipo "R". On load the combo is filled with report names.
' Aceptar checks the name and the report, writes them to the object, saves it, and reads its row
' back.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace eBook.Forms

    ''' <summary>
    ''' Datos generales de una carpeta ("M") o un tablero ("R") de control (los abre xEBC360011): nombre y, del
    ''' tablero, el reporte de dbCONF_REPORTES que da sus datos. New(Tipo, Carpeta) da de alta en la carpeta y deja
    ''' en NuevoRenglon el renglón guardado (como lo da CLS_TABLEROCONTROL.getAllTablerosandFolders; Nothing si se
    ''' cancela); New(Id) cambia el tablero. En AdvancedMode el reporte se puede escribir además de escoger.
    ''' </summary>
    Public Class xEBC370011
        Inherits eBookGeneralRibbonForm

        ''' <summary>
        ''' Set only after a successful save, so it stays Nothing when the form is cancelled or
        ''' fails.
        ''' </summary>
        Public NuevoRenglon As DataRow
        Public Property AdvancedMode As Boolean

        Private ReadOnly Tablero As CLS_TABLEROCONTROL

        Private ReadOnly TextoNombre As New TextBox With {.Location = New Point(90, 12), .Width = 300}
        Private ReadOnly EtiquetaReporte As New Label With {.Text = "Reporte", .Location = New Point(12, 43), .Width = 75}
        Private ReadOnly ComboReporte As New ComboBox With {.Location = New Point(90, 40), .Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private WithEvents BotonAceptar As New Button With {.Text = "Aceptar", .Location = New Point(214, 76), .Width = 85}
        Private WithEvents BotonCancelar As New Button With {.Text = "Cancelar", .Location = New Point(305, 76), .Width = 85, .DialogResult = DialogResult.Cancel}

        Public Sub New(ByVal Tipo As String, ByVal Carpeta As Integer)
            Me.New(New CLS_TABLEROCONTROL With {.Tipo = Tipo, .Carpeta = Carpeta})
        End Sub

        Public Sub New(ByVal Id As Integer)
            Me.New(New CLS_TABLEROCONTROL(Id, True))
        End Sub

        Private Sub New(ByVal Tablero As CLS_TABLEROCONTROL)
            MyBase.New()
            Me.Tablero = Tablero
            Name = "xEBC370011"
            ' Any Tipo other than "M" gets the dashboard title, but only "R" shows the report
            ' fields.
            Text = If(Tablero.Tipo = "M", "Carpeta", "Tablero de Control")
            FormNameBarStaticItem.Caption = Name
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(410, 160)
            ClientPanel.Controls.AddRange(New Control() {New Label With {.Text = "Nombre", .Location = New Point(12, 15), .Width = 75}, TextoNombre,
                                                         EtiquetaReporte, ComboReporte, BotonAceptar, BotonCancelar})
            CancelButton = BotonCancelar
            TextoNombre.Text = Tablero.Nombre
            EtiquetaReporte.Visible = Tablero.Tipo = "R"
            ComboReporte.Visible = Tablero.Tipo = "R"
        End Sub

        Private Sub xEBC370011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Try
                ' Folders have no report, so no names are loaded.
                If Tablero.Tipo <> "R" Then Exit Sub
                If AdvancedMode Then ComboReporte.DropDownStyle = ComboBoxStyle.DropDown
                For Each dr As DataRow In New CLS_ReportBAL().GetSimpleHelpTable().Rows
                    ComboReporte.Items.Add(dr("Nombre").ToString.Trim)
                Next
                ' Matches the stored report ignoring case, so a stored "ventas" selects "VENTAS".
                ' If nothing matches, FirstOrDefault gives Nothing and no item is selected.
                ComboReporte.SelectedItem = ComboReporte.Items.Cast(Of String).FirstOrDefault(Function(r) String.Equals(r, Tablero.Reporte, StringComparison.OrdinalIgnoreCase))
                ' In AdvancedMode the stored name is shown even when it is not in the list.
                If AdvancedMode Then ComboReporte.Text = Tablero.Reporte
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        Private Sub BotonAceptar_Click(sender As Object, e As EventArgs) Handles BotonAceptar.Click
            Try
                ' A name made only of spaces is rejected too.
                If TextoNombre.Text.Trim = "" Then
                    MessageBox.Show("El campo Nombre es obligatorio", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' The report is looked up by its trimmed name. Folders skip this check.
                If Tablero.Tipo = "R" AndAlso New CLS_ReportBAL().GetReport(ComboReporte.Text.Trim) Is Nothing Then
                    MessageBox.Show("No existe el reporte " & ComboReporte.Text.Trim, "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Values are written only after both checks pass, so a rejected attempt leaves the
                ' object unchanged.
                Tablero.Nombre = TextoNombre.Text.Trim
                If Tablero.Tipo = "R" Then Tablero.Reporte = ComboReporte.Text.Trim
                Tablero.Save()
                ' Read after Save, so the row comes from the object as saved.
                NuevoRenglon = Tablero.GetRow()
                DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

    End Class

End Namespace
