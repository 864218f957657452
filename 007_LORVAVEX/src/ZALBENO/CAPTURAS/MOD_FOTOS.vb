' Shrinks photo files before use and returns the path of a working copy under the application
' folder. FormatPicture and FormatPicture2 check the file size. Files over 15000 bytes are loaded
' into the module field SourceToImage and passed to ComprimirFoto or ComprimirFoto2. Those scale
' the bitmap and save it as JPEG at quality 85 through SaveJPGComprimida, which looks up the
' encoder with GetInfoCodificador. Smaller files are copied unchanged. The first pair writes to
' tmp under the original name, the second to tmpDocs with a "tmp_" prefix, and on any error each
' shows a message box and returns Nothing.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Namespace ZALBENO.CAPTURAS
Module MOD_FOTOS

    ''' <summary>
    ''' Bitmap handed from FormatPicture or FormatPicture2 to the matching compression function,
    ''' which reads it without checking it. It must be set before either compression function runs,
    ''' and each large file replaces it.
    ''' </summary>
    Dim SourceToImage As Bitmap

    Public Function FormatPicture(ByVal FullFileName As String) As String

        Try
            Dim fi As New System.IO.FileInfo(FullFileName)

            Dim sRutaFinal As String
            ' Only files above 15000 bytes are re-encoded. The size comes from the file itself, so
            ' a missing file throws here and ends in the message box.
            If fi.Length > 15000 Then

                ' Takes the text after the last backslash. With no backslash, LastIndexOf gives
                ' -1, so the start index is 0 and the whole string becomes the name.
                Dim sNombreArchivo As String = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)


                System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmp")

                ' The image is drawn into a new blank bitmap of the same size so the file-backed
                ' bitmap can be disposed at once. GDI+ keeps the source file locked while a bitmap
                ' loaded from it is alive.
                Dim bmp As New Bitmap(RutaNativa(FullFileName))
                Dim bmp2 As New Bitmap(bmp.Width, bmp.Height)
                SourceToImage = bmp2
                Dim g As Graphics = System.Drawing.Graphics.FromImage(SourceToImage)
                g.DrawImage(bmp, 0, 0, SourceToImage.Width, SourceToImage.Height)
                g.Dispose()
                bmp.Dispose()

                sRutaFinal = ComprimirFoto(sNombreArchivo)
                Return sRutaFinal

            Else

                Dim sNombreArchivo As String = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)

                System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmp")

                sRutaFinal = Application.StartupPath & "\tmp\" & sNombreArchivo

                ' The small file keeps its bytes and its name; only its folder changes.
                FileCopy(FullFileName, sRutaFinal)

                Return sRutaFinal

            End If

        Catch ex As Exception
            MessageBox.Show("FormatPicture : " & ex.Message)

        End Try


    End Function
    Public Function FormatPicture2(ByVal FullFileName As String) As String

        Try
            Dim fi As New System.IO.FileInfo(FullFileName)
            Dim sRutaFinal As String
            If fi.Length > 15000 Then

                Dim sNombreArchivo As String = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)
                ' The prefix is added in both branches, so every returned name starts with tmp_.
                sNombreArchivo = "tmp_" & sNombreArchivo
                If System.IO.Directory.Exists(Application.StartupPath & "\tmpDocs") = False Then _
                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmpDocs")

                Dim bmp As New Bitmap(RutaNativa(FullFileName))
                Dim bmp2 As New Bitmap(bmp.Width, bmp.Height)
                SourceToImage = bmp2
                Dim g As Graphics = System.Drawing.Graphics.FromImage(SourceToImage)
                g.DrawImage(bmp, 0, 0, SourceToImage.Width, SourceToImage.Height)
                g.Dispose()
                bmp.Dispose()

                sRutaFinal = ComprimirFoto2(sNombreArchivo)
                Return sRutaFinal

            Else

                Dim sNombreArchivo As String = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)
                sNombreArchivo = "tmp_" & sNombreArchivo
                If System.IO.Directory.Exists(Application.StartupPath & "\tmpDocs") = False Then _
                  System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmpDocs")

                sRutaFinal = Application.StartupPath & "\tmpDocs\" & sNombreArchivo

                ' Overwrite is True, so an earlier copy with the same name in tmpDocs is replaced.
                IO.File.Copy(FullFileName, sRutaFinal, True)

                Return sRutaFinal

            End If

        Catch ex As Exception
            MessageBox.Show("FormatPicture2 : " & ex.Message)

        End Try


    End Function

    Public Function ComprimirFoto(ByVal FileName As String) As String
        Try
            Dim bmp As Bitmap
            Dim g As Graphics

            Dim bmp2, bmp3 As Bitmap
            Dim g2 As Graphics


            ' Chooses which side is fitted: width to 328 by default, or height to 352 when the
            ' image is taller than wide. Images narrower than 328 are never fitted by width.
            Dim lh_Width As Boolean = True
            Dim lh_Height As Boolean = False
            If SourceToImage.Height > SourceToImage.Width Then
                lh_Width = False
                lh_Height = True
            End If

            If SourceToImage.Width < 328 Then
                lh_Width = False
                If SourceToImage.Height > 352 Then
                    lh_Height = True
                End If
            End If

            ' For 1000x500, f = 328/1000, giving 328x164. For 600x900, f = 352/900, giving
            ' 235x352. For 300x200, no flag is set, so the image stays 300x200. For a portrait
            ' 200x300, the height flag was already set, so f = 352/300 enlarges it to 235x352.
            Dim f As Single = 1.0F
            If SourceToImage.Width > 0 Then
                If lh_Width Then
                    f = 328 / SourceToImage.Width
                End If

            End If
            If SourceToImage.Height > 0 Then
                If lh_Height Then
                    f = 352 / SourceToImage.Height
                End If
            End If

            ' CInt rounds to the nearest integer, so each side can differ from the exact product
            ' by up to half a pixel.
            bmp = New Bitmap(CInt(SourceToImage.Width * f), CInt(SourceToImage.Height * f))
            g = Graphics.FromImage(bmp)

            g.DrawImage(SourceToImage, 0, 0, bmp.Width, bmp.Height)

            ' Written under the same file name inside tmp; the function returns this same path.
            SaveJPGComprimida(bmp, Application.StartupPath & "\tmp\" & FileName, 85)

            bmp2 = New Bitmap(RutaNativa(Application.StartupPath & "\tmp\" & FileName))
            bmp3 = New Bitmap(bmp2.Width, bmp2.Height)
            g2 = Graphics.FromImage(bmp3)
            g2.DrawImage(bmp2, 0, 0, bmp3.Width, bmp3.Height)
            g2.Dispose()
            bmp2.Dispose()
            g.Dispose()

            Return Application.StartupPath & "\tmp\" & FileName

        Catch ex As Exception
            MessageBox.Show("ComprimirImagen : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same sizing rules as ComprimirFoto. Only the folder differs, and the name already
    ''' carries the prefix added by FormatPicture2.
    ''' </summary>
    Public Function ComprimirFoto2(ByVal FileName As String) As String
        Try
            Dim bmp As Bitmap
            Dim g As Graphics

            Dim bmp2, bmp3 As Bitmap
            Dim g2 As Graphics


            Dim lh_Width As Boolean = True
            Dim lh_Height As Boolean = False
            If SourceToImage.Height > SourceToImage.Width Then
                lh_Width = False
                lh_Height = True
            End If

            If SourceToImage.Width < 328 Then
                lh_Width = False
                If SourceToImage.Height > 352 Then
                    lh_Height = True
                End If
            End If

            Dim f As Single = 1.0F
            If SourceToImage.Width > 0 Then
                If lh_Width Then
                    f = 328 / SourceToImage.Width
                End If

            End If
            If SourceToImage.Height > 0 Then
                If lh_Height Then
                    f = 352 / SourceToImage.Height
                End If
            End If

            bmp = New Bitmap(CInt(SourceToImage.Width * f), CInt(SourceToImage.Height * f))
            g = Graphics.FromImage(bmp)

            g.DrawImage(SourceToImage, 0, 0, bmp.Width, bmp.Height)

            SaveJPGComprimida(bmp, Application.StartupPath & "\tmpDocs\" & FileName, 85)

            bmp2 = New Bitmap(RutaNativa(Application.StartupPath & "\tmpDocs\" & FileName))
            bmp3 = New Bitmap(bmp2.Width, bmp2.Height)
            g2 = Graphics.FromImage(bmp3)
            g2.DrawImage(bmp2, 0, 0, bmp3.Width, bmp3.Height)
            g2.Dispose()
            bmp2.Dispose()
            g.Dispose()

            Dim pp As String = Application.StartupPath & "\tmpDocs\" & FileName
            Return pp
        Catch ex As Exception
            MessageBox.Show("ComprimirImagen2 : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Encodes the image as JPEG with a single Quality parameter, which both callers set to 85 on
    ''' the 0 to 100 scale. A failed save is reported, not rethrown, so the callers still return
    ''' their path.
    ''' </summary>
    Public Function SaveJPGComprimida(ByVal imagen As Image, ByVal archivo As String, ByVal compresion As Long)

        Dim matrix As New EncoderParameters(1)
        Dim ftype As ImageCodecInfo = GetInfoCodificador("image/jpeg")

        matrix.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, compresion)

        Try
            imagen.Save(RutaNativa(archivo), ftype, matrix)

        Catch ex As Exception
            MessageBox.Show("SaveJPGComprimida : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' La ruta con el separador del sistema: GDI+ abre y guarda los archivos por su cuenta, sin la traducción de "\" que hace
    ''' Mono (MONO_IOMAP) para System.IO.
    ''' </summary>
    Private Function RutaNativa(ByVal Ruta As String) As String
        Return Ruta.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Scans the installed GDI+ encoders and returns the first whose MimeType equals the argument
    ''' by exact, case-sensitive string comparison. Returns Nothing when none match.
    ''' </summary>
    Public Function GetInfoCodificador(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders() As ImageCodecInfo
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function


End Module
End Namespace
