' Registers a file the user picks as a digital document record for the book, document, cycle and
' signer group whose Ids the caller sets. Loading the form looks up the signer group's scanner
' directory so the file picker can start there. Publishing takes the chosen path, builds an info
' entity with the file's name, extension and formatted size, and saves it through the business
' layer. After a successful save the form closes with OK; Cancel closes it with Cancel.
Imports DevExpress.XtraEditors

Public Class xEBD490010
    Public Property BookId As Integer
    Public Property DocId As Integer
    Public Property CicloId As Integer
    Public Property GrupoFirmanteId As Integer
    ''' <summary>
    ''' Stays empty unless AsignarDirInicial finds a non-blank directory for the signer group.
    ''' </summary>
    Private DirPathInicialDigitalizador As String = String.Empty

    Private Sub CancelarSimpleButton_Click(sender As Object, e As EventArgs) Handles CancelarSimpleButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PublicarSimpleButton_Click(sender As Object, e As EventArgs) Handles PublicarSimpleButton.Click

        Try
            ' An empty path does nothing and shows no message, but the Finally block still hides
            ' the label and restores the cursor.
            If Not String.IsNullOrWhiteSpace(ArchivoButtonEdit.Text) Then
                Dim ArchivoDir As String = ArchivoButtonEdit.Text

                Cursor = Cursors.WaitCursor
                lblMessage.Text = "Agregar Documento Digital..."
                lblMessage.ForeColor = Color.Green
                lblMessage.Visible = True

                ' Defaults the description to the bare file name, e.g. "C:\scan\acta.pdf" gives
                ' "acta".
                If String.IsNullOrWhiteSpace(DescripcionTextEdit.Text) Then
                    DescripcionTextEdit.Text = System.IO.Path.GetFileNameWithoutExtension(ArchivoDir)
                End If

                ' Lets the wait cursor and green label repaint before the save blocks the UI
                ' thread.
                Application.DoEvents()


                Dim DocDigAEntity = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_iDigitalizador_DoctosInfo
                Dim DocDigULBAL = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_iDigitalizador_DoctosBAL

                Dim RegistrarADocument As New System.IO.FileInfo(ArchivoDir)

                If RegistrarADocument.Exists Then
                    Try

                        With DocDigAEntity
                            .CicloId = CicloId
                            .GrupoFirmanteId = GrupoFirmanteId
                            .Descripcion = DescripcionTextEdit.Text
                            .ArchivoDir = ArchivoDir
                            .DocId = DocId
                            .BookId = BookId

                            ' Throws for files over 3 MB. The inner Catch shows that message, so
                            ' nothing is saved and the form stays open.
                            .FileSize = ObtenTamañoArchivo(ArchivoDir)
                            .FileType = System.IO.Path.GetExtension(ArchivoDir)
                            .FileName = System.IO.Path.GetFileNameWithoutExtension(ArchivoDir)


                        End With

                        DocDigULBAL.Save(DocDigAEntity)
                        lblMessage.Text = ""
                        MessageBox.Show("Archivo de Documento Digital publicado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Setting DialogResult to OK tells the caller that a record was saved.
                        DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()

                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    End Try
                Else
                    MessageBox.Show("No encuentro el archivo seleccionado.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("PublicarSimpleButton_Click: " + ex.Message)
        Finally
            lblMessage.Visible = False
            Application.DoEvents()
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub ArchivoButtonEdit_ButtonClick(sender As Object, e As Controls.ButtonPressedEventArgs) Handles ArchivoButtonEdit.ButtonClick
        Dim sfd As New OpenFileDialog
        lblMessage.Text = "Seleccionando archivo..."
        sfd.Multiselect = False
        sfd.Title = "Seleccione archivo"
        sfd.Filter = "Archivos Documento Digital (*.*)|*.*"
        ' The directory is applied only when one was set and it still exists on disk. Otherwise
        ' the dialog opens in its default location.
        If Not String.IsNullOrEmpty(DirPathInicialDigitalizador) AndAlso IO.Directory.Exists(DirPathInicialDigitalizador) Then
            sfd.InitialDirectory = DirPathInicialDigitalizador
        End If

        If sfd.ShowDialog() = DialogResult.OK Then
            ArchivoButtonEdit.Text = sfd.FileName
            lblMessage.Text = "Archivo seleccionado."
        End If

    End Sub

    Private Sub xEBD450010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = "Agregar Documento Digital"
        FormNameBarStaticItem.Caption = Me.Name
        ' Runs during Load, so GrupoFirmanteId must be assigned before the form is shown.
        AsignarDirInicial()
    End Sub

    Function ObtenTamañoArchivo(ByVal FileFullPath As String) As String

        Try
            Dim ArchivoDirF As New IO.FileInfo(FileFullPath)
            Dim ArchivoDirInfo As String
            If ArchivoDirF.Exists Then

                ' The limit is 3,145,728 bytes. The label also turns red so the user can see the
                ' reason.
                If ArchivoDirF.Length > (1024 * 1024 * 3) Then
                    lblMessage.Text = "Archivo muy grande"
                    lblMessage.ForeColor = Color.Red
                    Throw New Exception("El archivo no puede ser mayor a 3 MB")
                End If

                ' Sizes above 1024 KB are shown in Mb, others in Kb, rounded to two decimals. For
                ' example, 1,572,864 bytes gives nB = 1536, which shows as "1.5 Mb". 512,000 bytes
                ' gives 500, which shows as "500 Kb".
                Dim nB As Double = ArchivoDirF.Length / 1024
                If nB > 1024 Then
                    ArchivoDirInfo = Math.Round(nB / 1024, 2).ToString & " Mb"
                Else
                    ArchivoDirInfo = Math.Round(nB, 2).ToString & " Kb"
                End If

                Return ArchivoDirInfo
            Else
                ' A missing file yields an empty size string instead of an error.
                Return String.Empty
            End If

        Catch ex As Exception
            ' Only the message is kept, so callers see a plain Exception.
            Throw New Exception(ex.Message)
        End Try

    End Function

    Public Sub AsignarDirInicial()

        Try


            Dim GrupoFirmanteEntidad = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_GruposFirmantesInfo
            Dim GrupoFirmanteBAL = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_GruposFirmantesBAL

            ' Any failure in this lookup is swallowed by the empty Catch. The initial directory
            ' then stays empty, and the picker falls back to its default.
            GrupoFirmanteEntidad = GrupoFirmanteBAL.GetEntityObject(GrupoFirmanteId)


            If GrupoFirmanteEntidad.DirDigitalizador IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(GrupoFirmanteEntidad.DirDigitalizador) Then
                DirPathInicialDigitalizador = GrupoFirmanteEntidad.DirDigitalizador
            End If


        Catch ex As Exception

        End Try

    End Sub

End Class
