' Stand-in for the vendor's update servers and for the proxy in front of them, which can't be had here.
' It listens on 127.0.0.1 as an HTTP proxy. A CONNECT to one of the update hosts on port 443 gets 200,
' then TLS with the certificate that start-server.sh makes; inside the tunnel it answers the
' connection check, get_new_exe.php and the download of a build from the builds folder.
' With a user and password given, a CONNECT without them as Basic Proxy-Authorization gets 407.
' Usage: UpdateServer.exe PORT BUILDS PFX [USER PASS]
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module UpdateServer
    Private ReadOnly Hosts As String() = {"www.valvivo.vendor-b.example", "www.valvivo.vendor-a.example", "www.service-one.example", "www.service-two.example"}
    Private Const AppPath As String = "/valvivo10000/"
    Private Builds As String
    Private Certificate As X509Certificate2
    Private ProxyAuthorization As String = Nothing

    Sub Main(args As String())
        Builds = args(1)
        Certificate = New X509Certificate2(args(2), "")
        If args.Length > 4 Then
            ProxyAuthorization = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(args(3) & ":" & args(4)))
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ' The proxy side: CONNECT requests, until one is let through to the tunnel.
    Private Sub Serve(client As TcpClient)
        Using client
            Try
                Dim stream As Stream = client.GetStream()
                Do
                    Dim request As Request = ReadRequest(stream)
                    If request Is Nothing Then Return
                    Dim host As String = request.Target.Split(":"c)(0)
                    Console.WriteLine(host & " " & request.Method & " " & request.Target)
                    If request.Method <> "CONNECT" OrElse request.Target <> host & ":443" OrElse Array.IndexOf(Hosts, host) < 0 Then
                        Reply(stream, "502 Bad Gateway", New Byte() {})
                        Return
                    End If
                    If ProxyAuthorization IsNot Nothing AndAlso request.Header("Proxy-Authorization") <> ProxyAuthorization Then
                        Reply(stream, "407 Proxy Authentication Required", New Byte() {}, "Proxy-Authenticate: Basic realm=""update""")
                    Else
                        Reply(stream, "200 Connection established", Nothing)
                        Dim tls As New SslStream(stream)
                        tls.AuthenticateAsServer(Certificate, False, SslProtocols.Tls11 Or SslProtocols.Tls12, False)
                        Tunnel(tls, host)
                        Return
                    End If
                Loop
            Catch ex As Exception
                Console.WriteLine("connection ended: " & ex.Message)
            End Try
        End Using
    End Sub

    ' The update server side, inside the tunnel to host.
    Private Sub Tunnel(stream As Stream, host As String)
        Do
            Dim request As Request = ReadRequest(stream)
            If request Is Nothing Then Return
            If request.Method = "POST" AndAlso request.Target = AppPath & "get_new_exe.php" Then
                Dim parameter As JToken = JObject.Parse(request.FormField("JSON"))("Parameter")
                Dim version As String = parameter.Value(Of String)("version")
                Console.WriteLine(host & " POST " & request.Target & " version=" & version & " machine_kb=" & parameter.Value(Of String)("machine_kb"))
                Reply(stream, "200 OK", Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(NewExeAnswer(host, version))), "Content-Type: application/json")
            ElseIf request.Method = "HEAD" AndAlso request.Target = AppPath Then
                Console.WriteLine(host & " HEAD " & request.Target)
                Reply(stream, "200 OK", New Byte() {})
            Else
                Console.WriteLine(host & " " & request.Method & " " & request.Target)
                Dim build As String = Path.Combine(Builds, Uri.UnescapeDataString(request.Target.Substring(request.Target.LastIndexOf("/"c) + 1)))
                If request.Method = "GET" AndAlso request.Target.StartsWith(AppPath) AndAlso File.Exists(build) Then
                    Using bytes As FileStream = File.OpenRead(build)
                        Reply(stream, "200 OK", Nothing, "Content-Type: application/octet-stream" & vbCrLf & "Content-Length: " & bytes.Length)
                        bytes.CopyTo(stream)
                    End Using
                Else
                    Reply(stream, "404 Not Found", New Byte() {})
                End If
            End If
        Loop
    End Sub

    ' The reply that http_mod reads by position: ready flag, download URL, message.
    Private Function NewExeAnswer(host As String, version As String) As Object()
        Dim files As String() = Directory.GetFiles(Builds)
        If files.Any(Function(f) f.EndsWith(".part")) Then
            Return {"false", Nothing, ""}
        End If
        Dim build As String
        If version.StartsWith("v=") Then
            build = Path.Combine(Builds, version.Substring(2))
            If Not File.Exists(build) Then
                Return {"true", Nothing, "バージョン " & version.Substring(2) & " はありません。"}
            End If
        Else
            build = files.OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).FirstOrDefault()
            If build Is Nothing Then
                Return {"true", Nothing, ""}
            End If
        End If
        Return {"true", "https://" & host & AppPath & Uri.EscapeDataString(Path.GetFileName(build)), ""}
    End Function

    Private Sub Reply(stream As Stream, status As String, body As Byte(), Optional header As String = Nothing)
        Dim head As String = "HTTP/1.1 " & status & vbCrLf
        If header IsNot Nothing Then head &= header & vbCrLf
        If body IsNot Nothing Then head &= "Content-Length: " & body.Length & vbCrLf
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(head & vbCrLf)
        stream.Write(bytes, 0, bytes.Length)
        If body IsNot Nothing Then stream.Write(body, 0, body.Length)
        stream.Flush()
    End Sub

    Private Class Request
        Public Method As String
        Public Target As String
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Body As Byte()

        Public Function Header(name As String) As String
            Dim value As String = Nothing
            Headers.TryGetValue(name, value)
            Return value
        End Function

        ' A field of a multipart/form-data body.
        Public Function FormField(name As String) As String
            Dim boundary As String = "--" & Header("Content-Type").Split({"boundary="}, StringSplitOptions.None)(1)
            For Each part As String In Encoding.UTF8.GetString(Body).Split({boundary}, StringSplitOptions.None)
                Dim split As Integer = part.IndexOf(vbCrLf & vbCrLf)
                If split > 0 AndAlso part.Substring(0, split).Contains("name=""" & name & """") Then
                    Return part.Substring(split + 4).Trim()
                End If
            Next
            Return Nothing
        End Function
    End Class

    ' Reads one request, or Nothing when the connection is closed.
    Private Function ReadRequest(stream As Stream) As Request
        Dim line As String = ReadLine(stream)
        If String.IsNullOrEmpty(line) Then Return Nothing
        Dim parts As String() = line.Split(" "c)
        Dim request As New Request With {.Method = parts(0), .Target = parts(1)}
        line = ReadLine(stream)
        While Not String.IsNullOrEmpty(line)
            Dim colon As Integer = line.IndexOf(":"c)
            request.Headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            line = ReadLine(stream)
        End While
        If request.Header("Expect") = "100-continue" Then Reply(stream, "100 Continue", Nothing)
        request.Body = New Byte(CInt(If(request.Header("Content-Length"), "0")) - 1) {}
        Dim read As Integer = 0
        While read < request.Body.Length
            Dim count As Integer = stream.Read(request.Body, read, request.Body.Length - read)
            If count = 0 Then Return Nothing
            read += count
        End While
        Return request
    End Function

    Private Function ReadLine(stream As Stream) As String
        Dim bytes As New List(Of Byte)
        Dim b As Integer = stream.ReadByte()
        While b >= 0 AndAlso b <> 10
            bytes.Add(CByte(b))
            b = stream.ReadByte()
        End While
        If b < 0 AndAlso bytes.Count = 0 Then Return Nothing
        Return Encoding.UTF8.GetString(bytes.ToArray()).TrimEnd(ChrW(13))
    End Function
End Module
