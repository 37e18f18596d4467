' UpdateServer: a stand-in for the vendor's update server (http://upsrv.example/close/update.php),
' used by the ixtatec update centre's tests and tries. It is NOT the real server.
' Usage: UpdateServer <port> <folder>. Listens on 127.0.0.1:<port> and answers both proxy-form
' (absolute URI, as sent when http_proxy points here) and origin-form requests.
' The folder is read at each request: users.txt (login:password lines) and update_<major>.<minor>.exe packages.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Module Program
    Const SiteAddress As String = "http://upsrv.example/close/update.php"
    Private ReadOnly PackageName As New Regex("^update_(\d+)\.(\d+)\.exe$", RegexOptions.IgnoreCase)
    Private ReadOnly Sessions As New ConcurrentDictionary(Of String, String)()
    Private Folder As String

    Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length <> 2 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: UpdateServer <port> <folder>")
            Return 2
        End If
        Folder = Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"listening on 127.0.0.1:{port}")
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Private Sub Serve(client As TcpClient)
        Try
            Using client
                client.ReceiveTimeout = 30000
                Dim ns = client.GetStream()
                Dim input As New BufferedStream(ns)
                Dim requestLine = ReadLine(input)
                If String.IsNullOrEmpty(requestLine) Then Return
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Do
                    Dim line = ReadLine(input)
                    If String.IsNullOrEmpty(line) Then Exit Do
                    Dim colon = line.IndexOf(":"c)
                    If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Loop
                Dim parts = requestLine.Split(" "c)
                If parts.Length < 2 Then Reply(ns, 400, "text/plain", Text("Bad request")) : Return
                If headers.ContainsKey("Expect") AndAlso headers("Expect").Equals("100-continue", StringComparison.OrdinalIgnoreCase) Then
                    Dim cont = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                    ns.Write(cont, 0, cont.Length)
                End If
                Dim length As Integer = 0
                If headers.ContainsKey("Content-Length") Then Integer.TryParse(headers("Content-Length"), length)
                length = Math.Max(length, 0)
                Dim body(length - 1) As Byte, got = 0
                While got < length
                    Dim n = input.Read(body, got, length - got)
                    If n <= 0 Then Exit While
                    got += n
                End While
                Dim status As Integer, contentType As String = "text/plain", payload As Byte() = Nothing
                Handle(parts(0).ToUpperInvariant(), parts(1), Encoding.UTF8.GetString(body, 0, got), status, contentType, payload)
                Console.WriteLine($"{parts(0)} {parts(1)} -> {status}")
                Reply(ns, status, contentType, payload)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("connection error: " & ex.Message)
        End Try
    End Sub

    Private Sub Handle(method As String, target As String, body As String,
                       ByRef status As Integer, ByRef contentType As String, ByRef payload As Byte())
        ' Proxy form: drop "http://host" and keep the path and query.
        Dim schemeEnd = target.IndexOf("://", StringComparison.Ordinal)
        If schemeEnd >= 0 Then
            Dim slash = target.IndexOf("/"c, schemeEnd + 3)
            target = If(slash < 0, "/", target.Substring(slash))
        End If
        Dim q = target.IndexOf("?"c)
        Dim pathPart = If(q < 0, target, target.Substring(0, q))
        Dim query = ParseForm(If(q < 0, "", target.Substring(q + 1)))
        status = 200
        contentType = "text/plain"
        If pathPart <> "/close/update.php" Then
            status = 404 : payload = Text("Not found") : Return
        End If

        If method = "POST" Then
            Dim form = ParseForm(body)
            Dim login = Value(form, "login"), password = Value(form, "password")
            If login IsNot Nothing AndAlso password IsNot Nothing AndAlso UserOk(login, password) Then
                Dim token = Convert.ToHexString(RandomNumberGenerator.GetBytes(16)).ToLowerInvariant()
                Sessions(token) = login
                payload = Text($"{SiteAddress}?session={token}")
            Else
                payload = Text("Access denied")
            End If
            Return
        End If
        If method <> "GET" Then
            status = 400 : payload = Text("Bad request") : Return
        End If

        Dim session = Value(query, "session"), user As String = Nothing
        If session Is Nothing OrElse Not Sessions.TryGetValue(session, user) Then
            status = 403 : payload = Text("Session expired") : Return
        End If

        Dim bin = Value(query, "bin"), version = Value(query, "version")
        If bin IsNot Nothing Then
            Dim file = Path.Combine(Folder, bin)
            If bin.Contains("/") OrElse bin.Contains("\") OrElse bin.Contains("..") OrElse
               Not PackageName.IsMatch(bin) OrElse Not System.IO.File.Exists(file) Then
                status = 404 : payload = Text("No such package") : Return
            End If
            contentType = "application/octet-stream"
            payload = System.IO.File.ReadAllBytes(file)
        ElseIf version IsNot Nothing Then
            Dim m = Regex.Match(version, "^(\d+)\.(\d+)$")
            If Not m.Success Then
                status = 400 : payload = Text("Bad version") : Return
            End If
            Dim major = Long.Parse(m.Groups(1).Value), minor = Long.Parse(m.Groups(2).Value)
            Dim lines = Packages().
                Where(Function(p) p.Major > major OrElse (p.Major = major AndAlso p.Minor > minor)).
                Select(Function(p) $"{p.Version};?bin={p.Name}&session={session}")
            payload = Text(String.Join(vbCrLf, lines))
        Else
            contentType = "text/html; charset=utf-8"
            Dim html As New StringBuilder()
            html.Append("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>Personal cabinet</title></head><body>")
            html.Append($"<h1>Personal cabinet</h1><p>Signed in as <b>{WebUtility.HtmlEncode(user)}</b></p><h2>Packages</h2><ul>")
            For Each p In Packages()
                Dim link = WebUtility.HtmlEncode($"update.php?bin={Uri.EscapeDataString(p.Name)}&session={session}")
                html.Append($"<li>Version {WebUtility.HtmlEncode(p.Version)}: <a href=""{link}"">{WebUtility.HtmlEncode(p.Name)}</a></li>")
            Next
            html.Append("</ul></body></html>")
            payload = Text(html.ToString())
        End If
    End Sub

    ' Packages in the folder, oldest first.
    Private Function Packages() As List(Of (Major As Long, Minor As Long, Version As String, Name As String))
        If Not Directory.Exists(Folder) Then Return New List(Of (Major As Long, Minor As Long, Version As String, Name As String))
        Return (From f In Directory.GetFiles(Folder) Let m = PackageName.Match(Path.GetFileName(f)) Where m.Success
                Let major = Long.Parse(m.Groups(1).Value), minor = Long.Parse(m.Groups(2).Value)
                Order By major, minor
                Select (major, minor, $"{m.Groups(1).Value}.{m.Groups(2).Value}", Path.GetFileName(f))).ToList()
    End Function

    Private Function UserOk(login As String, password As String) As Boolean
        Dim file = Path.Combine(Folder, "users.txt")
        If Not System.IO.File.Exists(file) Then Return False
        For Each raw In System.IO.File.ReadAllLines(file)
            Dim line = raw.Trim()
            If line = "" OrElse line.StartsWith("#") Then Continue For
            Dim colon = line.IndexOf(":"c)
            If colon > 0 AndAlso line.Substring(0, colon) = login AndAlso line.Substring(colon + 1) = password Then Return True
        Next
        Return False
    End Function

    Private Function ParseForm(s As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each pair In s.Split("&"c)
            If pair = "" Then Continue For
            Dim eq = pair.IndexOf("="c)
            Dim k = If(eq < 0, pair, pair.Substring(0, eq)), v = If(eq < 0, "", pair.Substring(eq + 1))
            d(Decode(k)) = Decode(v)
        Next
        Return d
    End Function

    Private Function Decode(s As String) As String
        Return Uri.UnescapeDataString(s.Replace("+", " "))
    End Function

    Private Function Value(d As Dictionary(Of String, String), key As String) As String
        Dim v As String = Nothing
        Return If(d.TryGetValue(key, v), v, Nothing)
    End Function

    Private Function Text(s As String) As Byte()
        Return Encoding.UTF8.GetBytes(s)
    End Function

    Private Function ReadLine(s As Stream) As String
        Dim bytes As New List(Of Byte)()
        Do
            Dim b = s.ReadByte()
            If b < 0 AndAlso bytes.Count = 0 Then Return Nothing
            If b < 0 OrElse b = 10 Then Exit Do
            If b <> 13 Then bytes.Add(CByte(b))
            If bytes.Count > 65536 Then Throw New IOException("header line too long")
        Loop
        Return Encoding.ASCII.GetString(bytes.ToArray())
    End Function

    Private Sub Reply(ns As Stream, status As Integer, contentType As String, payload As Byte())
        Dim reason = If(status = 200, "OK", If(status = 403, "Forbidden", If(status = 404, "Not Found", "Bad Request")))
        Dim head = $"HTTP/1.1 {status} {reason}{vbCrLf}Content-Type: {contentType}{vbCrLf}" &
                   $"Content-Length: {payload.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}"
        Dim headBytes = Encoding.ASCII.GetBytes(head)
        ns.Write(headBytes, 0, headBytes.Length)
        ns.Write(payload, 0, payload.Length)
        ns.Flush()
    End Sub
End Module
