' A settings screen that loads one import configuration record through a business-layer object,
' shows it in DevExpress editors, validates it and saves it back. On load the business object is
' created, LoadConfig fills the editors, and a blank record is created if none came back. The
' origin choice decides which editors are active: "XML" enables the input and output folder
' pickers and disables the project box, while any other origin does the reverse. Valida is shared
' by the save button and the leave handlers of the project and folder editors. It reports its own
' errors and returns False instead of throwing. NorberiaConfigInfo is the shared state that is
' loaded, overwritten by the editors on save, and given the Id that Save returns.
Imports MinetraLogic.v5_2_3_0
Imports Evrera.v5_2_3_0
Imports MinetraPresentation.v5_2_3_0
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.Base
Imports MinetraCore.v5_2_3_0
Imports DevExpress.XtraEditors
Imports ClosedXML.Excel
Imports System.Text
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects


Namespace Forms
Public Class xINC100011

    Dim SelectProject As CLS_ProjectInfo
    Dim ListProjects As List(Of CLS_ProjectInfo)

    Private NorberiaConfigInfo As CLS_NorberiaConfig_INFO
    Private NorberiaConfigBAL As CLS_NorberiaConfig_BAL
    Private guardar As Boolean = True

    Private Sub xINC100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Must be created before LoadConfig, which calls GetConfig on it.
        NorberiaConfigBAL = New CLS_NorberiaConfig_BAL

        LoadConfig()

        ' GetConfig may return Nothing, or LoadConfig may have caught an error, so a blank record
        ' is made here so that the save handler always has an object to fill.
        If NorberiaConfigInfo Is Nothing Then
            NorberiaConfigInfo = New CLS_NorberiaConfig_INFO
        End If


    End Sub
    Private Sub ComboBoxEditOrigin_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.SelectedValueChanged

        Try

            ' This is an exact, case-sensitive match on the shown text, while Valida upper-cases
            ' the origin before comparing.
            If (CType(sender, ComboBoxEdit).Text.Equals("XML")) Then

                TextEditProyect.Enabled = False
                ButtonEditIn.Enabled = True
                ButtonEditOut.Enabled = True
            Else
                TextEditProyect.Enabled = True
                ButtonEditIn.Enabled = False
                ButtonEditOut.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditOrigin_SelectedValueChanged:{0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Writes the chosen folder into the editor that raised the event. If the dialog is cancelled,
    ''' the text is left unchanged.
    ''' </summary>
    Private Sub ButtonEditIn_ButtonClick(sender As Object, e As Controls.ButtonPressedEventArgs) Handles ButtonEditIn.ButtonClick
        Try
            Dim buttonIn As ButtonEdit = CType(sender, ButtonEdit)

            Dim folderBrowserDialog As New FolderBrowserDialog

            If folderBrowserDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                buttonIn.Text = folderBrowserDialog.SelectedPath
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub ButtonEditOut_ButtonClick(sender As Object, e As Controls.ButtonPressedEventArgs) Handles ButtonEditOut.ButtonClick
        Try
            Dim ButtonOut As ButtonEdit = CType(sender, ButtonEdit)

            Dim folderBrowserDialog As New FolderBrowserDialog

            If folderBrowserDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                ButtonOut.Text = folderBrowserDialog.SelectedPath
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub CheckEditMove_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEditMove.CheckedChanged

        Try

            ' The output folder only matters when files are moved, so its editor follows the check
            ' box.
            If Not CType(sender, CheckEdit).Checked Then
                ButtonEditOut.Enabled = False

            Else
                ButtonEditOut.Enabled = True
            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditOut_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemSave.ItemClick
        Try

            ' No directory type is passed, so for XML Valida checks the input path, and the output
            ' path too when Move is checked.
            If Valida(ComboBoxEditOrigin.Text) Then
                ' The project id is taken only for non-XML origins. For XML, IdProject keeps
                ' whatever value was loaded.
                If Not ComboBoxEditOrigin.Text.Equals("XML") Then
                    NorberiaConfigInfo.IdProject = TextEditProyect.Text
                End If

                With NorberiaConfigInfo
                    .Origin = ComboBoxEditOrigin.Text
                    .TypeImport = ComboBoxEditTypeImport.Text
                    .MoveFile = CheckEditMove.Checked
                    .InputPath = ButtonEditIn.Text
                    .OutputPath = ButtonEditOut.Text

                End With

                ' The value returned by Save replaces the record's Id.
                NorberiaConfigInfo.Id = NorberiaConfigBAL.Save(NorberiaConfigInfo)
                MessageBox.Show("Registro con éxito", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("ButtonEditIn_ButtonClick:{0}", ex.Message))
        End Try
    End Sub

    Public Sub LoadConfig()
        Try
            NorberiaConfigInfo = NorberiaConfigBAL.GetConfig()

            If NorberiaConfigInfo IsNot Nothing Then

                ComboBoxEditOrigin.SelectedText = NorberiaConfigInfo.Origin
                ComboBoxEditTypeImport.SelectedText = NorberiaConfigInfo.TypeImport
                CheckEditMove.Checked = NorberiaConfigInfo.MoveFile

                ' The project id is shown only when it is positive. Otherwise the box keeps its
                ' current text.
                If (NorberiaConfigInfo.IdProject > 0) Then

                    TextEditProyect.Text = NorberiaConfigInfo.IdProject
                End If

                ButtonEditIn.Text = NorberiaConfigInfo.InputPath
                ButtonEditOut.Text = NorberiaConfigInfo.OutputPath

                If NorberiaConfigInfo.Origin.Equals("XML") Then
                    TextEditProyect.Enabled = False
                    ButtonEditIn.Enabled = True
                    ButtonEditOut.Enabled = True

                Else
                    TextEditProyect.Enabled = True
                    ButtonEditIn.Enabled = False
                    ButtonEditOut.Enabled = False

                End If

                ' This overrides the origin branch above, so the output editor's state depends on
                ' MoveFile alone. For example, a non-XML origin with MoveFile set leaves output
                ' enabled while input is disabled.
                ButtonEditOut.Enabled = NorberiaConfigInfo.MoveFile
            Else
                TextEditProyect.Text = String.Empty
                ' With no stored record, the project box is cleared and the first import type is
                ' preselected.
                ComboBoxEditTypeImport.SelectedIndex = 0
            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("LoadConfig:{0}", ex.Message))
        End Try

    End Sub

    Private Sub ButtonEditIn_EditValueChanged(sender As Object, e As EventArgs) Handles ButtonEditIn.EditValueChanged

    End Sub


    ''' <summary>
    ''' Returns True or False boxed as Object. On failure it has already shown the reason in a
    ''' message box. TipoDir selects a single directory check: "entrada" for input, "salida" for
    ''' output, or empty for the full check.
    ''' </summary>
    Public Function Valida(tipo As String, Optional obligatorio As Boolean = False, Optional TipoDir As String = "") As Object

        Try

            If String.IsNullOrEmpty(tipo) Then
                Throw New Exception("El Tipo Origen no debe estar vacio.")
            End If

            ' Upper-casing lets "xml" reach the XML branch as well.
            Select Case tipo.ToUpper

                Case "XML"
                    Dim Mensaje As New StringBuilder
                    Dim DirectorioEntradaSalida As String

                    ' The generic wording is used only in the message. Because it matches neither
                    ' "entrada" nor "salida", the directory variable stays Nothing and the full
                    ' check below runs.
                    If String.IsNullOrEmpty(TipoDir) Then
                        TipoDir = " entrada o salida"
                    End If

                    Mensaje.AppendFormat("La ruta de {0} no existe.", TipoDir)

                    If TipoDir = "entrada" Then
                        DirectorioEntradaSalida = ButtonEditIn.Text
                    End If

                    If TipoDir = "salida" Then
                        DirectorioEntradaSalida = ButtonEditOut.Text
                    End If

                    ' A blank directory runs the full check. This covers the case where no type
                    ' was given, and the case where the named editor is blank. Input must be
                    ' non-blank and exist, and output is checked only when Move is checked. Dir
                    ' with vbDirectory returns "" when nothing exists at the path.
                    If String.IsNullOrEmpty(DirectorioEntradaSalida) Or String.IsNullOrWhiteSpace(DirectorioEntradaSalida) Then

                        If String.IsNullOrEmpty(ButtonEditIn.Text) Or String.IsNullOrWhiteSpace(ButtonEditIn.Text) Then
                            Throw New Exception("La ruta de entrada esta vacia.")
                        ElseIf Dir(ButtonEditIn.Text, vbDirectory) = "" Then
                            Throw New Exception("La ruta de entrada esta no existe.")
                        End If


                        If CheckEditMove.Checked Then
                            ' As a side effect, this re-enables the output editor whenever Move is
                            ' checked.
                            ButtonEditOut.Enabled = True
                            If String.IsNullOrEmpty(ButtonEditOut.Text) Or String.IsNullOrWhiteSpace(ButtonEditOut.Text) Then
                                Throw New Exception("La ruta de salida esta vacia.")
                            ElseIf Dir(ButtonEditOut.Text, vbDirectory) = "" Then
                                Throw New Exception("La ruta de salida no existe.")

                            End If
                        End If

                    Else
                        ' A specific, non-blank directory was given, so only its existence is
                        ' checked with the message built above. For example, TipoDir "salida"
                        ' gives "La ruta de salida no existe.".
                        If Dir(DirectorioEntradaSalida, vbDirectory) = "" Then
                            Throw New Exception(Mensaje.ToString)
                        End If

                    End If


                Case Else
                    ' Any non-XML origin needs a project. The origin must match one of the
                    ' project's SATELITE values, compared in upper case, so "sap" matches a row
                    ' holding "SAP".
                    If Not String.IsNullOrEmpty(TextEditProyect.Text) Then
                        Dim dt As New CLS_gMaestra_BAL
                        Dim dtSatelites As New DataTable
                        Dim existe As Boolean = False
                        dtSatelites = dt.Satelites(TextEditProyect.Text)

                        ' The loop stops at the first match. If the table has no rows, existe
                        ' stays False and the check fails.
                        For Each row As Object In dtSatelites.Rows

                            If row("SATELITE").ToString.ToUpper = tipo.ToUpper Then
                                existe = True
                                Exit For
                            Else
                                existe = False
                            End If
                        Next

                        If Not existe Then
                            Throw New Exception(tipo & " No se encuentra instalado en el proyecto.")

                        End If
                        guardar = True

                    Else
                        Throw New Exception(" Seleccione un Proyecto.")

                    End If

            End Select

            Return True

        Catch ex As Exception
            ' Every failure, including errors from the business layer, ends here as an information
            ' message and a False result, so callers never receive an exception.
            MessageBox.Show(String.Format("valida:{0}", ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Return False
        End Try
    End Function

    Private Sub ComboBoxEditOrigin_Properties_Leave(sender As Object, e As EventArgs) Handles ComboBoxEditOrigin.Properties.Leave
    End Sub
    Private Sub ComboBoxEditProject_Properties_Leave(sender As Object, e As EventArgs) Handles TextEditProyect.Properties.Leave
        ' Leaving the project box re-runs the full validation for the current origin, so a message
        ' can appear while the user moves between fields.
        Valida(ComboBoxEditOrigin.Text)
    End Sub
    Private Sub ButtonEditIn_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditIn.Properties.Leave
        ' This checks only the input folder when it is non-blank, and falls back to the full check
        ' when it is blank.
        Valida(ComboBoxEditOrigin.Text, False, "entrada")
    End Sub

    Private Sub ButtonEditOut_Properties_Leave(sender As Object, e As EventArgs) Handles ButtonEditOut.Properties.Leave
        ' This checks only the output folder when it is non-blank. When it is blank, the full
        ' check runs, and that check tests the output path only if Move is checked.
        Valida(ComboBoxEditOrigin.Text, False, "salida")
    End Sub

End Class
End Namespace
