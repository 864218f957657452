' Shows the procedure held in ProceduresDbInfo as editable text above a read-only grid built from
' ProgramParametersInfo. On Guardar it copies the edited text into that same object and passes it
' to CLS_ProceduresDbBAL, first to Save and then to UpdateBaseStoredProcedure. Both properties are
' read only in OnLoad, so they must be set before the form loads, and later changes do not refresh
' the controls. The inherited bEnableEvents flag is turned off while the controls are filled and
' while saving, and Guardar does nothing while it is off.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.Forms

    ''' <summary>
    ''' Edición del cálculo de un concepto: el procedimiento guardado que lo calcula (nombre,
    ''' descripción y su texto T-SQL, que se puede cambiar) y sus parámetros de entrada y salida.
    ''' Guardar escribe el texto en dbPROCEDURES y vuelve a crear su función usp_Name en la base.
    ''' El que la abre asigna ProceduresDbInfo y ProgramParametersInfo antes de ShowDialog.
    ''' </summary>
    Public Class ConceptoEditForm
        Inherits eBookGeneralRibbonForm

        ''' <summary>
        ''' May be Nothing: the labels and text box then stay empty and Guardar returns without
        ''' doing anything. On save this same instance gets the edited text, so the caller's object
        ''' changes even if Save then throws.
        ''' </summary>
        Public Property ProceduresDbInfo As CLS_ProceduresDbInfo
        ''' <summary>
        ''' Only used to fill the grid and never written back. Nothing gives a grid with headers and
        ''' no rows.
        ''' </summary>
        Public Property ProgramParametersInfo As List(Of CLS_ProgramParametersInfo)

        Private ReadOnly EtiquetaNombre As New Label With {.Dock = DockStyle.Top, .Height = 22, .Font = New Font("Tahoma", 9, FontStyle.Bold)}
        Private ReadOnly EtiquetaDescripcion As New Label With {.Dock = DockStyle.Top, .Height = 22}
        ''' <summary>
        ''' AcceptsReturn and AcceptsTab make Enter and Tab go into the T-SQL text instead of moving
        ''' focus.
        ''' </summary>
        Private ReadOnly TextoProcedimiento As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Both,
                                                                 .WordWrap = False, .AcceptsReturn = True, .AcceptsTab = True, .Font = New Font("Courier New", 9)}
        Private ReadOnly RejillaParametros As New DataGridView With {.Dock = DockStyle.Bottom, .Height = 150, .ReadOnly = True, .AllowUserToAddRows = False,
                                                                     .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        ''' <summary>
        ''' With right-to-left flow the first button added sits at the right edge, so Cerrar is
        ''' rightmost and Guardar is to its left.
        ''' </summary>
        Private ReadOnly PanelBotones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        Private WithEvents BotonCerrar As New Button With {.Text = "Cerrar", .Width = 90}
        Private WithEvents BotonGuardar As New Button With {.Text = "Guardar", .Width = 90}

        Public Sub New()
            MyBase.New()
            Text = "Cálculo del concepto"
            Name = "ConceptoEditForm"
            FormNameBarStaticItem.Caption = "ConceptoEditForm"
            StartPosition = FormStartPosition.CenterParent
            PanelBotones.Controls.Add(BotonCerrar)
            PanelBotones.Controls.Add(BotonGuardar)
            ' The add order sets the docking. Controls added later take their edge first, so the
            ' name label ends up above the description and the button panel sits below the grid.
            ' The text box, added first, fills what is left.
            ClientPanel.Controls.Add(TextoProcedimiento)
            ClientPanel.Controls.Add(RejillaParametros)
            ClientPanel.Controls.Add(PanelBotones)
            ClientPanel.Controls.Add(EtiquetaDescripcion)
            ClientPanel.Controls.Add(EtiquetaNombre)
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Try
                bEnableEvents = False
                If ProceduresDbInfo IsNot Nothing Then
                    EtiquetaNombre.Text = String.Format("Procedimiento: usp_{0}", ProceduresDbInfo.Name)
                    EtiquetaDescripcion.Text = ProceduresDbInfo.Description
                    ' Normalizes line endings so the multiline box shows separate lines. For
                    ' example, a stored "a LF b CRLF c" first becomes all LF, then all CRLF. A
                    ' Nothing text becomes an empty box.
                    TextoProcedimiento.Text = If(ProceduresDbInfo.StoredProcedure, "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                End If
                Dim Tabla As New DataTable("Parametros")
                ' The columns are untyped, so every value is shown as text. Note that Tipo shows
                ' FieldType and Dirección shows Type.
                Tabla.Columns.Add("Parámetro") : Tabla.Columns.Add("Descripción") : Tabla.Columns.Add("Tipo") : Tabla.Columns.Add("Dirección") : Tabla.Columns.Add("Valor inicial")
                If ProgramParametersInfo IsNot Nothing Then
                    For Each Parametro As CLS_ProgramParametersInfo In ProgramParametersInfo
                        Tabla.Rows.Add(Parametro.Name, Parametro.Description, Parametro.FieldType, Parametro.Type, Parametro.DefaultValue)
                    Next
                End If
                RejillaParametros.DataSource = Tabla
            Catch ex As Exception
                MessageBox.Show("ConceptoEditForm: " & ex.Message)
            Finally
                ' Restored even when filling fails, otherwise Guardar would stay disabled.
                bEnableEvents = True
            End Try
        End Sub

        Private Sub BotonGuardar_Click(sender As Object, e As EventArgs) Handles BotonGuardar.Click
            If Not bEnableEvents OrElse ProceduresDbInfo Is Nothing Then Return
            ' Turned off so a second click while saving is ignored.
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                SetProgramMessage("Guardando el procedimiento...")
                Dim BAL As New CLS_ProceduresDbBAL
                ProceduresDbInfo.StoredProcedure = TextoProcedimiento.Text
                ' Save runs before UpdateBaseStoredProcedure. If Save throws, the base procedure
                ' is not touched. If the second call throws, the text is already saved and the
                ' form stays open showing the error.
                BAL.Save(ProceduresDbInfo)
                BAL.UpdateBaseStoredProcedure(ProceduresDbInfo)
                MessageBox.Show("Procedimiento guardado correctamente", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Set only on success. Closing with Cerrar leaves ShowDialog returning Cancel.
                DialogResult = DialogResult.OK
                Close()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                SetProgramMessage("")
                Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub BotonCerrar_Click(sender As Object, e As EventArgs) Handles BotonCerrar.Click
            Close()
        End Sub

    End Class

End Namespace
