' Lets the user view and edit a single stored import configuration and write it back through the
' business layer. On load the record is fetched, or a blank one is created, and LoadConfig copies
' it into the controls. The change handlers for origin, automatic processing, file moving and year
' then keep each control's enabled state consistent with the others. Valida checks folders or the
' chosen project: leaving an editor runs it as a warning, and the save button uses it to allow or
' block the write. The save handler copies the control values back into the shared record and
' stores the id returned by Save.
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports System.IO
Imports System.Text
Imports DevExpress.XtraEditors

Namespace Forms
''' <summary>
''' Settings form for the payroll receipt import. It edits one configuration record from
''' CLS_NorberiaConfig_BAL. Which controls are enabled follows the origin ("XML" or a project-based
''' source) and the automatic flag. Nothing is saved unless Valida passes.
''' </summary>
Public Class xINC100010
    ''' <summary>
    ''' The record that every handler reads from and writes to; Load makes sure it is never Nothing,
    ''' so later code can dereference it without checks.
    ''' </summary>
    Private NorberiaConfigInfo As CLS_NorberiaConfig_INFO
    Private NorberiaConfigBAL As CLS_NorberiaConfig_BAL
    Dim guardar As Boolean = True
    ''' <summary>
    ''' Default folder for the comprobante path; it is created on disk only when automatic
    ''' processing is switched on.
    ''' </summary>
    Dim PathFile As String
    Dim IdProyect As Integer
    Private Sub xINC100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Puts the form's own name in the status bar item.
            FormNameBarStaticItem.Caption = Me.Name
            NorberiaConfigBAL = New CLS_NorberiaConfig_BAL
            NorberiaConfigInfo = NorberiaConfigBAL.GetConfig()

            If NorberiaConfigInfo Is Nothing Then
                NorberiaConfigInfo = New CLS_NorberiaConfig_INFO
            End If
            ' Built from the process's current directory at load time, so the default folder
            ' follows wherever the program was started from.
            PathFile = Environment.CurrentDirectory + "\IMPORTEDDATA"

            ' NorberiaConfigInfo must already be set here, because setting the year in LoadConfig
            ' raises ComboBoxEditYear_SelectedIndexChanged, which reads processMonth.
            ListYear()
            LoadConfig()
            ' Runs after LoadConfig so the automatic-only controls reflect the final checkbox
            ' state even when no origin was stored.
            EnableCtlAutomatic()

        Catch ex As Exception
            ' Each handler's message starts with its method name, which shows the failing handler
            ' in the message box.
            MessageBox.Show(String.Format("xINC100010_Load:{0}", ex.Message))
        End Try

    End Sub


    Private Sub ComboBoxEditOrigin_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.SelectedValueChanged

        Try
            Dim EditValue As String
            ' Reads the combo's display text rather than a value object, so the comparison with
            ' "XML" is exact and case-sensitive.
            EditValue = DirectCast(sender, ComboBoxEdit).Text
            ' Re-enables the automatic checkbox, which LoadConfig disables when no origin was ever
            ' saved; picking any origin makes it available.
            CheckEditProcessAutomatic.Enabled = True
            If EditValue.Equals("XML") Then
                ButtonEditIdProyect.Enabled = False
                ButtonEditIn.Enabled = True
                ButtonEditOut.Enabled = True
                CheckEditMove.Enabled = True
                ' XML imports default to moving processed files, and the move checkbox's handler
                ' then enables the output folder.
                CheckEditMove.Checked = True
                ' Automatic XML processing ignores month and year and always moves files, so the
                ' move option is locked on.
                If CheckEditProcessAutomatic.Checked Then
                    RadioGroupMonth.Enabled = False
                    ComboBoxEditYear.Enabled = False
                    CheckEditMove.Enabled = False
                    CheckEditMove.Checked = True
                End If
            Else
                ' Checked before the move box is cleared below, so with a project origin and
                ' automatic processing the month and year pickers become editable.
                If CheckEditProcessAutomatic.Checked Then
                    RadioGroupMonth.Enabled = True
                    ComboBoxEditYear.Enabled = True
                    CheckEditMove.Checked = True
                End If
                ButtonEditIdProyect.Enabled = True
                ButtonEditIn.Enabled = False
                CheckEditMove.Enabled = False
                ButtonEditOut.Enabled = False
                ' Whatever was set earlier in this branch, a project origin always ends with
                ' moving unchecked and disabled; that also disables the output folder through
                ' CheckEditMove_CheckedChanged.
                CheckEditMove.Checked = False
                CheckEditMove.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditOrigin_SelectedValueChanged:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick


        Try

            Dim ButtonEditBrowsers As ButtonEdit = DirectCast(sender, ButtonEdit)

            ' Same folder-picker pattern as the other path editors: the text changes only when the
            ' dialog returns OK, so a cancel keeps the previous path.
            Using dlg As New FolderBrowserDialog

                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    ButtonEditBrowsers.Text = dlg.SelectedPath

                End If
            End Using

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ButtonEditOut_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditOut.ButtonClick

        Try
            Dim ButtonEditBrowsers As ButtonEdit = DirectCast(sender, ButtonEdit)

            Using dlg As New FolderBrowserDialog

                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    ButtonEditBrowsers.Text = dlg.SelectedPath

                End If
            End Using

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ButtonEditPathComprobante_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditPathComprobante.ButtonClick


        Try

            Dim ButtonEditBrowsers As ButtonEdit = DirectCast(sender, ButtonEdit)

            Using dlg As New FolderBrowserDialog

                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    ButtonEditBrowsers.Text = dlg.SelectedPath

                End If
            End Using

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditPathComprobante_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub CheckEditMove_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditMove.CheckedChanged

        Try


            ' The output folder is only meaningful when files are moved, so its editor follows
            ' this checkbox.
            If DirectCast(sender, CheckEdit).Checked = False Then
                ButtonEditOut.Enabled = False
            Else
                ButtonEditOut.Enabled = True
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try

    End Sub

    Private Sub CheckEditProcessAutomatic_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditProcessAutomatic.CheckedChanged

        Try

            ' With automatic off, the comprobante path, month, year and summary type are all
            ' locked, while moving becomes a free choice again.
            If DirectCast(sender, CheckEdit).Checked = False Then
                ButtonEditPathComprobante.Enabled = False
                RadioGroupMonth.Enabled = False
                ComboBoxEditYear.Enabled = False
                RadioGroupTypeSummary.Enabled = False
                CheckEditMove.Enabled = True
            Else
                ' Uses the same origin rule as EnableCtlAutomatic: only project origins choose a
                ' month and year, and XML locks the move option on.
                If ComboBoxEditOrigin.Text.Equals("XML") = False Then
                    RadioGroupMonth.Enabled = True
                    ComboBoxEditYear.Enabled = True
                Else
                    CheckEditMove.Checked = True
                    CheckEditMove.Enabled = False
                End If
                ' Makes sure the default comprobante folder exists as soon as automatic processing
                ' can use it, so its existence check in Valida can pass.
                If Directory.Exists(PathFile) = False Then
                    Directory.CreateDirectory(PathFile)
                End If
                ButtonEditPathComprobante.Enabled = True
                RadioGroupTypeSummary.Enabled = True
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("CheckEditProcessAutomatic_CheckedChanged:{0}", ex.Message))
        End Try

    End Sub
    Private Sub BarButtonItemSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemSave.ItemClick

        Try


            ' Valida is called with no folder kind, so for XML it checks all required folders, and
            ' for a project origin it checks the project's satellites; on failure it has already
            ' shown the reason and nothing is stored.
            If Valida(ComboBoxEditOrigin.Text) Then
                NorberiaConfigInfo.ProcessAutomatic = CheckEditProcessAutomatic.Checked
                ' Index 0 stores False and any other index stores True, which matches how
                ' LoadConfig maps the flag back to index 0 or 1.
                NorberiaConfigInfo.ClavesAT = RadioGroupClaveSAT.SelectedIndex <> 0
                If CheckEditProcessAutomatic.Checked = True Then
                    ' Index 0 stores month 0, and any other index stores the month current at save
                    ' time; for example, saving in month 3 with the second option stores 3.
                    NorberiaConfigInfo.processMonth = If(RadioGroupMonth.SelectedIndex = 0, 0, Now.Month)
                    NorberiaConfigInfo.ProcessYear = If(ComboBoxEditYear.Text = Now.Year, ComboBoxEditYear.Text, Now.Year - (Now.Year - ComboBoxEditYear.Text))
                    NorberiaConfigInfo.ComprobantePath = ButtonEditPathComprobante.Text
                    NorberiaConfigInfo.ProcessAutomatic = CheckEditProcessAutomatic.Checked
                    ' The summary type is the selected item's description, trimmed and
                    ' upper-cased; LoadConfig selects index 0 only for "RESUMEN".
                    NorberiaConfigInfo.TypeSummary = RadioGroupTypeSummary.Properties.Items.Item(RadioGroupTypeSummary.SelectedIndex).Description.Trim.ToUpper()

                ElseIf NorberiaConfigInfo.Id = 0 Then
                    NorberiaConfigInfo.ComprobantePath = ""
                    NorberiaConfigInfo.TypeSummary = ""
                    NorberiaConfigInfo.ProcessYear = Now.Year
                End If
                ' For a project origin the project id is stored, and moving is forced off before
                ' MoveFile is read below, so such records always save MoveFile as False.
                If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                    NorberiaConfigInfo.IdProject = ButtonEditIdProyect.Text

                    CheckEditMove.Checked = False
                End If
                With NorberiaConfigInfo
                    .Origin = ComboBoxEditOrigin.Text
                    ' Spaces are removed and the result upper-cased before storing; LoadConfig
                    ' maps "DETALLE" to index 0 and anything else to index 1.
                    .TypeImport = RadioGroupTypeImport.Properties.Items.Item(RadioGroupTypeImport.SelectedIndex).Description.Replace(" ", "").ToUpper
                    .MoveFile = CheckEditMove.Checked
                    .InputPath = ButtonEditIn.Text
                    .OutputPath = ButtonEditOut.Text
                    .IdProyectoEspirit = ButtonEditIdEspirit.Text

                End With
                ' The id returned by Save replaces the record's id, so the check against zero
                ' above no longer treats the record as new on a later save from this form.
                NorberiaConfigInfo.Id = NorberiaConfigBAL.Save(NorberiaConfigInfo)
                MessageBox.Show("Registro con éxito", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try

    End Sub

    Public Sub LoadConfig()

        Try

            ' An empty Origin marks a record that was never configured, and the else branch fills
            ' in defaults instead.
            If Not String.IsNullOrEmpty(NorberiaConfigInfo.Origin) Then

                ComboBoxEditOrigin.SelectedText = NorberiaConfigInfo.Origin
                RadioGroupTypeImport.SelectedIndex = If(Not String.IsNullOrEmpty(NorberiaConfigInfo.TypeImport), If(NorberiaConfigInfo.TypeImport.Trim.ToUpper = "DETALLE", 0, 1), 0)
                ' Setting the year raises ComboBoxEditYear_SelectedIndexChanged, which picks the
                ' month option from the stored processMonth.
                ComboBoxEditYear.EditValue = NorberiaConfigInfo.ProcessYear
                RadioGroupTypeSummary.SelectedIndex = If(Not String.IsNullOrEmpty(NorberiaConfigInfo.TypeSummary), If(NorberiaConfigInfo.TypeSummary.Trim.ToUpper = "RESUMEN", 0, 1), 0)
                ' An empty stored comprobante path falls back to the default folder under the
                ' current directory.
                ButtonEditPathComprobante.Text = If(String.IsNullOrEmpty(NorberiaConfigInfo.ComprobantePath), PathFile, NorberiaConfigInfo.ComprobantePath)
                ' Setting this can raise CheckEditProcessAutomatic_CheckedChanged, which may
                ' create the default folder and change which controls are enabled.
                CheckEditProcessAutomatic.Checked = NorberiaConfigInfo.ProcessAutomatic
                RadioGroupClaveSAT.SelectedIndex = If(Not String.IsNullOrEmpty(NorberiaConfigInfo.ClavesAT), If(NorberiaConfigInfo.ClavesAT, 1, 0), 0)

                ButtonEditIdEspirit.Text = NorberiaConfigInfo.IdProyectoEspirit
                If NorberiaConfigInfo.IdProject > 0 Then
                    ButtonEditIdProyect.Text = If(String.IsNullOrEmpty(NorberiaConfigInfo.IdProject), "Ingrese un proyecto", NorberiaConfigInfo.IdProject)

                End If

                ButtonEditIn.Text = NorberiaConfigInfo.InputPath
                ButtonEditOut.Text = NorberiaConfigInfo.OutputPath
                CheckEditMove.Checked = NorberiaConfigInfo.MoveFile
                ' Applies the same origin rule as the origin combo handler: XML uses folders, any
                ' other origin uses a project id.
                If NorberiaConfigInfo.Origin.Equals("XML") Then
                    ButtonEditIdProyect.Enabled = False
                    ButtonEditIn.Enabled = True
                    ButtonEditOut.Enabled = True
                    CheckEditMove.Enabled = True

                Else
                    ButtonEditIdProyect.Enabled = True
                    ButtonEditIn.Enabled = False
                    ButtonEditOut.Enabled = False
                    CheckEditMove.Enabled = False
                End If

                ' Overrides the enabled state set just above, so the output folder can be edited
                ' only when the stored record moves files.
                ButtonEditOut.Enabled = NorberiaConfigInfo.MoveFile

                EnableCtlAutomatic()

            Else
                ' Defaults for a new configuration: the placeholder text marks that no project has
                ' been chosen, which Valida rejects for project origins.
                ButtonEditIdProyect.Text = "Ingrese un proyecto"
                RadioGroupTypeImport.SelectedIndex = 0
                CheckEditMove.Checked = True
                CheckEditProcessAutomatic.Checked = False
                ' Automatic processing stays locked until an origin is chosen in the combo.
                CheckEditProcessAutomatic.Enabled = False
                ComboBoxEditYear.EditValue = Now.Year
                ' Selects the second month option; for the current year the year handler may
                ' change this selection.
                RadioGroupMonth.SelectedIndex = 1
                ButtonEditPathComprobante.Text = PathFile

            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("LoadConfig:{0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Only switches enabled states and never changes values, so LoadConfig and Load can both call
    ''' it safely.
    ''' </summary>
    Public Sub EnableCtlAutomatic()

        If CheckEditProcessAutomatic.Checked = False Then
            ButtonEditPathComprobante.Enabled = False
            RadioGroupMonth.Enabled = False
            ComboBoxEditYear.Enabled = False
            RadioGroupTypeSummary.Enabled = False

        Else
            If ComboBoxEditOrigin.Text.Equals("XML") Then
                RadioGroupMonth.Enabled = False
                ComboBoxEditYear.Enabled = False

            Else
                RadioGroupMonth.Enabled = True
                ComboBoxEditYear.Enabled = True
            End If
            ButtonEditPathComprobante.Enabled = True
            RadioGroupTypeSummary.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Returns True or False in an Object; every problem is raised as an exception and caught at
    ''' the end, so callers only see a message box and False.
    ''' </summary>
    Public Function Valida(ByVal tipo As String, Optional ByVal obligatorio As Boolean = False, Optional ByVal TipoDir As String = "") As Object
        Try
            Dim Directory As String
            If String.IsNullOrEmpty(tipo) Then
                Throw New Exception("El Tipo Origen no debe estar vacio.")
            Else

                Select Case tipo.ToUpper

                    Case "XML"
                        Dim sb As New StringBuilder
                        ' With no folder kind given, the message text is generic and Directory
                        ' stays unset, which sends control into the full check of input,
                        ' comprobante and output folders below.
                        If String.IsNullOrEmpty(TipoDir) Then
                            TipoDir = " entrada o salida"
                        End If
                        sb.AppendFormat("La ruta de {0} no existe.", TipoDir)
                        ' The folder kinds are matched exactly as the Leave handlers pass them:
                        ' "entrada", "salida" and "Ruta De comprobante".
                        If TipoDir = "entrada" Then
                            Directory = ButtonEditIn.Text
                        End If
                        If TipoDir = "salida" Then
                            Directory = ButtonEditOut.Text
                        End If
                        If TipoDir = "Ruta De comprobante" Then
                            Directory = ButtonEditPathComprobante.Text
                        End If
                        ' Reached when no folder kind was given or the chosen editor is blank; for
                        ' example, a save with an empty input path stops at the first test with
                        ' the empty-input message.
                        If String.IsNullOrEmpty(Directory) Or String.IsNullOrWhiteSpace(Directory) Then
                            If String.IsNullOrEmpty(ButtonEditIn.Text) Or String.IsNullOrWhiteSpace(ButtonEditIn.Text) Then
                                Throw New Exception("La ruta de entrada esta vacia.")
                            ElseIf Dir(ButtonEditIn.Text, FileAttribute.Directory) = "" Then
                                Throw New Exception("La ruta de entrada esta no existe.")
                            ElseIf CheckEditProcessAutomatic.Checked Then
                                'se habilita de nuevo la ruta de comprobante
                                ButtonEditPathComprobante.Enabled = True
                                If String.IsNullOrEmpty(ButtonEditPathComprobante.Text) Or String.IsNullOrWhiteSpace(ButtonEditPathComprobante.Text) Then
                                    Throw New Exception("La ruta de comprobante esta vacia.")
                                ElseIf Dir(ButtonEditPathComprobante.Text, FileAttribute.Directory) = "" Then
                                    Throw New Exception("La ruta de comprobante esta no existe.")
                                End If
                            End If

                            ' The output folder is required only when files are moved.
                            If CheckEditMove.Checked Then
                                'se habilita de nuevo la ruta de salida
                                ButtonEditOut.Enabled = True
                                If String.IsNullOrEmpty(ButtonEditOut.Text) Or String.IsNullOrWhiteSpace(ButtonEditOut.Text) Then
                                    Throw New Exception("La ruta de salida esta vacia.")
                                ElseIf Dir(ButtonEditOut.Text, FileAttribute.Directory) = "" Then
                                    Throw New Exception("La ruta de salida no existe.")
                                End If
                            End If
                        Else
                            ' Checks only the single folder named by TipoDir; a blank one was
                            ' already handled by the full check above.
                            If Dir(Directory, FileAttribute.Directory) = "" Then
                                Throw New Exception(sb.ToString())
                            End If
                        End If

                    Case Else
                        ' A project origin needs a real project id; the placeholder text counts as
                        ' empty.
                        If Not String.IsNullOrEmpty(ButtonEditIdProyect.Text) AndAlso Not ButtonEditIdProyect.Text = "Ingrese un proyecto" Then


                            Dim gMaestraBal As New CLS_gMaestra_BAL
                            Dim Table As New DataTable
                            Dim TypeEquals = False

                            ' A project id that is not a number makes Convert.ToInt32 throw, which
                            ' is caught below and reported like any other failure.
                            Table = gMaestraBal.Satelites(Convert.ToInt32(ButtonEditIdProyect.Text))
                            For Each rw In Table.Rows
                                ' The origin is accepted only if some satellite row for the
                                ' project has the same name, ignoring case; for example, origin
                                ' "abc" matches a row "ABC".
                                If rw("SATELITE").ToString.ToUpper = tipo.ToUpper Then
                                    TypeEquals = True
                                    Exit For
                                Else
                                    TypeEquals = False
                                End If
                            Next
                            If Not TypeEquals Then
                                Throw New Exception(tipo + " No se encuentra instalado en el proyecto.")
                            End If

                            guardar = True

                        Else
                            Throw New Exception(" Ingrese un Proyecto.")
                        End If
                End Select
            End If
            Return True

        Catch ex As Exception

            MessageBox.Show(String.Format("valida:{0}", ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try

    End Function
    Public Sub ListYear()
        Try
            ' Fills the combo with the current year and the five years before it, newest first,
            ' which are six entries in all.
            For i As Integer = 0 To 5
                ComboBoxEditYear.Properties.Items.Add(Now.Year - i)
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditOrigin_Properties_Leave(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.Properties.Leave

    End Sub

    Private Sub ButtonEditIdProyect_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIdProyect.Properties.Leave
        ' The Leave handlers run Valida only to warn at once; its result is ignored, and nothing
        ' stops focus from moving.
        Valida(ComboBoxEditOrigin.Text, TipoDir:="")
    End Sub

    Private Sub ButtonEditIn_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIn.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, TipoDir:="entrada")
    End Sub

    Private Sub ButtonEditOut_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditOut.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, TipoDir:="salida")
    End Sub

    Private Sub ButtonEditPathComprobante_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditPathComprobante.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, TipoDir:="Ruta De comprobante")
    End Sub

    Private Sub ButtonEditIdEspirit_DoubleClick(sender As Object, e As EventArgs) Handles ButtonEditIdEspirit.DoubleClick

        ' The flag is cleared while the project dialog is open and restored in Finally, so a
        ' second double-click meanwhile does nothing.
        If bEnableEvents Then
            bEnableEvents = False
            Try


                Cursor = Cursors.WaitCursor

                ' Opens the project picker; only an OK result with a project copies that project's
                ' id into the editor.
                Using Frm As New LORVAVEX.MINETRA.WinForms.CHK_NET.Forms.xCNC120011

                    With Frm

                        If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            If Not .ProjectInfo Is Nothing Then
                                ButtonEditIdEspirit.Text = .ProjectInfo.Id
                            End If
                        End If

                    End With

                End Using

            Catch ex As Exception
                MessageBox.Show(String.Format("ButtonEditIdProyect_ButtonClick: {0}", ex.Message))
            Finally
                SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If

    End Sub

    Private Sub ComboBoxEditYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditYear.SelectedIndexChanged

        ' Compares the combo text with the current year; the "Mes actual" option can be chosen
        ' only for the current year.
        If ComboBoxEditYear.Text = Now.Year Then

            RadioGroupMonth.Properties.Items.Where(Function(x) x.Description = "Mes actual").First().Enabled = True
            ' Reselects the month option from the stored processMonth: it matches only if the
            ' record was saved with the current month, otherwise index 0.
            RadioGroupMonth.SelectedIndex = If(NorberiaConfigInfo.processMonth = Now.Month, 1, 0)

        Else
            RadioGroupMonth.Properties.Items.Where(Function(x) x.Description = "Mes actual").First().Enabled = False
            ' For a past year only the first month option is possible, which saves as month 0.
            RadioGroupMonth.SelectedIndex = 0
        End If

    End Sub

    Private Sub ButtonEditIdProyect_Click(sender As Object, e As EventArgs) Handles ButtonEditIdProyect.Click
        ' Same re-entry guard and project picker as the double-click handler, but the chosen id
        ' goes to the project field that Valida checks for project origins.
        If bEnableEvents Then
            bEnableEvents = False
            Try


                Cursor = Cursors.WaitCursor

                Using Frm As New LORVAVEX.MINETRA.WinForms.CHK_NET.Forms.xCNC120011

                    With Frm

                        If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            If Not .ProjectInfo Is Nothing Then
                                ButtonEditIdProyect.Text = .ProjectInfo.Id
                            End If
                        End If

                    End With

                End Using

            Catch ex As Exception
                MessageBox.Show(String.Format("ButtonEditIdProyect_ButtonClick: {0}", ex.Message))
            Finally
                SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

End Class
End Namespace
