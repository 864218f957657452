' Passes book-name and stored-XML lookups through to the data layer, and writes XML text into a
' Temp folder under the process's current directory. CreateXMLFile parses the text and saves it
' there. DeleteTempFolder removes that folder and everything in it, so returned file paths stop
' working after it runs.
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer
Imports System.IO
Imports System.Xml


Namespace BusinessLayer

    Public Class CLS_Import2GuardataBAL

#Region "Variables Privadas"

        Private ImportDAL As New CLS_Import2GuardataDAL
        ''' <summary>
        ''' Computed once when the object is created, so a later change of the current directory
        ''' does not move it.
        ''' </summary>
        Private path As String = String.Format("{0}\Temp", Environment.CurrentDirectory)

#End Region

#Region "Funciones Públicas"

        Public Function GetBookNameFromeFact_Cfds(ByVal ComprobanteBookId As Integer) As String
            Return ImportDAL.GetBookNameFromeFact_Cfds(ComprobanteBookId)
        End Function

        Public Function GetFieldXML(ByVal ComprobanteBookId As Integer, ByVal ComprobanteId As Integer, ByVal BookName As String) As String
            Return ImportDAL.GetFieldXML(ComprobanteBookId, ComprobanteId, BookName)
        End Function

        ''' <summary>
        ''' Creacion de archivo temporal con el nombre de XML
        ''' </summary>
        ''' <param name="NameDocument">Cadena con el nombre del archivo</param>
        ''' <param name="XMLContent">Cadena que contien el contenido</param>
        ''' <remarks>
        ''' </remarks>
        Public Function CreateXMLFile(ByVal NameDocument As String, ByVal XMLContent As String) As String
            Dim filename As String = String.Format("{0}\{1}", path, NameDocument)
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If
            Dim xmlDocument As New XmlDocument
            ' With no resolver, external DTDs or entities referenced by the XML are not fetched
            ' while parsing.
            xmlDocument.XmlResolver = Nothing
            ' Malformed content throws XmlException here, before any file is written, though the
            ' folder may already exist.
            xmlDocument.LoadXml(XMLContent)
            ' An existing file with the same name is overwritten. The Using block disposes the
            ' writer, so the file is complete before the path is returned.
            Using xmlWrite As XmlWriter = XmlWriter.Create(String.Format("{0}\{1}", path, NameDocument))
                xmlDocument.Save(xmlWrite)
            End Using

            Return filename
        End Function

        Public Sub DeleteTempFolder()
            If Directory.Exists(path) Then
                ' The True flag deletes the folder's contents too; without it, a non-empty folder
                ' raises IOException.
                Directory.Delete(path, True)
            End If
        End Sub

#End Region

    End Class

End Namespace
