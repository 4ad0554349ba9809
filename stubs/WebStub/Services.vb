' Stand-in for the web sites and services the program contacts; not the real sites.
' JSON and form services: Grooveshark's more.php and stream server, null3d's login and files, and
' the program's own service at dranotia.example (protocol replies, reports, uploads, downloads).
Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization

Public Module Services
    Private ReadOnly json As New JavaScriptSerializer()
    Private ReadOnly sessions As New HashSet(Of String)
    Private ReadOnly streamKeys As New Dictionary(Of String, Integer)
    Private ReadOnly null3dSessions As New HashSet(Of String)

    Private Function NewKey() As String
        Return Guid.NewGuid().ToString("N")
    End Function

    Private Function Field(d As Object, key As String) As Object
        Dim dict = TryCast(d, Dictionary(Of String, Object))
        Dim v As Object = Nothing
        Return If(dict IsNot Nothing AndAlso dict.TryGetValue(key, v), v, Nothing)
    End Function

    ' ---- Grooveshark: POST http://grooveshark.com/more.php?{method} and POST http://stream1.grooveshark.com/stream.php ----
    Public Function Grooveshark(r As Req) As Resp
        If r.Path = "/stream.php" Then
            Dim key = ParseForm(r.BodyText).GetValueOrDefault("streamKey", If(r.Q("streamKey"), ""))
            Dim id As Integer
            SyncLock streamKeys
                If key = "" OrElse Not streamKeys.TryGetValue(key, id) Then Return Resp.NotFound("stream key")
            End SyncLock
            Return Media.Mp3Resp(SongById(id))
        End If
        If r.Path <> "/more.php" OrElse r.Host <> "grooveshark.com" Then Return Resp.NotFound(r.Url)
        If r.Method <> "POST" Then Return Resp.Text(405, "WebStub: more.php takes POST with a JSON body")
        Dim body As Object
        Try
            body = json.DeserializeObject(r.BodyText)
        Catch ex As Exception
            Return Fault(2, "Bad request: " & ex.Message)
        End Try
        Dim method = CStr(Field(body, "method")), session = CStr(Field(Field(body, "header"), "session"))
        Dim p = Field(body, "parameters")
        Log("service.log", "grooveshark method=" & method & " session=" & session)
        If method = "initiateSession" Then
            session = NewKey()
            SyncLock sessions : sessions.Add(session) : End SyncLock
            Return Reply(session, session)
        End If
        SyncLock sessions
            If session Is Nothing OrElse Not sessions.Contains(session) Then Return Fault(8, "Invalid session")
        End SyncLock
        Select Case method
            Case "getResultsFromSearch"
                Dim q = CStr(If(Field(p, "query"), ""))
                Return Reply(session, New Dictionary(Of String, Object) From {{"result", FindSongs(q).Select(Function(s) SongJson(s, q)).ToList()}})
            Case "getStreamKeyFromSongIDEx"
                Dim s = SongById(CInt(If(Field(p, "songID"), -1)))
                If s Is Nothing Then Return Fault(4, "Unknown songID")
                Dim key = NewKey()
                SyncLock streamKeys : streamKeys(key) = s.Id : End SyncLock
                Return Reply(session, New Dictionary(Of String, Object) From {{"streamKey", key}, {"ip", "stream1.grooveshark.com"}, {"streamServerID", 1}, {"uSecs", (CLng(s.Length) * 1000000).ToString()}})
        End Select
        Return Fault(1, "Method not supported by the stand-in: " & method)
    End Function

    Private Function SongJson(s As Song, q As String) As Dictionary(Of String, Object)
        Dim artistId = Songs.Select(Function(x) x.Artist).Distinct().ToList().IndexOf(s.Artist) + 1
        Dim albumId = Songs.Select(Function(x) x.Artist & "|" & x.Album).Distinct().ToList().IndexOf(s.Artist & "|" & s.Album) + 1
        Dim album = Albums.FirstOrDefault(Function(a) a.Artist = s.Artist AndAlso a.Title = s.Album)
        Dim track = If(album Is Nothing, 0, album.Tracks.IndexOf(s.Title) + 1)
        Return New Dictionary(Of String, Object) From {
            {"SongID", s.Id}, {"ArtistID", artistId}, {"AlbumID", albumId}, {"SongName", s.Title}, {"Name", s.Title},
            {"ArtistName", s.Artist}, {"AlbumName", s.Album}, {"Year", s.Year}, {"EstimateDuration", s.Length},
            {"BitRate", s.Bitrate}, {"Score", 15000.0 + 1500.0 * Hits(q, s)}, {"TrackNum", If(track > 0, track.ToString(), "")}}
    End Function

    Private Function Reply(session As String, result As Object) As Resp
        Return Resp.Text(200, json.Serialize(New Dictionary(Of String, Object) From {{"header", New Dictionary(Of String, Object) From {{"session", session}}}, {"result", result}}), "application/json; charset=utf-8")
    End Function

    Private Function Fault(code As Integer, message As String) As Resp
        Return Resp.Text(200, json.Serialize(New Dictionary(Of String, Object) From {{"fault", New Dictionary(Of String, Object) From {{"code", code}, {"message", message}}}}), "application/json; charset=utf-8")
    End Function

    ' ---- null3d: POST http://null3d.com/login/ then GET http://www.null3d.com/{path} with the cookie ----
    Public Function Null3d(r As Req) As Resp
        If r.Host = "null3d.com" AndAlso r.Path.TrimEnd("/"c) = "/login" Then
            If r.Method <> "POST" Then Return Resp.Html("<form method=""post"" action=""/login/""><input name=""loki_login""/><input name=""loki_password"" type=""password""/><input type=""hidden"" name=""action"" value=""login""/></form>")
            Dim f = ParseForm(r.BodyText)
            ' Any non-empty login and password are accepted and given a fresh session, unlike a
            ' real login form, which checks them against an existing account and refuses a wrong
            ' password.
            If f.GetValueOrDefault("action", "") <> "login" OrElse f.GetValueOrDefault("loki_login", "") = "" OrElse f.GetValueOrDefault("loki_password", "") = "" Then Return Resp.Text(403, "Login failed")
            Dim sid = NewKey()
            SyncLock null3dSessions : null3dSessions.Add(sid) : End SyncLock
            Log("service.log", "null3d login user=" & f("loki_login"))
            Dim res = Resp.Redirect("http://null3d.com/")
            res.Headers.Add("Set-Cookie: loki_session=" & sid & "; domain=.null3d.com; path=/")
            Return res
        End If
        Dim cookie = If(r.H("Cookie"), "")
        Dim ok As Boolean
        SyncLock null3dSessions
            ok = cookie.Split(";"c).Select(Function(c) c.Trim()).Any(Function(c) c.StartsWith("loki_session=") AndAlso null3dSessions.Contains(c.Substring(13)))
        End SyncLock
        If Not ok Then Return Resp.Text(403, "Please log in")
        Dim s = FindSongs(Unesc(r.Path)).FirstOrDefault()
        Return If(s Is Nothing, Resp.NotFound(r.Url), Media.Mp3Resp(s))
    End Function

    ' ---- dranotia.example: the program's own service ----
    Private Function Protocol(values As IEnumerable(Of String)) As Resp
        Dim ms As New MemoryStream()
        Dim head = Encoding.ASCII.GetBytes("Dranotia Application Services Protocol;" & vbLf)
        ms.Write(head, 0, head.Length)
        For Each kv In values
            Dim b = Encoding.ASCII.GetBytes(kv.Replace(ChrW(0), " "))
            ms.Write(b, 0, b.Length) : ms.WriteByte(0)
        Next
        ms.WriteByte(0)
        Return Resp.Bytes(ms.ToArray(), "application/octet-stream", False)
    End Function

    Private Function Short1(s As String) As String
        s = s.Replace(vbCr, "\r").Replace(vbLf, "\n")
        Return If(s.Length > 200, s.Substring(0, 200) & "...", s)
    End Function

    Private Function Describe(f As Dictionary(Of String, String)) As String
        Return String.Join(" ", f.Select(Function(kv) kv.Key & "=" & Short1(kv.Value)))
    End Function

    ''' <summary>multipart/form-data fields (name, text), or url-encoded ones when the body is a plain form.</summary>
    Private Function Fields(r As Req) As Dictionary(Of String, String)
        Dim type = If(r.H("Content-Type"), "")
        Dim i = type.IndexOf("boundary=")
        If Not type.StartsWith("multipart/form-data") OrElse i < 0 Then Return ParseForm(r.BodyText)
        Dim latin = Encoding.GetEncoding(28591)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each part In latin.GetString(r.Body).Split({"--" & type.Substring(i + 9).Trim(""""c)}, StringSplitOptions.None)
            Dim split = part.IndexOf(vbCrLf & vbCrLf)
            Dim m = RegularExpressions.Regex.Match(part, "name=""([^""]*)""")
            If split < 0 OrElse Not m.Success Then Continue For
            Dim v = part.Substring(split + 4)
            If v.EndsWith(vbCrLf) Then v = v.Substring(0, v.Length - 2)
            d(m.Groups(1).Value) = Encoding.UTF8.GetString(latin.GetBytes(v))
        Next
        Return d
    End Function

    Public Function Dranotia(r As Req) As Resp
        Select Case r.Path
            Case "/services/startup-error.php"
                Log("service.log", "startup-error " & Describe(r.Query))
                Return Resp.Text(200, "Thank you. The error has been recorded.")
            Case "/downloads/GarbefenSetup.exe", "/downloads/mirror/GarbefenSetup.exe"
                Dim exe = Path.Combine(BaseDir, "GarbefenSetup.exe")
                If Not File.Exists(exe) Then Return Resp.NotFound("GarbefenSetup.exe (build stubs/WebStub first)")
                Log("service.log", "download " & r.Path)
                Return Resp.Bytes(File.ReadAllBytes(exe), "application/octet-stream")
            Case "/services/garbefen.php"
            Case Else
                Return Resp.NotFound(r.Url)
        End Select
        If r.Q("GetFFmpeg") = "1" Then
            Log("service.log", "GetFFmpeg")
            Return If(File.Exists("/usr/bin/ffmpeg"), Resp.Bytes(File.ReadAllBytes("/usr/bin/ffmpeg"), "application/octet-stream"), Resp.NotFound("ffmpeg"))
        End If
        If r.Method <> "POST" Then Return Resp.Text(405, "WebStub: this service takes POST")
        Dim f = Fields(r)
        Dim reply As New List(Of String) From {"Successful=1"}
        If r.Q("call") <> "" Then
            Dim name = r.Q("call")
            If name = "CheckUpdates" Then
                Dim sent As Version = Nothing, latest = New Version(LatestVersion)
                Version.TryParse(f.GetValueOrDefault("Version", ""), sent)
                If sent IsNot Nothing AndAlso latest > sent Then
                    reply.AddRange({"UpdateAvailable=1", "UpdateShortText=Garbefen " & LatestVersion & " is available (you have " & sent.ToString() & ").",
                                    "UpdateLongText=Version " & LatestVersion & " of Garbefen can be downloaded and installed now. The installer closes Garbefen, updates it and starts it again.",
                                    "UpdateUrl=http://dranotia.example/downloads/GarbefenSetup.exe", "UpdateUrl2=http://dranotia.example/downloads/mirror/GarbefenSetup.exe"})
                Else
                    reply.Add("UpdateAvailable=0")
                End If
            End If
            Log("service.log", "call=" & name & " " & Describe(f) & " -> " & String.Join(" ", reply))
        ElseIf r.Q("upload") <> "" Then
            Dim file = LogFile("upload-" & Slug(r.Q("upload")), ".txt", String.Join(vbLf, f.Select(Function(kv) "[" & kv.Key & "]" & vbLf & kv.Value)))
            Log("service.log", "upload=" & r.Q("upload") & " " & String.Join(" ", f.Select(Function(kv) kv.Key & "(" & kv.Value.Length & " chars)")) & " -> " & file)
        ElseIf r.Q("event") <> "" Then
            Log("service.log", "event=" & r.Q("event") & " " & Describe(f))
            ' The installer stand-in reports its start here when it has no log folder of its own.
            If r.Q("event") = "InstallerRan" Then Log("installer.log", "installer ran with: " & f.GetValueOrDefault("Args", ""))
        ElseIf r.Q("report") <> "" Then
            Dim kind = r.Q("report")
            Dim file = If(kind = "Error", LogFile("report-error", ".xml", f.GetValueOrDefault("Report", "")),
                          LogFile("report-" & Slug(kind), ".txt", String.Join(vbLf, f.Select(Function(kv) kv.Key & ": " & kv.Value))))
            Log("service.log", "report=" & kind & " " & Describe(f.Where(Function(kv) kv.Key <> "Report").ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)) & " -> " & file)
        Else
            Log("service.log", "unknown request " & r.PathQ)
            Return Resp.Text(400, "WebStub: expected call=, upload=, event=, report= or GetFFmpeg=1")
        End If
        Return Protocol(reply)
    End Function

    <Runtime.CompilerServices.Extension>
    Private Function GetValueOrDefault(d As Dictionary(Of String, String), key As String, def As String) As String
        Dim v As String = Nothing
        Return If(d.TryGetValue(key, v), v, def)
    End Function
End Module
