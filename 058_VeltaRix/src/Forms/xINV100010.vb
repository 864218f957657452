' Shows the XML stored in the first row of Data inside the form's web browser. On load it parses
' the row's "XML" column and saves it under a TMP folder beside the application, named after the
' row's "UUID" column. It then navigates the browser to that file, and the file is deleted when
' the form closes.
Imports LORVAVEX.MINETRA.WinForms
Imports System.IO
Imports System.Xml

Namespace Forms
Public Class xINV100010
	Inherits eBookGeneralRibbonForm

    Private Sub xGDC120010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.WindowState = FormWindowState.Maximized
            Me.FormNameBarStaticItem.Caption = Me.Name

			' Data must already hold at least one row; otherwise the failure surfaces in the
			' message box below.
			StartXMLView()
		Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#Region " Atributos "

    Private m_ArchivoTMP As String = String.Empty

    Private Sub xINV100010_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The path stays empty if loading failed before saving, so there is nothing to delete.
        If String.IsNullOrEmpty(m_ArchivoTMP) Then Return
        Try
            File.Delete(m_ArchivoTMP)
        Catch exx As Exception
        End Try
    End Sub

    Private m_Data As DataTable
    Public Property Data As DataTable
        Get
            Return m_Data
        End Get
        Set(value As DataTable)
            m_Data = value
        End Set
    End Property

#End Region

#Region " Metodos "

    Private Sub StartXMLView()

        Try

			Dim dcmDocumento As New XmlDocument
			Dim strDirectorioTMP As String = String.Empty


			' Invalid XML throws here, before any file is written.
			dcmDocumento.LoadXml(CStr(m_Data.Rows(0)("XML")))

			If Not Directory.Exists($"{Application.StartupPath}\TMP") Then Directory.CreateDirectory($"{Application.StartupPath}\TMP")

			' A repeated UUID reuses the same file name, overwriting the earlier file.
			strDirectorioTMP = $"{m_Data.Rows(0)("UUID")}.xml"
            strDirectorioTMP = Path.Combine($"{Application.StartupPath}\TMP", strDirectorioTMP)

            dcmDocumento.Save(strDirectorioTMP)

			WebBrowser1.Navigate(strDirectorioTMP)
			' Recorded only after saving and navigating succeed.
			m_ArchivoTMP = strDirectorioTMP

        Catch ex As Exception
            ' Only the message survives; the Load handler displays it.
            Throw New Exception(ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
