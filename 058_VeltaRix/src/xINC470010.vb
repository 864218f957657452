' Displays an XML document held as a string and lets the user save it to disk. The caller must set
' xmlString (and optionally UUIDString) before the form loads. Load parses it, writes a copy to a
' randomly named file under eFactTMP and points the browser control at that file. FileName links
' Load to FormClosed, which deletes that copy. The save button writes xmlString itself, not the
' browser's copy.
Imports System.Xml

Public Class xINC470010
    Private _xml As XmlDocument
    Public TempDirectory As String
    Public FileName As String
    Private _xmlString As String
    Private _UUIDString As String

    Public Property xmlString As String
        Set(value As String)
            _xmlString = value
        End Set
        Get
            Return _xmlString
        End Get
    End Property

    Public Property UUIDString As String
        Set(value As String)
            _UUIDString = value
        End Set
        Get
            Return _UUIDString
        End Get
    End Property

    Private Sub xINC470010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = $"Nómina [{UUIDString}]"
            FormNameBarStaticItem.Caption = $"xINC470010"
            TempDirectory = $"{Environment.CurrentDirectory}\eFactTMP"

            _xml = New XmlDocument
            ' Prepending the declaration changes xmlString itself, so a later save also carries
            ' it; a Nothing xmlString throws here and ends up in the message box below.
            If Not xmlString.StartsWith("<?xml version=") Then xmlString = "<?xml version=""1.0"" encoding=""UTF-8""?>" & xmlString
            _xml.LoadXml(xmlString)

            If Not IO.Directory.Exists(TempDirectory) Then IO.Directory.CreateDirectory(TempDirectory)

            ' A random name keeps two open forms from overwriting each other's temporary copy.
            FileName = IO.Path.GetRandomFileName()
            FileName = IO.Path.Combine(TempDirectory, FileName)
            _xml.Save(FileName)

            ' The control renders the saved file from its path rather than from the string.
            WebBrowserXML.Navigate(FileName)

        Catch ex As Exception
            MessageBox.Show($"xINC470010_Load: {ex.Message}")
        End Try
    End Sub

    Private Sub xINC470010_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' A failed delete is ignored, so the form still closes and the copy may stay in
            ' eFactTMP.
            If Not String.IsNullOrEmpty(FileName) Then IO.File.Delete(FileName)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            Using SaveFileDialog1 As New SaveFileDialog()
            SaveFileDialog1.AddExtension = True
            SaveFileDialog1.DefaultExt = "xml"
            SaveFileDialog1.Filter = "(*.xml)|*.xml"
            SaveFileDialog1.Title = "Seleccione la ruta donde guardará el archivo XML."
            If Not String.IsNullOrEmpty(UUIDString) Then SaveFileDialog1.FileName = UUIDString
            ' Show Save File Dialog Box 
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                _xml = New XmlDocument
                ' Parsing again before writing means that text which is not well-formed XML raises
                ' an exception and no file is written.
                _xml.LoadXml(xmlString)
                LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(SaveFileDialog1.FileName, New System.Text.UTF8Encoding().GetBytes(xmlString))
                MessageBox.Show("Archivo XML guardado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            End Using
        Catch ex As Exception
            MessageBox.Show($"BarButtonItem1_ItemClick: {ex.Message}")
        End Try
    End Sub
End Class
