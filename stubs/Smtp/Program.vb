' Serves one connection at a time and checks neither command order nor addresses: RCPT is taken
' without a prior MAIL FROM and any recipient is accepted, unlike a real SMTP server, which
' answers 503 to RCPT before MAIL.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

' Stand-in del servidor de correo: atiende SMTP sin cifrado ni autenticación (EHLO/HELO, MAIL FROM, RCPT TO, DATA,
' RSET, NOOP, QUIT) y escribe cada mensaje recibido, tal cual (encabezados, cuerpo y adjuntos MIME), en un archivo .eml
' de la carpeta indicada, como una carpeta de recogida (pickup). Antepone "X-Receiver:" por cada destinatario.
Public Module Program

    Private Carpeta As String
    Private Numero As Integer

    Public Sub Main(ByVal Args As String())
        Dim Puerto As Integer = If(Args.Length > 0, Integer.Parse(Args(0), CultureInfo.InvariantCulture), 2525)
        Carpeta = Path.GetFullPath(If(Args.Length > 1, Args(1), "correo"))
        Directory.CreateDirectory(Carpeta)
        Dim Servidor As New TcpListener(IPAddress.Loopback, Puerto)
        Servidor.Start()
        Console.WriteLine("SMTP stand-in en 127.0.0.1:{0}, mensajes a {1}", Puerto, Carpeta)
        Do
            Dim Cliente As TcpClient = Servidor.AcceptTcpClient()
            Try
                Atiende(Cliente)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            Finally
                Cliente.Close()
            End Try
        Loop
    End Sub

    Private Sub Atiende(ByVal Cliente As TcpClient)
        Dim Flujo As NetworkStream = Cliente.GetStream()
        Dim Lector As New StreamReader(Flujo, Encoding.ASCII)
        Dim Escritor As New StreamWriter(Flujo, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
        Dim Destinos As New List(Of String)
        Escritor.WriteLine("220 localhost SMTP stand-in")
        Do
            Dim Linea As String = Lector.ReadLine()
            If Linea Is Nothing Then Exit Do
            Dim Orden As String = Linea.ToUpperInvariant()
            If Orden.StartsWith("EHLO") Then
                Escritor.WriteLine("250-localhost")
                Escritor.WriteLine("250 8BITMIME")
            ElseIf Orden.StartsWith("HELO") Then
                Escritor.WriteLine("250 localhost")
            ElseIf Orden.StartsWith("MAIL FROM:") Then
                Destinos.Clear()
                Escritor.WriteLine("250 OK")
            ElseIf Orden.StartsWith("RCPT TO:") Then
                Destinos.Add(Linea.Substring(8).Trim().Trim("<"c, ">"c))
                Escritor.WriteLine("250 OK")
            ElseIf Orden = "DATA" Then
                If Destinos.Count = 0 Then
                    Escritor.WriteLine("503 RCPT first")
                    Continue Do
                End If
                Escritor.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                Dim Mensaje As New StringBuilder
                For Each d As String In Destinos
                    Mensaje.Append("X-Receiver: ").Append(d).Append(vbCrLf)
                Next
                Do
                    Dim Renglon As String = Lector.ReadLine()
                    If Renglon Is Nothing OrElse Renglon = "." Then Exit Do
                    If Renglon.StartsWith("..") Then Renglon = Renglon.Substring(1)
                    Mensaje.Append(Renglon).Append(vbCrLf)
                Loop
                Numero += 1
                Dim Archivo As String = Path.Combine(Carpeta, String.Format(CultureInfo.InvariantCulture, "{0:yyyyMMdd_HHmmss_fff}_{1}.eml", Date.Now, Numero))
                File.WriteAllText(Archivo, Mensaje.ToString(), Encoding.ASCII)
                Console.WriteLine("{0:HH:mm:ss} {1} -> {2}", Date.Now, String.Join(", ", Destinos), Archivo)
                Destinos.Clear()
                Escritor.WriteLine("250 OK queued")
            ElseIf Orden = "RSET" Then
                Destinos.Clear()
                Escritor.WriteLine("250 OK")
            ElseIf Orden = "NOOP" Then
                Escritor.WriteLine("250 OK")
            ElseIf Orden = "QUIT" Then
                Escritor.WriteLine("221 Bye")
                Exit Do
            Else
                Escritor.WriteLine("502 Command not implemented")
            End If
        Loop
    End Sub

End Module
