' A DevExpress WinForms form that edits one stored import configuration: origin, import type,
' project number, input and output folders, and whether files are moved. On load it creates the
' business object and calls LoadConfig, which fetches the stored record into a shared field and
' copies it into the editors. The origin combo decides which editors are active: "XML" enables the
' folder pickers and the move option, and any other origin enables the project box. Valida checks
' the inputs for the current origin when an editor loses focus and before saving. The save handler
' then copies the editors back into the shared record and stores it.
Imports System.IO
Imports DevExpress.XtraEditors.Controls
Imports GarreVel
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Public Class xINC100011
    Dim SelectProject As CLS_ProjectInfo
    Dim ListProjects As List(Of CLS_ProjectInfo)
    ''' <summary>
    ''' The single configuration record read by LoadConfig, filled by the save handler and passed to
    ''' Save; the Id that Save returns is kept on it.
    ''' </summary>
    Dim NorberiaConfigInfo As CLS_NorberiaConfig_INFO
    Dim NorberiaConfigBAL As CLS_NorberiaConfig_BAL
    Dim guardar As Boolean = True
    ''' <summary>
    ''' The business object must exist before LoadConfig, because LoadConfig calls GetConfig on it.
    ''' If no record comes back, a new empty one is created so that the save handler always has an
    ''' object to fill.
    ''' </summary>
    Private Sub xINC100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        NorberiaConfigBAL = New CLS_NorberiaConfig_BAL
        Me.LoadConfig()
        If NorberiaConfigInfo Is Nothing Then
            NorberiaConfigInfo = New CLS_NorberiaConfig_INFO
        End If

    End Sub

    ''' <summary>
    ''' Checking the move option for XML raises CheckEditMove_CheckedChanged, which enables the
    ''' output folder again. For other origins the box is cleared, so the output picker stays
    ''' disabled.
    ''' </summary>
    Private Sub ComboBoxEditOrigin_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.SelectedValueChanged
        Try
            If DirectCast(sender, DevExpress.XtraEditors.ComboBoxEdit).Text.Equals("XML") Then
                TextEditProyect.Enabled = False

                ButtonEditIn.Enabled = True
                ButtonEditOut.Enabled = True
                CheckEditMove.Enabled = True
                CheckEditMove.Checked = True
            Else
                TextEditProyect.Enabled = True
                ButtonEditIn.Enabled = False
                CheckEditMove.Enabled = False
                ButtonEditOut.Enabled = False
                CheckEditMove.Checked = False
                CheckEditMove.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show($"ComboBoxEditOrigin_SelectedValueChanged:{ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' The chosen folder goes into whichever ButtonEdit raised the click. If the dialog is
    ''' cancelled, the existing text is left unchanged.
    ''' </summary>
    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            Dim edt As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim fd As New System.Windows.Forms.FolderBrowserDialog
            If fd.ShowDialog = DialogResult.OK Then
                edt.Text = fd.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show($"ButtonEditIn_ButtonClick:{ex.Message}")
        End Try
    End Sub
    Private Sub ButtonEditOut_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ButtonEditOut.ButtonClick
        Try
            Dim edt As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim fd As New System.Windows.Forms.FolderBrowserDialog
            If fd.ShowDialog = DialogResult.OK Then
                edt.Text = fd.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show($"ButtonEditOut_ButtonClick:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' An output folder is only editable while files are set to be moved.
    ''' </summary>
    Private Sub CheckEditMove_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditMove.CheckedChanged
        Try
            If Not DirectCast(sender, DevExpress.XtraEditors.CheckEdit).Checked Then
                ButtonEditOut.Enabled = False
            Else
                ButtonEditOut.Enabled = True
            End If

        Catch ex As Exception
            MessageBox.Show($"ButtonEditOut_ButtonClick:{ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Nothing is written unless Valida accepts the current origin. For a non-XML origin the
    ''' project text goes through CInt, so text that cannot be converted raises an exception that
    ''' the Catch reports. MoveFile is also forced to False before it is copied.
    ''' </summary>
    Private Sub BarButtonItemSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemSave.ItemClick
        Try
            If Valida(ComboBoxEditOrigin.Text, False) Then
                If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                    NorberiaConfigInfo.IdProject = CInt(TextEditProyect.Text)
                    CheckEditMove.Checked = False
                End If
                With NorberiaConfigInfo
                    .Origin = ComboBoxEditOrigin.Text
                    .TypeImport = ComboBoxEditTypeImport.Text
                    .MoveFile = CheckEditMove.Checked
                    .InputPath = ButtonEditIn.Text
                    .OutputPath = ButtonEditOut.Text
                End With
                ' The returned Id is stored on the same object, so any later save in this session
                ' passes that Id back to Save.
                NorberiaConfigInfo.Id = NorberiaConfigBAL.Save(NorberiaConfigInfo)
                MessageBox.Show("Registro con éxito", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show($"ButtonEditIn_ButtonClick:{ex.Message}")
        End Try
    End Sub
    Public Sub LoadConfig()
        Try
            ' A failure inside GetConfig is caught below and leaves the field unassigned. In that
            ' case the Load handler creates the empty record.
            NorberiaConfigInfo = NorberiaConfigBAL.GetConfig
            If Not NorberiaConfigInfo Is Nothing Then

                ComboBoxEditOrigin.SelectedText = NorberiaConfigInfo.Origin
                ComboBoxEditTypeImport.SelectedText = NorberiaConfigInfo.TypeImport
                CheckEditMove.Checked = NorberiaConfigInfo.MoveFile
                If NorberiaConfigInfo.IdProject > 0 Then
                    TextEditProyect.Text = CStr(NorberiaConfigInfo.IdProject)
                End If

                ButtonEditIn.Text = NorberiaConfigInfo.InputPath
                ButtonEditOut.Text = NorberiaConfigInfo.OutputPath
                ' A record whose Origin is Nothing makes Equals throw, and the message box reports
                ' it as a LoadConfig error.
                If NorberiaConfigInfo.Origin.Equals("XML") Then
                    TextEditProyect.Enabled = False

                    ButtonEditIn.Enabled = True
                    ButtonEditOut.Enabled = True
                    CheckEditMove.Enabled = True
                Else
                    TextEditProyect.Enabled = True

                    ButtonEditIn.Enabled = False
                    ButtonEditOut.Enabled = False
                    CheckEditMove.Enabled = False
                End If
                ' This assignment comes after the origin branch and overrides it, so the output
                ' folder's enabled state always follows the stored MoveFile flag.
                ButtonEditOut.Enabled = NorberiaConfigInfo.MoveFile
            Else
                ' With no stored record, the form starts with a blank project, the first import
                ' type and the move option checked.
                TextEditProyect.Text = String.Empty
                ComboBoxEditTypeImport.SelectedIndex = 0
                CheckEditMove.Checked = True
            End If

        Catch ex As Exception
            MessageBox.Show($"LoadConfig:{ex.Message}")
        End Try
    End Sub
    Private Sub ButtonEditIn_EditValueChanged(sender As Object, e As EventArgs) Handles ButtonEditIn.EditValueChanged

    End Sub
#Region "UTILS"
    ''' <summary>
    ''' Each failed check throws, and the single Catch turns it into a message box and a False
    ''' result. Callers only ever see True or False.
    ''' </summary>
    Public Function Valida(ByVal tipo As String, Optional ByVal obligatorio As Boolean = False, Optional TipoDir As String = "")

        Try
            Dim path As String
            If String.IsNullOrEmpty(tipo) Then
                Throw New Exception("El Tipo Origen no debe estar vacio.")
            End If
            Select Case tipo.ToUpper
                Case "XML"
                    Dim mensaje As New Text.StringBuilder

                    ' Without a folder kind, the prepared message names both folders, and path
                    ' stays unset, which forces the full check further down.
                    If String.IsNullOrEmpty(TipoDir) Then

                        TipoDir = " entrada o salida"
                    End If
                    mensaje.AppendFormat("La ruta de {0} no existe.", TipoDir)
                    If TipoDir = "entrada" Then
                        path = ButtonEditIn.Text
                    End If
                    If TipoDir = "salida" Then
                        path = ButtonEditOut.Text
                    End If
                    ' Path is filled only for "entrada" or "salida", and only then can it be
                    ' non-blank. Otherwise the input folder must be filled and exist, and the
                    ' output folder is checked only when moving is on. For example, leaving the
                    ' input editor empty gives an empty path, and the full check then reports "La
                    ' ruta de entrada esta vacia."
                    If (String.IsNullOrEmpty(path) Or String.IsNullOrWhiteSpace(path)) Then

                        If String.IsNullOrEmpty(ButtonEditIn.Text) Or String.IsNullOrWhiteSpace(ButtonEditIn.Text) Then
                            Throw New Exception("La ruta de entrada esta vacia.")

                        ElseIf Dir(ButtonEditIn.Text, FileAttribute.Directory) = "" Then

                            Throw New Exception("La ruta de entrada esta no existe.")
                        Else
                            If CheckEditMove.Checked Then
                                ButtonEditOut.Enabled = True
                                If String.IsNullOrEmpty(ButtonEditOut.Text) Or String.IsNullOrWhiteSpace(ButtonEditOut.Text) Then
                                    Throw New Exception("La ruta de salida esta vacia.")
                                ElseIf Dir(ButtonEditOut.Text, FileAttribute.Directory) = "" Then

                                    Throw New Exception("La ruta de salida no existe.")
                                End If

                            End If
                        End If

                    Else
                        ' With a non-blank path, only the folder for the editor that lost focus is
                        ' checked.
                        If Dir(path, FileAttribute.Directory) = "" Then
                            Throw New Exception(mensaje.ToString)
                        End If
                    End If

                Case Else
                    ' For non-XML origins the project must list the origin among its satellites.
                    ' The SATELITE column is compared without regard to case, so an origin "Abc"
                    ' matches a row "ABC". An empty table leaves ok False and raises the
                    ' not-installed error.
                    If Not String.IsNullOrEmpty(TextEditProyect.Text) Then

                        Dim gBal As New CLS_gMaestra_BAL
                        Dim dt As New DataTable
                        Dim ok As Boolean = False
                        dt = gBal.Satelites(TextEditProyect.Text)
                        For Each dr In dt.Rows
                            If dr("SATELITE").ToString.ToUpper = tipo.ToUpper Then
                                ok = True
                                Exit For
                            Else
                                ok = False

                            End If
                        Next

                        If Not ok Then
                            Throw New Exception(tipo & " No se encuentra instalado en el proyecto.")
                        Else
                            guardar = True

                        End If

                    Else
                        Throw New Exception(" Seleccione un Proyecto.")
                    End If

            End Select


            Return True
        Catch ex As Exception
            MessageBox.Show($"valida:{ex.Message}", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function
#End Region

    Private Sub ComboBoxEditOrigin_Properties_Leave(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.Properties.Leave

    End Sub

    ''' <summary>
    ''' Every Leave handler below only validates and discards the result. A failure shows a message
    ''' but does not keep focus on the editor.
    ''' </summary>
    Private Sub ComboBoxEditProject_Properties_Leave(sender As Object, e As EventArgs) Handles TextEditProyect.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, False)
    End Sub

    Private Sub ButtonEditIn_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIn.Properties.Leave
        ' Passing "entrada" limits the check to the input folder once it has text in it.
        Valida(ComboBoxEditOrigin.Text, False, "entrada")
    End Sub

    Private Sub ButtonEditOut_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditOut.Properties.Leave
        Valida(ComboBoxEditOrigin.Text, False, "salida")
    End Sub

End Class
