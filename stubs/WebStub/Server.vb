' Stand-in for the web sites and services the program contacts; not the real sites.
' A small HTTP/1.1 proxy-style server: the program reaches it through http_proxy, so every request
' line carries an absolute URL, and the answer is chosen by that URL's host and path.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>One parsed request.</summary>
Public Class Req
    Public Method, Target, Host, PathQ As String
    Public Port As Integer = 80
    Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Body As Byte() = {}

    ''' <summary>The path without the query, still percent-encoded.</summary>
    Public ReadOnly Property Path As String
        Get
            Dim i = PathQ.IndexOf("?"c)
            Return If(i < 0, PathQ, PathQ.Substring(0, i))
        End Get
    End Property

    Public ReadOnly Property Query As Dictionary(Of String, String)
        Get
            Dim i = PathQ.IndexOf("?"c)
            Return Server.ParseForm(If(i < 0, "", PathQ.Substring(i + 1)))
        End Get
    End Property

    ''' <summary>A query parameter, decoded, or "" when absent.</summary>
    Public Function Q(name As String) As String
        Dim v As String = Nothing
        Return If(Query.TryGetValue(name, v), v, "")
    End Function

    Public Function H(name As String) As String
        Dim v As String = Nothing
        Return If(Headers.TryGetValue(name, v), v, Nothing)
    End Function

    Public ReadOnly Property BodyText As String
        Get
            Return Encoding.UTF8.GetString(Body)
        End Get
    End Property

    Public ReadOnly Property Url As String
        Get
            Return "http://" & Host & If(Port = 80, "", ":" & Port) & PathQ
        End Get
    End Property
End Class

''' <summary>One answer. Media answers set Ranged so that Range requests get 206.</summary>
Public Class Resp
    Public Status As Integer = 200
    Public ContentType As String = "text/html; charset=utf-8"
    Public Headers As New List(Of String)
    Public Body As Byte() = {}
    Public Ranged As Boolean

    Public Shared Function Html(s As String, Optional enc As Encoding = Nothing) As Resp
        enc = If(enc, Encoding.UTF8)
        Return New Resp With {.Body = enc.GetBytes(s), .ContentType = "text/html; charset=" & enc.WebName}
    End Function

    Public Shared Function Text(status As Integer, s As String, Optional type As String = "text/plain; charset=utf-8") As Resp
        Return New Resp With {.Status = status, .Body = Encoding.UTF8.GetBytes(s), .ContentType = type}
    End Function

    Public Shared Function Bytes(b As Byte(), type As String, Optional ranged As Boolean = True) As Resp
        Return New Resp With {.Body = b, .ContentType = type, .Ranged = ranged}
    End Function

    Public Shared Function Redirect(url As String) As Resp
        Dim r = Html("<html><body>Moved to <a href=""" & url & """>" & url & "</a></body></html>")
        r.Status = 302
        r.Headers.Add("Location: " & url)
        Return r
    End Function

    Public Shared Function NotFound(what As String) As Resp
        Return Text(404, "WebStub: not found: " & what)
    End Function
End Class

Public Module Server
    Public Port As Integer = 18080
    Public LatestVersion As String = "1.0.0.0"
    Public BaseDir, LogDir As String
    Private ReadOnly logLock As New Object

    Public Sub Main(args As String())
        For i = 0 To args.Length - 1
            If args(i) = "--latest-version" AndAlso i + 1 < args.Length Then
                LatestVersion = args(i + 1) : i += 1
            ElseIf IsNumeric(args(i)) Then
                Port = CInt(args(i))
            End If
        Next
        BaseDir = AppDomain.CurrentDomain.BaseDirectory
        LogDir = Environment.GetEnvironmentVariable("GARBEFEN_STUB_LOG")
        If String.IsNullOrEmpty(LogDir) Then LogDir = Path.Combine(ProjectDir(), "log")
        Directory.CreateDirectory(LogDir)
        Catalogue.Load(Path.Combine(BaseDir, "catalogue.xml"))
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Console.WriteLine("WebStub listening on 127.0.0.1:{0} (latest version {1}, log {2})", Port, LatestVersion, LogDir)
        Do
            Dim c = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(c)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>stubs/WebStub: the nearest folder above the exe that holds WebStub.vbproj.</summary>
    Private Function ProjectDir() As String
        Dim d = New DirectoryInfo(BaseDir)
        While d IsNot Nothing
            If File.Exists(Path.Combine(d.FullName, "WebStub.vbproj")) Then Return d.FullName
            d = d.Parent
        End While
        Return BaseDir
    End Function

    Public Sub Log(file As String, line As String)
        SyncLock logLock
            IO.File.AppendAllText(Path.Combine(LogDir, file), Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & line & vbLf)
        End SyncLock
    End Sub

    ''' <summary>Writes a body (report, upload) to its own file in the log folder; returns the name.</summary>
    Public Function LogFile(prefix As String, ext As String, content As String) As String
        Dim name = prefix & "-" & Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Guid.NewGuid().ToString("N").Substring(0, 6) & ext
        File.WriteAllText(Path.Combine(LogDir, name), content)
        Return name
    End Function

    Private Sub Serve(c As TcpClient)
        Try
            Using c
                Dim ns = c.GetStream()
                ns.ReadTimeout = 120000
                Dim rd As New BufferedStream(ns)
                Do
                    Dim r = ReadRequest(rd, ns)
                    If r Is Nothing Then Exit Do
                    If IsLoopback(r.Host) AndAlso r.Port <> Port Then
                        Log("requests.log", r.Method & " " & r.Url & " -> relayed")
                        Relay(r, ns)
                        Exit Do
                    End If
                    Dim resp As Resp
                    Try
                        resp = Route(r)
                    Catch ex As Exception
                        resp = Resp.Text(500, "WebStub error: " & ex.Message)
                    End Try
                    Dim conn = If(r.H("Proxy-Connection"), If(r.H("Connection"), ""))
                    Dim keep = Not conn.Equals("close", StringComparison.OrdinalIgnoreCase)
                    Dim range = r.H("Range")
                    Log("requests.log", r.Method & " " & r.Url & If(range Is Nothing, "", " [" & range & "]") & " -> " & resp.Status)
                    Send(ns, r, resp, keep)
                    If Not keep Then Exit Do
                Loop
            End Using
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Function ReadLine(s As Stream) As String
        Dim ms As New MemoryStream
        Do
            Dim b = s.ReadByte()
            If b < 0 Then
                If ms.Length = 0 Then Return Nothing
                Exit Do
            End If
            If b = 10 Then Exit Do
            If b <> 13 Then ms.WriteByte(CByte(b))
        Loop
        Return Encoding.UTF8.GetString(ms.ToArray())
    End Function

    Private Function ReadBytes(s As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim k = s.Read(b, got, n - got)
            If k <= 0 Then Throw New IOException("body cut short")
            got += k
        End While
        Return b
    End Function

    Private Function ReadRequest(rd As Stream, ns As Stream) As Req
        Dim line = ReadLine(rd)
        While line IsNot Nothing AndAlso line = ""
            line = ReadLine(rd)
        End While
        If line Is Nothing Then Return Nothing
        Dim parts = line.Split(" "c)
        If parts.Length < 2 Then Return Nothing
        Dim r As New Req With {.Method = parts(0).ToUpperInvariant(), .Target = parts(1)}
        Do
            Dim h = ReadLine(rd)
            If String.IsNullOrEmpty(h) Then Exit Do
            Dim i = h.IndexOf(":"c)
            If i > 0 Then r.Headers(h.Substring(0, i).Trim()) = h.Substring(i + 1).Trim()
        Loop
        Dim hostPort As String
        If r.Target.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then
            Dim rest = r.Target.Substring(7)
            Dim j = rest.IndexOfAny({"/"c, "?"c})
            hostPort = If(j < 0, rest, rest.Substring(0, j))
            r.PathQ = If(j < 0, "/", rest.Substring(j))
            If r.PathQ.StartsWith("?") Then r.PathQ = "/" & r.PathQ
        Else
            hostPort = If(r.H("Host"), "127.0.0.1:" & Port)
            r.PathQ = r.Target
            If r.Method = "CONNECT" Then hostPort = r.Target : r.PathQ = "/"
        End If
        Dim k = hostPort.LastIndexOf(":"c)
        If k > 0 AndAlso hostPort.IndexOf("]"c) < k Then
            r.Port = CInt(hostPort.Substring(k + 1))
            hostPort = hostPort.Substring(0, k)
        End If
        r.Host = hostPort.ToLowerInvariant()
        If If(r.H("Expect"), "").ToLowerInvariant().Contains("100-continue") Then
            Dim cont = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            ns.Write(cont, 0, cont.Length)
        End If
        If r.H("Content-Length") IsNot Nothing Then
            r.Body = ReadBytes(rd, CInt(r.H("Content-Length")))
        ElseIf If(r.H("Transfer-Encoding"), "").ToLowerInvariant().Contains("chunked") Then
            Dim ms As New MemoryStream
            Do
                Dim size = Convert.ToInt32(ReadLine(rd).Split(";"c)(0).Trim(), 16)
                If size = 0 Then Exit Do
                Dim chunk = ReadBytes(rd, size)
                ms.Write(chunk, 0, size)
                ReadLine(rd)
            Loop
            Do While ReadLine(rd) <> "" : Loop
            r.Body = ms.ToArray()
            r.Headers.Remove("Transfer-Encoding")
            r.Headers("Content-Length") = r.Body.Length.ToString()
        End If
        Return r
    End Function

    Private Function IsLoopback(host As String) As Boolean
        Return host = "localhost" OrElse host = "[::1]" OrElse host.StartsWith("127.")
    End Function

    ''' <summary>Passes a request for a loopback address on to that address and copies its answer back.</summary>
    Private Sub Relay(r As Req, client As Stream)
        Dim up As New TcpClient()
        Try
            up.Connect(If(r.Host = "localhost", "127.0.0.1", r.Host.Trim("["c, "]"c)), r.Port)
        Catch ex As SocketException
            Send(client, r, Resp.Text(502, "WebStub: cannot reach " & r.Host & ":" & r.Port & ": " & ex.Message), False)
            Return
        End Try
        Using up
            Dim us = up.GetStream()
            Dim sb As New StringBuilder(r.Method & " " & r.PathQ & " HTTP/1.1" & vbCrLf)
            For Each h In r.Headers
                Select Case h.Key.ToLowerInvariant()
                    Case "proxy-connection", "connection", "keep-alive", "proxy-authorization"
                    Case Else : sb.Append(h.Key & ": " & h.Value & vbCrLf)
                End Select
            Next
            sb.Append("Connection: close" & vbCrLf & vbCrLf)
            Dim head = Encoding.UTF8.GetBytes(sb.ToString())
            us.Write(head, 0, head.Length)
            us.Write(r.Body, 0, r.Body.Length)
            us.CopyTo(client)
        End Using
    End Sub

    ''' <summary>Writes the answer, honouring HEAD and Range (bytes=N- or bytes=N-M); returns the status sent.</summary>
    Private Function Send(ns As Stream, r As Req, resp As Resp, keep As Boolean) As Integer
        Dim body = resp.Body, status = resp.Status, total = body.Length
        Dim extra As New List(Of String)(resp.Headers)
        Dim from = 0, count = total
        If resp.Ranged AndAlso status = 200 Then
            extra.Add("Accept-Ranges: bytes")
            Dim range = r.H("Range")
            If range IsNot Nothing AndAlso range.StartsWith("bytes=") AndAlso Not range.Contains(",") Then
                Dim se = range.Substring(6).Split("-"c)
                Dim last = total - 1
                If se(0) = "" Then
                    from = Math.Max(0, total - CInt(se(1)))
                Else
                    from = CInt(Math.Min(CLng(se(0)), Integer.MaxValue))
                    If se(1) <> "" Then last = CInt(Math.Min(CLng(se(1)), total - 1))
                End If
                If from >= total OrElse last < from Then
                    status = 416 : count = 0 : extra.Add("Content-Range: bytes */" & total)
                Else
                    status = 206 : count = last - from + 1
                    extra.Add("Content-Range: bytes " & from & "-" & last & "/" & total)
                End If
            End If
        End If
        Dim sb As New StringBuilder()
        sb.Append("HTTP/1.1 " & status & " " & Reason(status) & vbCrLf)
        sb.Append("Date: " & Date.UtcNow.ToString("R") & vbCrLf)
        sb.Append("Server: WebStub (stand-in)" & vbCrLf)
        sb.Append("Content-Type: " & resp.ContentType & vbCrLf)
        sb.Append("Content-Length: " & count & vbCrLf)
        For Each h In extra
            sb.Append(h & vbCrLf)
        Next
        sb.Append(If(keep, "Connection: keep-alive", "Connection: close") & vbCrLf & vbCrLf)
        Dim head = Encoding.UTF8.GetBytes(sb.ToString())
        ns.Write(head, 0, head.Length)
        If r.Method <> "HEAD" AndAlso count > 0 Then ns.Write(body, from, count)
        ns.Flush()
        Return status
    End Function

    Private Function Reason(s As Integer) As String
        Select Case s
            Case 200 : Return "OK"
            Case 206 : Return "Partial Content"
            Case 302 : Return "Found"
            Case 400 : Return "Bad Request"
            Case 403 : Return "Forbidden"
            Case 404 : Return "Not Found"
            Case 405 : Return "Method Not Allowed"
            Case 416 : Return "Requested Range Not Satisfiable"
            Case 500 : Return "Internal Server Error"
            Case 501 : Return "Not Implemented"
            Case 503 : Return "Service Unavailable"
            Case Else : Return "Bad Gateway"
        End Select
    End Function

    ''' <summary>Parses "a=1&b=2" (query or form body), decoding %XX as UTF-8 and + as space.</summary>
    Public Function ParseForm(s As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair In s.Split("&"c)
            If pair = "" Then Continue For
            Dim i = pair.IndexOf("="c)
            Dim k = Unesc(If(i < 0, pair, pair.Substring(0, i)))
            If Not d.ContainsKey(k) Then d(k) = If(i < 0, "", Unesc(pair.Substring(i + 1)))
        Next
        Return d
    End Function

    Public Function Unesc(s As String) As String
        Return Uri.UnescapeDataString(s.Replace("+", " "))
    End Function

    ''' <summary>Picks the stand-in for the request's host.</summary>
    Private Function Route(r As Req) As Resp
        If r.Method = "CONNECT" Then Return Resp.Text(501, "WebStub: CONNECT (https) is not supported")
        Dim h = r.Host
        If h.StartsWith("www.") AndAlso h <> "www.null3d.com" Then h = h.Substring(4)
        Select Case h
            Case "127.0.0.1", "localhost" : Return Resp.Text(200, "WebStub stand-in server is running; use it as http_proxy.")
            Case "beemp3.com" : Return Sites.BeeMp3(r)
            Case "en.dilandau.eu" : Return Sites.DilanDau(r)
            Case "search.4shared.com", "4shared.com" : Return Sites.FourShared(r)
            Case "goear.com" : Return Sites.GoEar(r)
            Case "prostopleer.com" : Return Sites.ProstoPleer(r)
            Case "123.30.6.9" : Return If(r.Port = 3761, Sites.SocBay(r), Resp.Text(502, "WebStub: nothing on that port"))
            Case "cgi.music.soso.com" : Return Sites.Soso(r)
            Case "tagoo.ru" : Return Sites.Tagoo(r)
            Case "topinweb.com" : Return Sites.TopinWeb(r)
            Case "youtube.com" : Return Sites.YouTube(r)
            Case "free-albums.net" : Return Sites.FreeAlbums(r)
            Case "last.fm", "userserve-ak.last.fm" : Return Sites.LastFm(r)
            Case "social.zune.net", "image.catalog.zune.net" : Return Sites.Zune(r)
            Case "google.com", "bing.com" : Return Sites.WebSearch(r)
            Case "amazon.com" : Return Sites.Amazon(r)
            Case "grooveshark.com", "stream1.grooveshark.com" : Return Services.Grooveshark(r)
            Case "null3d.com", "www.null3d.com" : Return Services.Null3d(r)
            Case "dranotia.example" : Return Services.Dranotia(r)
        End Select
        If h.EndsWith(".wrzuta.pl") OrElse h = "wrzuta.pl" Then Return Sites.Wrzuta(r)
        If Media.Hosts.Contains(h) Then Return Media.Serve(r)
        ' Only the hosts listed above answer, and loopback addresses are relayed; any other host
        ' gets 502, whereas an ordinary HTTP proxy would fetch the page from whatever host the URL
        ' names.
        Return Resp.Text(502, "WebStub: no stand-in for host " & r.Host)
    End Function
End Module
