' Shows one message at a time in a yellow rich-text panel: a custom text, birthday, anniversary,
' expiry or warning message loaded from an RTF resource embedded in the assembly, or a holiday
' picture laid over the panel. Each text method hides the picture, opens the resource stream,
' loads it into rtxtMensaje, then fills bracketed placeholders by editing the RTF source string.
' The controls are the only shared state, so whichever method ran last decides what is shown.
' Errors are reported in a message box rather than passed to the caller. Option Compare Text makes
' the = comparison in MensajeWarrning case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Drawing.Color

Namespace ZALBENO.RELOJ
Public Class CTRL_MENSAJES

    Private Sub CTRL_MENSJAES_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub rtxtMensaje_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtxtMensaje.GotFocus
        ' Moves focus to the button docked behind the text box, so the read-only text never shows
        ' a caret or a selection.
        btnFake.Focus()
    End Sub

    Private Sub CTRL_MENSJAES_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub CTRL_MENSJAES_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

    ''' <summary>
    ''' Trim removes surrounding spaces, and a Nothing argument fails inside the Try and is only
    ''' shown in a message box.
    ''' </summary>
    Public Sub MensajePersonal(ByVal Mensaje As String)
        Dim assembly As Reflection.Assembly = Me.GetType().Assembly
        Try
            PicDiaFestivo.Visible = False
            ' Manifest resource names are case-sensitive and must match the embedded file's full
            ' name exactly, or the stream comes back as Nothing.
            Dim resourceName As String = "LORVAVEX.ZALBENO.RELOJ.Mensaje.rtf"
            Dim stream As Stream = assembly.GetManifestResourceStream(resourceName)
            ' A wrong resource name returns Nothing rather than throwing, so it is turned into an
            ' error here.
            If stream Is Nothing Then
                Throw New ArgumentException("Recurso RTF '" & resourceName & "' no existe.")
            End If
            rtxtMensaje.LoadFile(stream, RichTextBoxStreamType.RichText)
            rtxtMensaje.BackColor = Yellow
            stream.Close()
            'reemplazo del valor
            rtxtMensaje.Rtf = rtxtMensaje.Rtf.Replace("[mensaje]", Mensaje.Trim().Replace("\", "\\").Replace("{", "\{").Replace("}", "\}"))

        Catch ex As Exception
            ' Errors are shown on screen and never reach the caller.
            MessageBox.Show("MensajePersonal : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the birthday text unchanged; it has no placeholders.
    ''' </summary>
    Public Sub MensajeCumpleanios()
        Dim assembly As Reflection.Assembly = Me.GetType().Assembly
        Try
            PicDiaFestivo.Visible = False
            Dim resourceName As String = "LORVAVEX.ZALBENO.RELOJ.Cumpleanios.rtf"
            Dim stream As Stream = assembly.GetManifestResourceStream(resourceName)
            If stream Is Nothing Then
                Throw New ArgumentException("Recurso RTF '" & resourceName & "' no existe.")
            End If
            rtxtMensaje.LoadFile(stream, RichTextBoxStreamType.RichText)
            rtxtMensaje.BackColor = Yellow
            stream.Close()

        Catch ex As Exception
            MessageBox.Show("MensajeCumpleanios : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' With Anios = 5, each "[anios]" in the RTF becomes "5". Digits need no RTF escaping.
    ''' </summary>
    Public Sub MensajeAniversario(ByVal Anios As Integer)
        Dim assembly As Reflection.Assembly = Me.GetType().Assembly
        Try
            PicDiaFestivo.Visible = False
            Dim resourceName As String = "LORVAVEX.ZALBENO.RELOJ.Aniversario.rtf"
            Dim stream As Stream = assembly.GetManifestResourceStream(resourceName)
            If stream Is Nothing Then
                Throw New ArgumentException("Recurso RTF '" & resourceName & "' no existe.")
            End If
            rtxtMensaje.LoadFile(stream, RichTextBoxStreamType.RichText)
            rtxtMensaje.BackColor = Yellow
            stream.Close()
            'reemplazo del valor de Años
            rtxtMensaje.Rtf = rtxtMensaje.Rtf.Replace("[anios]", Anios.ToString)
        Catch ex As Exception
            MessageBox.Show("MensajeAniversario : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the birthday message, with no substitution.
    ''' </summary>
    Public Sub MensajeVencimiento()
        Dim assembly As Reflection.Assembly = Me.GetType().Assembly
        Try
            PicDiaFestivo.Visible = False
            Dim resourceName As String = "LORVAVEX.ZALBENO.RELOJ.Vencimiento.rtf"
            Dim stream As Stream = assembly.GetManifestResourceStream(resourceName)
            If stream Is Nothing Then
                Throw New ArgumentException("Recurso RTF '" & resourceName & "' no existe.")
            End If
            rtxtMensaje.LoadFile(stream, RichTextBoxStreamType.RichText)
            rtxtMensaje.BackColor = Yellow
            stream.Close()
        Catch ex As Exception
            MessageBox.Show("MensajeVencimiento : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads no RTF, so whatever text the previous message left stays behind the picture. The image
    ''' is assigned directly and not disposed here.
    ''' </summary>
    Public Sub MensajeDiaFestivo(ByVal ImagenFestivo As Image)
        Try
            PicDiaFestivo.Visible = True
            PicDiaFestivo.SizeMode = PictureBoxSizeMode.StretchImage
            PicDiaFestivo.Image = ImagenFestivo
            ' The picture is 375x360 inside the 463x396 control, so the yellow text box shows as a
            ' border around it.
            PicDiaFestivo.BringToFront()
            ' The other message methods hide the picture again, so switching back from a holiday
            ' needs no extra call.
            rtxtMensaje.BackColor = Yellow

        Catch ex As Exception
            MessageBox.Show("MensajeDiaFestivo : " & ex.Message)
        End Try
    End Sub

    Public Sub MensajeWarrning(ByVal Evento As String)
        Dim assembly As Reflection.Assembly = Me.GetType().Assembly
        Try
            PicDiaFestivo.Visible = False
            ' This resource is looked up without the ZALBENO.RELOJ part, so the embedded file must
            ' have exactly this name.
            Dim resourceName As String = "LORVAVEX.Warning.rtf"
            Dim stream As Stream = assembly.GetManifestResourceStream(resourceName)
            If stream Is Nothing Then
                Throw New ArgumentException("Recurso RTF '" & resourceName & "' no existe.")
            End If
            rtxtMensaje.LoadFile(stream, RichTextBoxStreamType.RichText)
            ' No background is set here, so it keeps whatever the previous message left.
            stream.Close()
            'reemplazo del valor
            If Evento.ToUpper = "ENTRADA" Then
                rtxtMensaje.Rtf = rtxtMensaje.Rtf.Replace("[EVENTO1]", Evento.ToUpper)
                ' Each branch clears the unused placeholder so its literal tag never shows.
                rtxtMensaje.Rtf = rtxtMensaje.Rtf.Replace("[EVENTO2]", "")
            Else
                rtxtMensaje.Rtf = rtxtMensaje.Rtf.Replace("[EVENTO2]", Evento.ToUpper)
                rtxtMensaje.Rtf = rtxtMensaje.Rtf.Replace("[EVENTO1]", "")
            End If
        Catch ex As Exception
            MessageBox.Show("MensajeWarrning : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
