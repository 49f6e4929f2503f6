' Stand-in for the certificate download server (it can't be had here); not part of IFNSinstall.
' Usage: CertServer PORT FOLDER. Listens on 127.0.0.1:PORT only. IFNSinstall reaches it as its proxy
' (http_proxy=http://127.0.0.1:PORT) and asks it to CONNECT to the https server; it answers in that tunnel over TLS
' with FOLDER/server.pfx, and a GET for ...DownloadCertificate.ashx?type=inspection&code=NNNN with the bytes of
' FOLDER/NNNN.cer, 404 when there is none. A request outside a tunnel (plain http) gets 404.
Module Program

    Sub Main(ByVal args As String())
        Dim serverCertificate As New X509Certificate2(Path.Combine(args(1), "server.pfx"))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Dim stream As Stream = client.GetStream()
                    Dim body As Byte() = Nothing
                    If ReadRequest(stream).StartsWith("CONNECT ") Then
                        Send(stream, Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf))
                        Dim tls As New Security.SslStream(stream)
                        tls.AuthenticateAsServer(serverCertificate)
                        stream = tls
                        body = Answer(ReadRequest(stream), args(1))
                    End If
                    Send(stream, Text.Encoding.ASCII.GetBytes(If(body Is Nothing, "HTTP/1.1 404 Not Found", "HTTP/1.1 200 OK") & vbCrLf &
                        "Content-Type: application/x-x509-ca-cert" & vbCrLf &
                        "Content-Length: " & If(body Is Nothing, 0, body.Length) & vbCrLf &
                        "Connection: close" & vbCrLf & vbCrLf))
                    If body IsNot Nothing Then Send(stream, body)
                Catch ex As Exception
                End Try
            End Using
        Loop
    End Sub

    ' The request line of the request that comes next on stream; its header lines are read past.
    Function ReadRequest(ByVal stream As Stream) As String
        Dim reader As New StreamReader(stream)
        Dim requestLine As String = reader.ReadLine()
        Do While reader.ReadLine() <> ""
        Loop
        Return If(requestLine, "")
    End Function

    Sub Send(ByVal stream As Stream, ByVal bytes As Byte())
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ' The certificate asked for in "GET URL HTTP/1.1", or Nothing when the URL or the code is not known.
    Function Answer(ByVal requestLine As String, ByVal folder As String) As Byte()
        Dim parts As String() = requestLine.Split(" "c)
        If parts.Length < 2 OrElse parts(0) <> "GET" OrElse Not parts(1).Contains("DownloadCertificate.ashx?") Then Return Nothing
        Dim query As String = parts(1).Substring(parts(1).IndexOf("?"c) + 1)
        Dim code As String = ""
        Dim isInspection As Boolean = False
        For Each pair As String In query.Split("&"c)
            If pair = "type=inspection" Then isInspection = True
            If pair.StartsWith("code=") Then code = Uri.UnescapeDataString(pair.Substring(5))
        Next
        If Not isInspection Then Return Nothing
        Dim file As String = Path.Combine(folder, code & ".cer")
        If Not IO.File.Exists(file) Then Return Nothing
        Return IO.File.ReadAllBytes(file)
    End Function

End Module
