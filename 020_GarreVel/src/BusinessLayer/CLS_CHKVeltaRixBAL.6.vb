' Writes the embedded NORBERIA image as a JPEG into the current directory if no such file is
' there, then registers that path as the client background. It also passes a table and field
' update through to the data layer, rethrowing any failure with the method name prefixed.
Imports System.Drawing.Imaging
Imports System.IO
Imports GarreVel.DataLayer
Imports LORVAVEX.CFD
Imports LORVAVEX.MINETRA.CoreFoundation.Dictionary.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Map
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.PACFD.BusinessLayer

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
	Inherits CLS_AssemblyStructure
	Private Function InstallBackgroundImage() As Boolean
		Dim fileName = "Fondo_NorberiaJPG.jpg"
		Dim pathFile = Path.Combine(Environment.CurrentDirectory, fileName)
		Try
			Dim config As CLS_ClientConfiguration
			' An existing file is kept as is, so a changed NORBERIA resource reaches disk only after
			' the old file is deleted.
			If Not File.Exists(pathFile) Then
				Dim data = LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.NORBERIA, ImageFormat.Jpeg)
				LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(pathFile, data)
			End If
			config = New CLS_ClientConfiguration
			config.InstallBackgroundImage(pathFile)
			' Failure always throws instead of returning False, so callers only ever see True.
			Return True
		Catch ex As Exception
            Throw New Exception($"InstallBackgroundImage : Error al intentar instalar [{pathFile}]: {ex.Message}")
		End Try
	End Function
	Public Sub ActualizaTablasCamposEspirit()
		Try
			Dim dal As New CLS_CHKEspiritDAL
			dal.ActualizaTablasCamposEspirit()
		Catch ex As Exception
			Dim msgError = $"CLS_CHKEspiritBAL.ActualizaTablasCamposEspirit: {ex.Message}"
			' The message goes to the console before the rethrow, so it is logged even if a caller
			' discards the exception.
			Console.WriteLine(msgError)
			Throw New Exception(msgError)
		End Try
	End Sub
End Class
End Namespace
