' Edits and stores one import configuration record. On load it reads the record through
' CLS_NorberiaConfig_BAL, or starts a blank one, then fills the year list, copies the record into
' the controls with LoadConfig and sets the automatic-processing controls with EnableCtlAutomatic.
' Which controls are usable depends on two inputs: the origin text ("XML" or anything else) and
' the automatic-processing check box. The handler for each input re-applies the rules of the
' other. Saving runs Valida first, and only then copies the controls back into the shared
' NorberiaConfigInfo and keeps the Id that Save returns. Leaving a path or project field also runs
' Valida, so problems are reported as focus moves.
Imports LORVAVEX.MINETRA.WinForms.Chk_Net.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports System.IO
Imports System.Text
Public Class xINC100010
    ''' <summary>
    ''' Configuration object shared by load, save and the year handler; Load replaces a missing
    ''' record with a new one so later code can read it.
    ''' </summary>
    Dim NorberiaConfigInfo As CLS_NorberiaConfig_INFO
    Dim NorberiaConfigBAL As CLS_NorberiaConfig_BAL
    Dim guardar As Boolean = True
    ''' <summary>
    ''' Default folder for comprobantes: the working directory plus IMPORTEDDATA. It is shown when
    ''' no path is stored and is created on disk when automatic processing is switched on.
    ''' </summary>
    Dim PathFile As String
    Dim IdProyect As Integer
    Private Sub xINC100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.FormNameBarStaticItem.Caption = Me.Name
            'inicializar los valores de configuración

            NorberiaConfigBAL = New CLS_NorberiaConfig_BAL

            NorberiaConfigInfo = NorberiaConfigBAL.GetConfig

            'validar la configuración no sea vacio
            If NorberiaConfigInfo Is Nothing Then

                ' A blank object keeps later reads of NorberiaConfigInfo from failing; with its
                ' Origin empty, LoadConfig takes its defaults branch.
                NorberiaConfigInfo = New CLS_NorberiaConfig_INFO
            End If
            PathFile = Environment.CurrentDirectory & "\IMPORTEDDATA"

            ' The year list is filled before LoadConfig sets the stored year, and
            ' EnableCtlAutomatic runs last so enabling reflects the values just loaded.
            ListYear()
            LoadConfig()
            EnableCtlAutomatic()
        Catch ex As Exception
            MessageBox.Show(String.Format("xINC100010_Load:{0}", ex.Message))
        End Try

    End Sub
    Private Sub ComboBoxEditOrigin_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.SelectedValueChanged
        Try
            Dim Tipo As String = DirectCast(sender, ComboBoxEdit).Text
            ' Choosing any origin unlocks the automatic check box, which LoadConfig disables when
            ' no configuration is stored.
            CheckEditProcessAutomatic.Enabled = True
            ' The comparison is exact and case-sensitive, like the checks in LoadConfig and
            ' EnableCtlAutomatic; only Valida upper-cases the origin.
            If Tipo.Equals("XML") Then
                ButtonEditIdProyect.Enabled = False
                ButtonEditIn.Enabled = True
                ButtonEditOut.Enabled = True
                CheckEditMove.Enabled = True
                ' Checking the box also keeps the output field enabled through
                ' CheckEditMove_CheckedChanged.
                CheckEditMove.Checked = True
                ' With automatic processing on, an XML origin fixes month and year and forces
                ' files to be moved.
                If CheckEditProcessAutomatic.Checked Then
                    RadioGroupMonth.Enabled = False
                    ComboBoxEditYear.Enabled = False
                    CheckEditMove.Enabled = False
                    CheckEditMove.Checked = True
                End If
            Else
                ' For other origins the project id is the source, so the folder fields are
                ' disabled. The move box ends up unchecked because the assignment below runs after
                ' the one in this block.
                If CheckEditProcessAutomatic.Checked Then
                    RadioGroupMonth.Enabled = True
                    ComboBoxEditYear.Enabled = True
                    CheckEditMove.Checked = True
                End If
                ButtonEditIdProyect.Enabled = True
                ButtonEditIn.Enabled = False
                CheckEditMove.Enabled = False

                ButtonEditOut.Enabled = False
                CheckEditMove.Checked = False
                CheckEditMove.Enabled = False

            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditOrigin_SelectedValueChanged:{0}", ex.Message))
        End Try
    End Sub
    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            Dim btnE As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)

            ' The chosen folder replaces the text only when the dialog returns OK; cancelling
            ' leaves the current value.
            Using FileFolder As New FolderBrowserDialog

                If FileFolder.ShowDialog = DialogResult.OK Then
                    btnE.Text = FileFolder.SelectedPath
                End If
            End Using

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ButtonEditOut_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditOut.ButtonClick
        Try
            Dim btnE As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)

            Using FileFolder As New FolderBrowserDialog

                ' Same folder picker as for the input path, writing into the output field.
                If FileFolder.ShowDialog = DialogResult.OK Then
                    btnE.Text = FileFolder.SelectedPath
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ButtonEditPathComprobante_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditPathComprobante.ButtonClick
        Try
            Dim btnE As DevExpress.XtraEditors.ButtonEdit
            btnE = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Using FileFolder As New FolderBrowserDialog
                ' Same folder picker, writing into the comprobante path field.
                If FileFolder.ShowDialog = DialogResult.OK Then
                    btnE.Text = FileFolder.SelectedPath
                End If
            End Using

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditPathComprobante_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub CheckEditMove_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditMove.CheckedChanged
        Try
            Dim checkEM As CheckEdit
            checkEM = CType(sender, CheckEdit)

            ' The output folder is only needed when files are moved, so its field follows this
            ' box.
            If Not checkEM.Checked Then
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
            Dim CheckEdit As CheckEdit
            CheckEdit = CType(sender, CheckEdit)
            ' Turning automatic off disables its controls and gives the move choice back to the
            ' user.
            If Not CheckEdit.Checked Then
                ButtonEditPathComprobante.Enabled = False
                RadioGroupMonth.Enabled = False
                ComboBoxEditYear.Enabled = False
                RadioGroupTypeSummary.Enabled = False
                CheckEditMove.Enabled = True

            Else

                ' Month and year are editable only for non-XML origins; XML forces moving and
                ' locks that choice, as in the origin handler.
                If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                    RadioGroupMonth.Enabled = True
                    ComboBoxEditYear.Enabled = True
                Else
                    CheckEditMove.Checked = True
                    CheckEditMove.Enabled = False
                End If
                ' The default comprobante folder is created here, so the path LoadConfig shows as
                ' a default exists once automatic processing is on.
                If Not Directory.Exists(PathFile) Then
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
            ' Nothing is copied or saved unless Valida returns True; on failure Valida has already
            ' shown the reason.
            If Valida(ComboBoxEditOrigin.Text) Then
                With NorberiaConfigInfo
                    .ProcessAutomatic = CheckEditProcessAutomatic.Checked
                    .ClavesAT = RadioGroupClaveSAT.SelectedIndex
                    If CheckEditProcessAutomatic.Checked Then

                        ' Index 0 stores month 0; any other choice stores the month of the current
                        ' date.
                        .processMonth = If(RadioGroupMonth.SelectedIndex = 0, 0, Now.Month)
                        ' Both branches yield the selected year. With current year Y and selection
                        ' S, Y - (Y - S) equals S, converted from the combo text.
                        .ProcessYear = If(ComboBoxEditYear.Text = Now.Year, ComboBoxEditYear.Text, Now.Year - (Now.Year - ComboBoxEditYear.Text))
                        .ComprobantePath = ButtonEditPathComprobante.Text
                        .ProcessAutomatic = CheckEditProcessAutomatic.Checked
                        ' Stored as the trimmed, upper-cased item description; LoadConfig maps
                        ' "RESUMEN" back to index 0 and anything else to index 1.
                        .TypeSummary = RadioGroupTypeSummary.Properties.Items().Item(RadioGroupTypeSummary.SelectedIndex).Description.Trim.ToUpper

                    Else
                        ' Id 0 marks a record not yet saved. Only then are the automatic fields
                        ' reset, so a saved record keeps its earlier automatic settings while
                        ' automatic is off.
                        If NorberiaConfigInfo.Id = 0 Then
                            .ComprobantePath = ""
                            .TypeSummary = ""
                            .ProcessYear = Now.Year
                        End If
                    End If
                    ' For non-XML origins Valida has already rejected an empty id and the
                    ' placeholder text. The move box is cleared so MoveFile is saved as False.
                    If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                        .IdProject = ButtonEditIdProyect.Text
                        CheckEditMove.Checked = False
                    End If
                    .Origin = ComboBoxEditOrigin.Text
                    ' Spaces are removed and the text upper-cased; LoadConfig maps "DETALLE" to
                    ' index 0 and any other value to index 1.
                    .TypeImport = RadioGroupTypeImport.Properties.Items(RadioGroupTypeImport.SelectedIndex).Description.Replace(" ", "").ToUpper
                    .MoveFile = CheckEditMove.Checked
                    .InputPath = ButtonEditIn.Text
                    .OutputPath = ButtonEditOut.Text
                    .IdProyectoEspirit = ButtonEditIdEspirit.Text
                    ' Keeping the returned Id makes later saves from this form skip the Id = 0
                    ' reset above.
                    NorberiaConfigInfo.Id = NorberiaConfigBAL.Save(NorberiaConfigInfo)
                    MessageBox.Show("Registro con éxito", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))

        End Try
    End Sub

    Public Sub LoadConfig()
        Try
            ' An empty Origin is treated as no stored configuration, and the else branch fills in
            ' defaults.
            If Not String.IsNullOrEmpty(NorberiaConfigInfo.Origin) Then
                ComboBoxEditOrigin.SelectedText = NorberiaConfigInfo.Origin
                ' A null or empty stored value falls back to index 0.
                RadioGroupTypeImport.SelectedIndex = If(Not String.IsNullOrEmpty(NorberiaConfigInfo.TypeImport), If(NorberiaConfigInfo.TypeImport.Trim.ToUpper = "DETALLE", 0, 1), 0)
                ComboBoxEditYear.EditValue = NorberiaConfigInfo.ProcessYear
                RadioGroupTypeSummary.SelectedIndex() = If(Not String.IsNullOrEmpty(NorberiaConfigInfo.TypeSummary), If(NorberiaConfigInfo.TypeSummary.Trim.ToUpper = "RESUMEN", 0, 1), 0)
                ' An empty stored path shows the default folder from PathFile.
                ButtonEditPathComprobante.Text = If(String.IsNullOrEmpty(NorberiaConfigInfo.ComprobantePath), PathFile, NorberiaConfigInfo.ComprobantePath)
                ' Changing this box raises CheckEditProcessAutomatic_CheckedChanged, which may
                ' create the PathFile folder.
                CheckEditProcessAutomatic.Checked = NorberiaConfigInfo.ProcessAutomatic
                ' An empty value gives index 0. Otherwise the value is converted to Boolean, so a
                ' true value selects index 1 and false selects 0, mirroring the index Save writes
                ' into ClavesAT.
                RadioGroupClaveSAT.SelectedIndex = If(Not String.IsNullOrEmpty(NorberiaConfigInfo.ClavesAT), If(NorberiaConfigInfo.ClavesAT, 1, 0), 0)
                ButtonEditIdEspirit.Text = NorberiaConfigInfo.IdProyectoEspirit
                ' The project field is overwritten only for ids above zero; otherwise it keeps its
                ' existing text.
                If NorberiaConfigInfo.IdProject > 0 Then ButtonEditIdProyect.Text = If(String.IsNullOrEmpty(NorberiaConfigInfo.IdProject), "Ingrese un proyecto", NorberiaConfigInfo.IdProject)
                ButtonEditIn.Text = NorberiaConfigInfo.InputPath
                ButtonEditOut.Text = NorberiaConfigInfo.OutputPath
                CheckEditMove.Checked = NorberiaConfigInfo.MoveFile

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

                ' This overrides the output enabling chosen just above, so the output field
                ' follows the stored move flag whatever the origin.
                ButtonEditOut.Enabled = NorberiaConfigInfo.MoveFile
                EnableCtlAutomatic()

            Else
                ButtonEditIdProyect.Text = "Ingrese un proyecto"
                RadioGroupTypeImport.SelectedIndex = 0
                CheckEditMove.Checked = True
                CheckEditProcessAutomatic.Checked = False
                ' Automatic processing stays locked until an origin is chosen, which enables it
                ' again.
                CheckEditProcessAutomatic.Enabled = False
                ComboBoxEditYear.EditValue = Now.Year
                ' Index 1 is the current-month option.
                RadioGroupMonth.SelectedIndex = 1 'Mes actual
                ButtonEditPathComprobante.Text = PathFile
            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("LoadConfig:{0}", ex.Message))
        End Try
    End Sub

    Public Sub EnableCtlAutomatic()
        ' Only the automatic-processing controls are touched here; the input, output and move
        ' fields are set by the origin logic.
        If Not CheckEditProcessAutomatic.Checked Then
            ButtonEditPathComprobante.Enabled = False
            RadioGroupMonth.Enabled = False
            ComboBoxEditYear.Enabled = False
            RadioGroupTypeSummary.Enabled = False
        Else
            ' As in the origin handler, an XML origin keeps month and year fixed even with
            ' automatic on.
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
    ''' Returns True when the configuration is valid. Any failure is caught, shown in a message box
    ''' and returns False, so callers only see a flag. TipoDir names the single path to check for an
    ''' XML origin.
    ''' </summary>
    Public Function Valida(tipo As String, Optional obligatorio As Boolean = False, Optional TipoDir As String = "")
        Try

            Dim ruta As String = ""
            ' An empty origin is reported like any other validation failure.
            If String.IsNullOrEmpty(tipo) Then Throw New Exception("El Tipo Origen no debe estar vacio.")
            'Valida rutas
            Select Case tipo.ToUpper
                Case "XML"
                    Dim error1 As New StringBuilder
                    ' With no TipoDir, the error text covers both folders and ruta stays empty,
                    ' which forces the full check below.
                    If String.IsNullOrEmpty(TipoDir) Then TipoDir = " entrada o salida"
                    error1.AppendFormat("La ruta de {0} no existe.", TipoDir)
                    ' These names must match exactly what the Leave handlers pass; any other value
                    ' leaves ruta empty.
                    If TipoDir = "entrada" Then ruta = ButtonEditIn.Text
                    If TipoDir = "salida" Then ruta = ButtonEditOut.Text
                    If TipoDir = "Ruta De comprobante" Then ruta = ButtonEditPathComprobante.Text
                    ' An empty path triggers the full check, whether no path was named or the
                    ' named field is empty. The check always covers the input folder, the
                    ' comprobante folder only when automatic is on, and the output folder only
                    ' when moving is on. Example: leaving an empty output field with moving on
                    ' throws "La ruta de salida esta vacia".
                    If String.IsNullOrEmpty(ruta) Or String.IsNullOrWhiteSpace(ruta) Then

                        If String.IsNullOrEmpty(ButtonEditIn.Text) Or String.IsNullOrWhiteSpace(ButtonEditIn.Text) Then Throw New Exception("La ruta de entrada esta vacia.")
                        ' Dir with vbDirectory returns an empty string when nothing matches, which
                        ' is taken as a missing folder.
                        If Dir(ButtonEditIn.Text, vbDirectory) = "" Then Throw New Exception("La ruta de entrada esta no existe.")

                        If CheckEditProcessAutomatic.Checked Then
                            ' The comprobante field is enabled as a side effect of validating it.
                            ButtonEditPathComprobante.Enabled = True
                            If String.IsNullOrEmpty(ButtonEditPathComprobante.Text) Or String.IsNullOrWhiteSpace(ButtonEditPathComprobante.Text) Then Throw New Exception("La ruta de comprobante esta vacia.")
                            If Dir(ButtonEditPathComprobante.Text, vbDirectory) = "" Then Throw New Exception("La ruta de comprobante esta no existe.")

                        End If

                        If CheckEditMove.Checked Then
                            ButtonEditOut.Enabled = True
                            If String.IsNullOrEmpty(ButtonEditOut.Text) Or String.IsNullOrWhiteSpace(ButtonEditOut.Text) Then Throw New Exception("La ruta de salida esta vacia.")

                            If Dir(ButtonEditOut.Text, vbDirectory) = "" Then Throw New Exception("La ruta de salida no existe.")

                        End If

                    Else

                        ' When the named field has text, only that folder is checked.
                        If Dir(ruta, vbDirectory) = "" Then Throw New Exception(error1.ToString)

                    End If

                    'validar si es otro tipo de origen
                Case Else

                    ' The placeholder text counts as no project.
                    If Not String.IsNullOrEmpty(ButtonEditIdProyect.Text) AndAlso ButtonEditIdProyect.Text <> "Ingrese un proyecto" Then
                        Dim SateliteBAL As New CLS_gMaestra_BAL
                        Dim dt As New DataTable
                        Dim existeS As Boolean = False
                        ' Convert.ToInt32 throws on non-numeric text, which the catch reports as a
                        ' validation message.
                        dt = SateliteBAL.Satelites(Convert.ToInt32(ButtonEditIdProyect.Text))
                        For Each row In dt.Rows
                            ' The origin must appear in the SATELITE column of the project's rows,
                            ' compared case-insensitively; the loop stops at the first match.
                            If row("SATELITE").ToString.ToUpper = tipo.ToUpper Then
                                existeS = True
                                Exit For
                            Else
                                existeS = False
                            End If
                        Next
                        If Not existeS Then Throw New Exception(tipo & " No se encuentra instalado en el proyecto.")
                        guardar = True
                    Else
                        Throw New Exception(" Ingrese un Proyecto.")
                    End If
            End Select

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("valida:{0}", ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function


    Public Sub ListYear()
        Try
            Dim arrY(5) As Integer
            ' Adds six years, the current year and the five before it, so a stored year outside
            ' that range is not among the list items.
            For i = 0 To 5
                ComboBoxEditYear.Properties.Items.Add(Now.Year - i)
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("ListYear:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ComboBoxEditOrigin_Properties_Leave(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.Properties.Leave

    End Sub

    ''' <summary>
    ''' An empty TipoDir makes Valida run the full check for the current origin, including the
    ''' satellite lookup for non-XML origins.
    ''' </summary>
    Private Sub ButtonEditIdProyect_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIdProyect.Properties.Leave
        'valida los campos
        Valida(ComboBoxEditOrigin.Text, False, "")
    End Sub

    ''' <summary>
    ''' The strings passed by these handlers are the ones Valida compares to pick which field to
    ''' check.
    ''' </summary>
    Private Sub ButtonEditIn_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIn.Properties.Leave
        'valida los campos
        Valida(ComboBoxEditOrigin.Text, False, "entrada")

    End Sub

    Private Sub ButtonEditOut_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditOut.Properties.Leave
        'valida los campos
        Valida(ComboBoxEditOrigin.Text, False, "salida")

    End Sub

    Private Sub ButtonEditPathComprobante_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditPathComprobante.Properties.Leave
        'valida los campos 
        Valida(ComboBoxEditOrigin.Text, False, "Ruta De comprobante")

    End Sub
    Private Sub ButtonEditIdEspirit_DoubleClick(sender As Object, e As EventArgs) Handles ButtonEditIdEspirit.DoubleClick
        ' bEnableEvents is cleared while the catalog dialog is open, so a repeated event does
        ' nothing. The Finally block restores it and the cursor even when an error occurs.
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Cursor = Cursors.WaitCursor
                Using CatalogoProyectosVisor As New xCNC120011
                    With CatalogoProyectosVisor
                        If .ShowDialog = DialogResult.OK Then
                            If .ProjectInfo IsNot Nothing Then
                                ' Only an OK result with a selected project changes the field.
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
        ' The combo text is compared with the current year number; only for the current year can
        ' the current-month option be chosen.
        If ComboBoxEditYear.Text = Now.Year Then
            RadioGroupMonth.Properties.Items.First(Function(x) x.Description = "Mes actual").Enabled = True
            ' Index 1 is selected when the stored month equals the current month, matching how
            ' Save writes Now.Month for that option.
            RadioGroupMonth.SelectedIndex = If(NorberiaConfigInfo.processMonth = Now.Month, 1, 0)
        Else

            ' For other years the current-month option is disabled and the selection goes back to
            ' index 0.
            RadioGroupMonth.Properties.Items.First(Function(x) x.Description = "Mes actual").Enabled = False
            RadioGroupMonth.SelectedIndex = 0
        End If

    End Sub

    Private Sub ButtonEditIdProyect_Click(sender As Object, e As EventArgs) Handles ButtonEditIdProyect.Click
        ' Same re-entry guard as the double-click handler above, here filling the project id that
        ' Valida checks against its satellites.
        If bEnableEvents Then
            bEnableEvents = False
            Try
                Cursor = Cursors.WaitCursor
                Using CatalogoProyectosVisor As New xCNC120011
                    With CatalogoProyectosVisor

                        If .ShowDialog = DialogResult.OK Then
                            If .ProjectInfo IsNot Nothing Then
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
