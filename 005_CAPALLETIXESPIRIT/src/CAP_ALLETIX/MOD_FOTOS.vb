' Copies a picture into a "tmp" folder under the application's startup path and returns the new
' path. Files over 15000 bytes are re-encoded as scaled JPEG files. FormatPicture checks the file
' size and draws a large picture into the module-level SourceToImage bitmap. ComprimirFoto then
' scales that bitmap and saves it through SaveJPGComprimida, which gets the JPEG encoder from
' GetInfoCodificador. ComprimirFoto reads SourceToImage, so FormatPicture must fill it first.
' Errors are shown in a message box, and the string functions then return Nothing.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Drawing.Imaging

Namespace CAP_ALLETIX
Module MOD_FOTOS
    ''' <summary>
    ''' Holds the pixels of the last large picture. FormatPicture writes it, ComprimirFoto reads it,
    ''' and the previous bitmap is disposed before it is replaced.
    ''' </summary>
    Dim SourceToImage As Bitmap

    Public Function FormatPicture(ByVal FullFileName As String) As String
        Dim fotoMostrar As String
        Dim NameFile As String
        Dim g As Graphics
        Try
            Dim fInfo As New FileInfo(FullFileName)
            ' Files of 15000 bytes or less are copied unchanged under the same name. Larger files
            ' are re-encoded.
            If fInfo.Length > 15000 Then
                ' The name is taken after the last backslash. A path with no backslash gives
                ' LastIndexOf -1, so the whole string is used.
                NameFile = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)
                Directory.CreateDirectory(Application.StartupPath + "\tmp")
                ' The picture is drawn into a new bitmap so that imgTemp, which is opened from the
                ' source file, can be disposed right away while the pixels stay in SourceToImage.
                Dim imgTemp As New Bitmap(FullFileName)
                If SourceToImage IsNot Nothing Then SourceToImage.Dispose()
                SourceToImage = New Bitmap(imgTemp.Width, imgTemp.Height)
                g = Graphics.FromImage(SourceToImage)
                g.DrawImage(imgTemp, 0, 0, SourceToImage.Width, SourceToImage.Height)
                g.Dispose()
                imgTemp.Dispose()
                ' The compressed JPEG keeps the source file name, including its original
                ' extension.
                fotoMostrar = ComprimirFoto(NameFile)
                Return fotoMostrar
            Else
                NameFile = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)
                Directory.CreateDirectory(Application.StartupPath + "\tmp")
                FileCopy(FullFileName, Application.StartupPath + "\tmp\" + NameFile)
                Return Application.StartupPath + "\tmp\" + NameFile
            End If
        Catch ex As Exception
            MessageBox.Show("FormatPicture : " + ex.Message)
        End Try
    End Function
    Public Function ComprimirFoto(ByVal FileName As String) As String
        Dim img As Bitmap
        Dim imgAux As Bitmap
        Dim aux As Bitmap
        Dim gOriginal As Graphics
        Dim g As Graphics
        Dim TestResize As Boolean
        Dim TestResize_H As Boolean
        Dim CalculoResize As Single

        TestResize = True
        TestResize_H = False

        Try
            ' Wide or square pictures fit a width of 328, and portrait pictures fit a height of
            ' 352. For example, 800x600 gives 328/800 = 0.41, so 328x246. A portrait picture of
            ' 100x200 gives 352/200 = 1.76, so 176x352.
            If SourceToImage.Height > SourceToImage.Width Then
                TestResize = False
                TestResize_H = True
            End If

            ' Pictures narrower than 328 keep their width scale. They are only fitted to a height
            ' of 352 when they are taller than that, so 300x200 stays 300x200.
            If SourceToImage.Width < 328 Then
                TestResize = False

                If SourceToImage.Height > 352 Then
                    TestResize_H = True
                End If
            End If

            CalculoResize = 1

            ' The zero checks keep a zero dimension from reaching the division. CalculoResize then
            ' stays at 1.
            If SourceToImage.Width > 0 Then
                If TestResize = True Then
                    CalculoResize = 328 / SourceToImage.Width
                End If
            End If

            If SourceToImage.Height > 0 Then
                If TestResize_H = True Then
                    CalculoResize = 352 / SourceToImage.Height
                End If
            End If

            ' CInt rounds the scaled sizes to the nearest whole pixel.
            imgAux = New Bitmap(CInt(SourceToImage.Width * CalculoResize), CInt(SourceToImage.Height * CalculoResize))
            gOriginal = Graphics.FromImage(imgAux)
            gOriginal.DrawImage(SourceToImage, 0, 0, imgAux.Width, imgAux.Height)
            ' The quality is 85 on the JPEG encoder's 0–100 scale. CBool is needed because
            ' SaveJPGComprimida returns an Object. On failure, the function frees its objects and
            ' returns Nothing.
            If Not CBool(SaveJPGComprimida(imgAux, Application.StartupPath + "\tmp\" + FileName, 85)) Then
                gOriginal.Dispose()
                imgAux.Dispose()
                Return Nothing
            End If
            img = New Bitmap(Application.StartupPath + "\tmp\" + FileName)
            aux = New Bitmap(img.Width, img.Height)
            g = Graphics.FromImage(aux)
            g.DrawImage(img, 0, 0, aux.Width, aux.Height)
            g.Dispose()
            img.Dispose()
            gOriginal.Dispose()
            imgAux.Dispose()
            Return Application.StartupPath + "\tmp\" + FileName
        Catch ex As Exception
            MessageBox.Show("ComprimirImagen : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns True after a successful save, or False after showing the error. The compresion value
    ''' is passed to the encoder as a Long quality parameter.
    ''' </summary>
    Public Function SaveJPGComprimida(ByVal imagen As Image, ByVal archivo As String, ByVal compresion As Long)
        Dim parametros As New EncoderParameters(1)
        Dim codificador As ImageCodecInfo = GetInfoCodificador("image/jpeg")
        parametros.Param(0) = New EncoderParameter(Encoder.Quality, compresion)
        Try
            imagen.Save(archivo, codificador, parametros)
            Return True
        Catch ex As Exception
            MessageBox.Show("SaveJPGComprimida : " + ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Scans the installed GDI+ encoders in order and returns the first one whose MIME type matches
    ''' exactly. It returns Nothing when none matches.
    ''' </summary>
    Public Function GetInfoCodificador(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim codifi() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
        For j = 0 To codifi.Length - 1
            If (codifi(j).MimeType = mimeType) Then
                Return codifi(j)
            End If
        Next j
        Return Nothing
    End Function

End Module
End Namespace
