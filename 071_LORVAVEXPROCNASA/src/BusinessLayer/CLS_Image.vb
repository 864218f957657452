Imports System.Drawing.Imaging
Imports System.IO

Namespace BusinessLayer
    Public Class CLS_Image
        ''' <summary>Los bytes de la imagen en el formato pedido (íconos de menú, fondos, logotipos).</summary>
        Public Shared Function ConvertImageToByteArray(ByVal imagen As Image, ByVal formato As ImageFormat) As Byte()
            If imagen Is Nothing Then Return Nothing
            Using ms As New MemoryStream
                imagen.Save(ms, formato)
                Return ms.ToArray
            End Using
        End Function
    End Class
End Namespace
