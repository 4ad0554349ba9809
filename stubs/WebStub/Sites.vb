' Stand-in for the web sites and services the program contacts; not the real sites.
' Search engines, album, biography, spelling and store sites. Every page is built from the
' catalogue for the query sent, in the shape the program's parsers read.
Imports System.Text
Imports System.Security.Cryptography

Public Module Sites
    Private Function Esc(s As String) As String
        Return Uri.EscapeDataString(s)
    End Function

    Private Function Page(title As String, body As String) As String
        Return "<!DOCTYPE html><html><head><meta charset=""utf-8""><title>" & Enc(title) & "</title></head><body>" & vbLf & body & vbLf & "</body></html>"
    End Function

    ''' <summary>The first run of digits in s (IDs are written as a prefix plus the song id).</summary>
    Private Function IdOf(s As String) As Integer
        Dim m = RegularExpressions.Regex.Match(If(s, ""), "\d+")
        Return If(m.Success, CInt(m.Value), -1)
    End Function

    ''' <summary>The text of a path between a prefix and the last "/" or a suffix, URL-decoded.</summary>
    Private Function PathQuery(path As String, prefix As String, suffix As String) As String
        If Not path.StartsWith(prefix) OrElse Not path.EndsWith(suffix) OrElse path.Length < prefix.Length + suffix.Length Then Return Nothing
        Return Server.Unesc(path.Substring(prefix.Length, path.Length - prefix.Length - suffix.Length))
    End Function

    Private Function MediaUrl(host As String, s As Song) As String
        Return "http://" & host & "/" & s.Id & "/" & s.Slug & ".mp3"
    End Function

    ''' <summary>
    ''' Every search page below lists FindSongs or Match results for its query. All sites therefore
    ''' return the same catalogue items in the same order, on one page, whereas each real site
    ''' searches its own index.
    ''' </summary>
    Private Function Build(songs As IEnumerable(Of Song), row As Func(Of Song, String), Optional sep As String = vbLf) As String
        Return String.Join(sep, songs.Select(row))
    End Function

    ' ---- 1. BeeMp3 ----
    Public Function BeeMp3(r As Req) As Resp
        If r.Path = "/download.php" Then
            Dim s = SongById(IdOf(r.Q("id")))
            Return If(s Is Nothing, Resp.NotFound(r.Url), Media.Mp3Resp(s))
        End If
        If r.Path <> "/index.php" AndAlso r.Path <> "/" Then Return Resp.NotFound(r.Url)
        Dim q = r.Q("q")
        Return Resp.Html(Page(q & " - BeeMp3.com", "<div id=""results"">" & Build(FindSongs(q), Function(s) _
            "<div class=""item""><span class=""title"">File: <a href=""download.php?id=" & s.Id & """ title=""" & Enc(s.Name) & """ >" & Enc(s.Name) & ".mp3</a></span>" & vbLf &
            "<div class=""info"">Year: <span>" & s.Year & "</span> Duration: <span>" & MinSec(s.Length) & "</span> Bitrate: <span>" & s.Bitrate & " Kbps</span> Size: <span>" & MB(s.Size) & "</span></div>" & vbLf &
            "<div>Artist: <a href=""index.php?q=" & Esc(s.Artist) & "&st=artist"">" & Enc(s.Artist) & "</a> Album: <a href=""index.php?q=" & Esc(s.Album) & "&st=album"">" & Enc(s.Album) & "</a></div>" & vbLf &
            "<div>Domain: <a target=""_blank""  rel=""nofollow"" href=""http://media.beemp3-cdn.net"">media.beemp3-cdn.net</a> <a href=""#"">Send """ & Enc(s.Title) & """ Ringtone</a></div></div>") & "</div>"))
    End Function

    ' ---- 2. DilanDau ----
    Public Function DilanDau(r As Req) As Resp
        Dim q = PathQuery(r.Path, "/download_music/", "-1.html")
        If q Is Nothing Then Return Resp.NotFound(r.Url)
        Dim songs = FindSongs(q)
        Return Resp.Html(Page("Download " & q & " mp3 - DilanDau", "<h1>" & Enc(q) & "</h1>" & vbLf &
            "<script type=""text/javascript"">var playlist = [" & Build(songs, Function(s) _
                "{file : """ & MediaUrl("media.dilandau-cdn.net", s) & """, artist : """ & s.Artist & """, title : """ & s.Title & """}", ",") & "];</script>" & vbLf &
            "<ul class=""songs"">" & Build(songs, Function(s) "<li>" & Enc(s.Name) & " (" & MinSec(s.Length) & ")</li>", "") & "</ul>"))
    End Function

    ' ---- 3. 4shared ----
    Public Function FourShared(r As Req) As Resp
        If r.Host = "search.4shared.com" Then
            Dim q = PathQuery(r.Path, "/q/1/", "")
            If q Is Nothing Then Return Resp.NotFound(r.Url)
            Return Resp.Html(Page(q & " - 4shared search", "<table class=""results"">" & Build(FindSongs(q), Function(s) _
                "<tr valign=""top"" ><td class=""icon"">mp3</td><td><a href=""http://www.4shared.com/mp3/" & FsId(s) & "/" & s.Slug & ".html""" & vbLf &
                "    title=""" & Enc(s.Name) & ".mp3"">" & Enc(s.Name) & ".mp3</a><div class=""fsize"">" & MB(s.Size) & "</div></td></tr>") & "</table>"))
        End If
        Dim p = r.Path.Split("/"c)
        Dim song = If(p.Length >= 3, SongById(IdOf(p(2))), Nothing)
        If song Is Nothing OrElse p(2) <> FsId(song) Then Return Resp.NotFound(r.Url)
        Select Case p(1)
            Case "mp3", "file", "audio"
                Dim res = Resp.Html(Page(song.Name & ".mp3 - 4shared", "<h1 class=""fileName"">" & Enc(song.Name) & ".mp3</h1><div class=""fileInfo"">" & MB(song.Size) & ", " & MinSec(song.Length) & "</div>" &
                    "<a class=""dbtn"" href=""http://www.4shared.com/get/" & FsId(song) & "/" & song.Slug & ".html"">Download</a>"))
                res.Headers.Add("Set-Cookie: 4s_visit=" & Guid.NewGuid().ToString("N") & "; path=/")
                Return res
            Case "get"
                Return Resp.Html(Page(song.Name & ".mp3 - 4shared download", "<div id='divDLStart'><a href='" & MediaUrl("media.4sharedcdn.net", song) & "'>Download file now</a></div>" & vbLf &
                    "<div class='sec'>Your download starts in <span id='downloadDelayTimeSec'>1</span> seconds</div>"))
        End Select
        Return Resp.NotFound(r.Url)
    End Function

    Private Function FsId(s As Song) As String
        Return "fs" & s.Id.ToString("D6")
    End Function

    ' ---- 4. GoEar ----
    Public Function GoEar(r As Req) As Resp
        If r.Path = "/tracker758.php" Then
            Dim s = SongById(IdOf(r.Q("f")))
            If s Is Nothing Then Return Resp.NotFound(r.Url)
            Return Resp.Text(200, "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<songs><song path=""" & MediaUrl("media.goear-cdn.net", s) & """ bild="""" artist=""" & Enc(s.Artist) & """ title=""" & Enc(s.Title) & """/></songs>", "text/xml; charset=utf-8")
        End If
        If r.Path.StartsWith("/listen/") Then
            Dim s = SongById(IdOf(r.Path.Split("/"c)(2)))
            If s Is Nothing Then Return Resp.NotFound(r.Url)
            Return Resp.Html(Page(s.Name & " - goear", "<h1>" & Enc(s.Name) & "</h1><div class=""player"" data-id=""" & GeId(s) & """></div>"))
        End If
        Dim q = If(r.Path.StartsWith("/search/"), Server.Unesc(r.Path.Substring(8).TrimEnd("/"c)), Nothing)
        If q Is Nothing Then Return Resp.NotFound(r.Url)
        Return Resp.Html(Page(q & " - goear", "<ol id=""results"">" & Build(FindSongs(q), Function(s) _
            "<li><a href=""listen/" & GeId(s) & "/" & s.Slug & """><span class=""song"">" & Enc(s.Title) & "</span></a> <span class=""group"">" & Enc(s.Artist) & "</span> <span class=""length"">" & MinSec(s.Length) & "</span></li>", "") & "</ol>"))
    End Function

    Private Function GeId(s As Song) As String
        Return "ge" & s.Id.ToString("D5")
    End Function

    ' ---- 5. ProstoPleer ----
    Public Function ProstoPleer(r As Req) As Resp
        If r.Path.StartsWith("/download/") Then
            Dim t = r.Path.Substring(10)
            If t.Length <= 32 Then Return Resp.NotFound(r.Url)
            Dim id = t.Substring(0, t.Length - 32)
            Dim s = SongById(IdOf(id))
            If s Is Nothing OrElse t.Substring(id.Length) <> Md5Hex(id) Then Return Resp.NotFound(r.Url)
            Return Media.Mp3Resp(s)
        End If
        If r.Path <> "/search" Then Return Resp.NotFound(r.Url)
        Dim songs = FindSongs(r.Q("q"))
        Dim html = "<ul class=\""playlist\"">" & Build(songs, Function(s) "<li duration=\""" & s.Length & "\"" file_id=\""pp" & s.Id.ToString("D6") & "\"" singer=\""" & s.Artist &
            "\"" song=\""" & s.Title & "\"" size=\""" & MB(s.Size) & "\"" rate=\""" & s.Bitrate & " Kb/s\""><span class=\""title\"">" & s.Name & "</span></li>", "") & "</ul>"
        Return Resp.Text(200, "{""success"":true,""found"":" & songs.Count & ",""html"":""" & html & """}", "application/json; charset=utf-8")
    End Function

    Private Function Md5Hex(s As String) As String
        Using h = Security.Cryptography.MD5.Create()
            Return String.Concat(h.ComputeHash(Encoding.ASCII.GetBytes(s)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ' ---- 6. SocBay (JSONP at 123.30.6.9:3761) ----
    Public Function SocBay(r As Req) As Resp
        If r.Path.ToLowerInvariant() <> "/search.aspx" Then Return Resp.NotFound(r.Url)
        Dim songs = FindSongs(r.Q("q"))
        Dim cb = If(r.Q("callback") = "", "callback", r.Q("callback"))
        Return Resp.Text(200, cb & "({""total"":" & songs.Count & ",""items"":[" & Build(songs, Function(s) _
            "{""id"":" & s.Id & ",""tit"":""" & s.Title & """,""sin"":""" & s.Artist & """,""al"":""" & s.Album & """,""bit"":" & s.Bitrate & ",""du"":" & s.Length &
            ",""si"":" & s.Size & ",""url"":""" & MediaUrl("c1.socbaycdn.com", s) & """}", ",") & "]})", "text/javascript; charset=utf-8")
    End Function

    ' ---- 7. Soso ----
    Public Function Soso(r As Req) As Resp
        If r.Path <> "/fcgi-bin/m.q" Then Return Resp.NotFound(r.Url)
        Dim q = r.Q("w")
        Return Resp.Html(Page(q & " - soso music", "<table class=""data"">" & Build(FindSongs(q), Function(s) _
            "<tr onmouseover=""soso.ie6hover(this)"" onmouseout=""soso.ie6out(this)""><td><input type=""hidden"" value=""@@" & Enc(s.Title) & "@@" & Enc(s.Album) & "@@" & Enc(s.Artist) & "@@" & s.Size &
            "@@@@@@@@" & MediaUrl("media.soso-cdn.net", s) & ";"" /></td><td class=""song"">" & Enc(s.Title) & "</td><td class=""singer"">" & Enc(s.Artist) & "</td></tr>") & "</table>"))
    End Function

    ' ---- 8. Tagoo ----
    Public Function Tagoo(r As Req) As Resp
        If r.Path <> "/en/search.php" Then Return Resp.NotFound(r.Url)
        Dim q = r.Q("search")
        Return Resp.Html(Page(q & " - Tagoo", "<div id=""audio"">" & Build(FindSongs(q), Function(s) _
            "<div class=""track"" play_id=""" & s.Id & """><a href=""" & MediaUrl("media.tagoo-cdn.net", s) & """ class=""sp_download"">" & Enc(s.Title) & "</a>" & vbLf &
            "<a class=""taginfo_artist"" title=""" & Enc(s.Artist) & """ href=""/en/search.php?for=audio&amp;search=" & Esc(s.Artist) & """>" & Enc(s.Artist) & "</a> " &
            "<a href=""/en/search.php?for=audio&amp;search=" & Esc(s.Album) & "&amp;album=on"" title=""" & Enc(s.Album) & """>" & Enc(s.Album) & "</a>" & vbLf &
            "<span class=""fileinfo"">Year: " & s.Year & " | mp3, " & s.Bitrate & " Kbps, " & MB(s.Size, "Mb") & ", " & MinSec(s.Length) & ", </span></div>") & "</div>"))
    End Function

    ' ---- 10. TopinWeb ----
    Public Function TopinWeb(r As Req) As Resp
        If r.Path <> "/search.php" Then Return Resp.NotFound(r.Url)
        Dim q = r.Q("q")
        Return Resp.Html(Page(q & " - TopinWeb", "<div id=""results"">" & Build(FindSongs(q), Function(s) _
            "<a href=""" & MediaUrl("media.topinweb-cdn.net", s) & """>" & Enc(s.Name) & "</a> (" & MinSec(s.Length) & ")<br>") & "</div>"))
    End Function

    ' ---- 11. Wrzuta ----
    Public Function Wrzuta(r As Req) As Resp
        Dim p = r.Path.Split("/"c)
        If r.Path.StartsWith("/xml/plik/") AndAlso p.Length > 3 Then
            Dim s = SongById(IdOf(p(3)))
            If s Is Nothing Then Return Resp.NotFound(r.Url)
            Return Resp.Text(200, "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<pliki><plik><name><![CDATA[" & s.Name & "]]></name><fileId><![CDATA[" & MediaUrl("media.wrzuta-cdn.net", s) &
                "]]></fileId><duration>" & s.Length & "</duration></plik></pliki>", "text/xml; charset=utf-8")
        End If
        If r.Path.StartsWith("/audio/") AndAlso p.Length > 2 Then
            Dim s = SongById(IdOf(p(2)))
            ' The audio page is only a heading, unlike the real page with its player and details.
            ' The file's address comes only from the /xml/plik/ response.
            Return If(s Is Nothing, Resp.NotFound(r.Url), Resp.Html(Page(s.Name & " - wrzuta.pl", "<h1>" & Enc(s.Name) & "</h1>")))
        End If
        Dim q = If(r.Path.StartsWith("/szukaj/audio/"), Server.Unesc(r.Path.Substring(14, Math.Max(0, r.Path.LastIndexOf("/"c) - 14))), Nothing)
        If q Is Nothing Then Return Resp.NotFound(r.Url)
        Return Resp.Html(Page(q & " - wrzuta.pl", "<div class=""files"">" & Build(FindSongs(q), Function(s) _
            "<div class=""file audio""><a class=""title"" href=""http://www.wrzuta.pl/audio/wz" & s.Id.ToString("D6") & "/" & s.Slug & """><img alt=""" & Enc(s.Name) & """ src=""/img/audio.png""/></a>" &
            "<span class=""duration"">" & MinSec(s.Length) & "</span><span class=""size"">" & MB(s.Size) & "</span></div>") & "</div>"))
    End Function

    ' ---- 12. YouTube ----
    Private Function VideoId(s As Song) As String
        Return "GbF" & s.Id.ToString("D8")
    End Function

    Public Function SongByVideo(vid As String) As Song
        If vid Is Nothing OrElse Not vid.StartsWith("GbF") Then Return Nothing
        Return SongById(IdOf(vid))
    End Function

    ''' <summary>The stream map: itag=22 and itag=18 entries, keys joined by sep, url percent-encoded.</summary>
    Private Function StreamMap(s As Song, sep As String) As String
        Return String.Join(",", {22, 18}.Select(Function(itag) "itag=" & itag & sep & "url=" &
            Esc("http://r1.ytstream-cdn.net/videoplayback?id=" & VideoId(s) & "&itag=" & itag) & sep & "quality=" & If(itag = 22, "hd720", "medium") & sep & "type=" & Esc("video/x-flv")))
    End Function

    Public Function YouTube(r As Req) As Resp
        Select Case r.Path
            Case "/results"
                Dim q = r.Q("search_query")
                Return Resp.Html(Page(q & " - YouTube", "<div id=""search-main""><ol class=""result-list"">" & Build(FindSongs(q), Function(s) _
                    "<li><div class=""result-item *sr""><h3><a href=""/watch?v=" & VideoId(s) & """ title=""" & Enc(s.Name) & """ dir=""ltr"">" & Enc(s.Artist) & " - <b>" & Enc(s.Title) & "</b></a></h3>" &
                    "<span class=""video-time"">" & MinSec(s.Length) & "</span></div></li>") & "</ol></div><div id=""search-footer-box""></div>"))
            Case "/watch"
                Dim s = SongByVideo(r.Q("v"))
                If s Is Nothing Then Return Resp.NotFound(r.Url)
                Return Resp.Html(Page(s.Name & " - YouTube", "<h1 id=""watch-headline-title""><span id=""eow-title"" title=""" & Enc(s.Name) & """>" & Enc(s.Name) & "</span></h1>" & vbLf &
                    "<script>var swfConfig = {""args"": {""video_id"": """ & VideoId(s) & """, ""length_seconds"": """ & s.Length & """, ""url_encoded_fmt_stream_map"": """ & StreamMap(s, "\u0026") & """}};</script>"))
            Case "/get_video_info"
                Dim s = SongByVideo(r.Q("video_id"))
                If s Is Nothing Then Return Resp.Text(200, "status=fail&errorcode=100&reason=" & Esc("This video does not exist."), "application/x-www-form-urlencoded")
                Return Resp.Text(200, "status=ok&video_id=" & VideoId(s) & "&title=" & Esc(s.Name) & "&length_seconds=" & s.Length & "&url_encoded_fmt_stream_map=" & Esc(StreamMap(s, "&")), "application/x-www-form-urlencoded")
        End Select
        Return Resp.NotFound(r.Url)
    End Function

    ' ---- 13. free-albums ----
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Private Function AlbumPage(title As String, body As String) As Resp
        Return Resp.Html("<html><head><title>" & Enc(title) & "</title></head><body>" & vbLf &
            "<form action=""index.php""><input name=""search""/><select name=""type""><option>Albums</option><option>Artists</option></select></form>" & vbLf &
            body & vbLf & "<div class=""footer"">Copyright FREE-ALBUMS.NET</div></body></html>", Latin1)
    End Function

    Private Function AlbumSlug(a As AlbumInfo) As String
        Return Slug(a.Artist) & "-" & Slug(a.Title)
    End Function

    Public Function FreeAlbums(r As Req) As Resp
        Dim p = r.Path.Split("/"c)
        If r.Path = "/index.php" OrElse r.Path = "/" Then
            Dim q = r.Q("search")
            Return AlbumPage(q & " - Free-Albums.net", "<table class=""results"">" & String.Join(vbLf, Match(q, Albums, Function(a) a.Words).Select(Function(a) _
                "<tr><td bgcolor=""#FFFFFF""><a href=""http://free-albums.net/album/" & a.Id & "/" & Uri.EscapeDataString(a.Artist.Replace(" ", "_") & "-" & a.Title.Replace(" ", "_")) & ".html"">" & Enc(a.Artist & " - " & a.Title) & "</a> (" & a.Year & ")</td><td bgcolor=""#FFFFFF"">" & a.Tracks.Count & " tracks</td></tr>")) & "</table>")
        End If
        If r.Path.StartsWith("/album/") AndAlso p.Length > 2 Then
            Dim a = Albums.FirstOrDefault(Function(x) x.Id = IdOf(p(2)))
            If a Is Nothing Then Return Resp.NotFound(r.Url)
            Return AlbumPage(a.Artist & " - " & a.Title & " (" & a.Year & ") :: Free-Albums.net", "<div id=""album"" data-id=""" & a.Id & """>" & vbLf &
                "<h1><span class=""artist"">" & Enc(a.Artist) & "</span> - <span class=""album"">" & Enc(a.Title) & "</span></h1>" & vbLf &
                "<img id=""cover"" src=""http://free-albums.net/covers/" & a.Id & ".png"" width=""200"" height=""200"" alt=""cover""/>" & vbLf &
                "<div class=""year"">Year: " & a.Year & "</div>" & vbLf &
                "<ol class=""tracks"">" & String.Concat(a.Tracks.Select(Function(t) "<li>" & Enc(t) & "</li>")) & "</ol>" & vbLf &
                "<pre class=""nfo"">" & Enc(a.Nfo) & "</pre>" & vbLf &
                "<ul class=""mirrors"">" & String.Join(vbLf, a.Mirrors.Select(Function(m) "<li class=""mirror"" data-id=""" & m.Id & """ data-parts=""" & m.Parts & """" &
                    If(m.Password Is Nothing, "", " data-password=""" & Enc(m.Password) & """") & "><span class=""name"">" & Enc(m.Name) & "</span> <span class=""parts"">" & m.Parts & "</span> " &
                    String.Join(", ", Enumerable.Range(1, m.Parts).Select(Function(n) "<a href=""http://free-albums.net/download" & If(n = 1, "", CStr(n)) & ".php?Id=" & m.Id & """>Part " & n & "</a>")) &
                    If(m.Password Is Nothing, "", " <span class=""password"">" & Enc(m.Password) & "</span>") & "</li>")) & "</ul></div>")
        End If
        If r.Path.StartsWith("/covers/") AndAlso p.Length > 2 Then
            Dim a = Albums.FirstOrDefault(Function(x) x.Id = IdOf(p(2)))
            Return If(a Is Nothing, Resp.NotFound(r.Url), Resp.Bytes(Media.Picture(a.Title, "#7a4a20", 200, 200), "image/png", False))
        End If
        Dim dl = RegularExpressions.Regex.Match(r.Path, "^/download(\d*)\.php$")
        If dl.Success Then
            Dim part = If(dl.Groups(1).Value = "", 1, CInt(dl.Groups(1).Value))
            Dim mid = IdOf(r.Q("Id"))
            Dim a = Albums.FirstOrDefault(Function(x) x.Mirrors.Any(Function(m) m.Id = mid))
            Dim m1 = a?.Mirrors.First(Function(m) m.Id = mid)
            If a Is Nothing OrElse part < 1 OrElse part > m1.Parts Then Return Resp.NotFound(r.Url)
            Return Resp.Redirect("http://files.freealbums-cdn.net/" & mid & "/" & AlbumSlug(a) & If(m1.Parts > 1, ".part" & part, "") & ".zip")
        End If
        Return Resp.NotFound(r.Url)
    End Function

    ''' <summary>The archive a mirror link leads to: a ZIP with the NFO and the track list.</summary>
    Public Function AlbumFile(mirrorId As Integer, file As String) As Resp
        Dim a = Albums.FirstOrDefault(Function(x) x.Mirrors.Any(Function(m) m.Id = mirrorId))
        If a Is Nothing OrElse Not file.StartsWith(AlbumSlug(a)) OrElse Not file.EndsWith(".zip") Then Return Resp.NotFound(file)
        Dim mirror = a.Mirrors.First(Function(x) x.Id = mirrorId)
        ' Every part of every mirror gets the same small ZIP of three text files, each a whole
        ' archive rather than a split piece, unlike a real album download, which holds the audio.
        ' A mirror's password is only written into README.txt, because ZipArchive writes no
        ' encryption.
        Return Resp.Bytes(Media.Zip({New KeyValuePair(Of String, String)("README.txt", "Stand-in archive from the WebStub test server (not a real album)." & vbCrLf &
            a.Artist & " - " & a.Title & " (" & a.Year & "), " & file & ", mirror " & mirror.Name & If(mirror.Password Is Nothing, "", ", password " & mirror.Password) & vbCrLf),
            New KeyValuePair(Of String, String)("tracks.txt", String.Join(vbCrLf, a.Tracks.Select(Function(t, i) (i + 1).ToString("00") & ". " & t)) & vbCrLf),
            New KeyValuePair(Of String, String)(AlbumSlug(a) & ".nfo", a.Nfo)}), "application/zip")
    End Function

    ' ---- 14. Last.fm ----
    Private Function ArtistPath(a As ArtistInfo) As String
        Return Esc(a.Name).Replace("%20", "+")
    End Function

    Private Function ArtistByPath(p As String) As ArtistInfo
        Dim name = Server.Unesc(p)
        Return Artists.FirstOrDefault(Function(a) a.Words.SequenceEqual(Fold(name)))
    End Function

    Public Function LastFm(r As Req) As Resp
        Dim p = r.Path.Split("/"c)
        If r.Host = "userserve-ak.last.fm" Then
            Dim a = If(p.Length > 3, Artists.FirstOrDefault(Function(x) x.Picture & ".png" = p(3)), Nothing)
            Dim size = IdOf(If(p.Length > 2, p(2), ""))
            If a Is Nothing OrElse size < 16 OrElse size > 500 Then Return Resp.NotFound(r.Url)
            Return Resp.Bytes(Media.Picture(a.Name, a.Colour, size, size), "image/png", False)
        End If
        If r.Path = "/search" Then
            Dim q = r.Q("q")
            Return Resp.Html(Page(q & " - Last.fm search", "<div id=""artistResults"" class=""searchResults""><h2>Artists</h2><ul class=""artistsWithInfo"">" &
                String.Join(vbLf, Match(q, Artists, Function(a) a.Words).Take(5).Select(Function(a) "<li><a href=""/music/" & ArtistPath(a) & """><img src=""http://userserve-ak.last.fm/serve/64s/" & a.Picture &
                    ".png"" width=""64"" height=""64""/><strong>" & Enc(a.Name) & "</strong></a></li>")) & "</ul></div>"))
        End If
        If r.Path.StartsWith("/music/") Then
            Dim a = ArtistByPath(p(2))
            ' Any deeper path gets 404 here, including the +wiki "Read more" link written below,
            ' although last.fm serves a full biography there. The only biography text is the
            ' catalogue summary shown in the abstract.
            If a Is Nothing OrElse p.Length > 3 Then Return Resp.NotFound(r.Url)
            Return Resp.Html(Page(a.Name & " - Last.fm", "<h1>" & Enc(a.Name) & "</h1><img class=""resource"" src=""http://userserve-ak.last.fm/serve/252/" & a.Picture & ".png""/>" & vbLf &
                "<div id=""wikiAbstract"">" & Enc(a.Summary) & "<div class=""wikiOptions""><a href=""/music/" & ArtistPath(a) & "/+wiki"">Read more</a></div></div>" & vbLf &
                "<h2>Similar Artists</h2><ul id=""similarArtistsImages"">" & String.Join(vbLf, a.Similar.Select(Function(n) Artists.FirstOrDefault(Function(x) x.Name = n)).Where(Function(x) x IsNot Nothing).Select(Function(x) _
                    "<li><a href=""/music/" & ArtistPath(x) & """><span class=""pictureFrame""><img src=""http://userserve-ak.last.fm/serve/126s/" & x.Picture & ".png""/><span class=""overlay""></span></span>" & Enc(x.Name) & "</a></li>")) & "</ul>"))
        End If
        Return Resp.NotFound(r.Url)
    End Function

    ' ---- 15. Zune ----
    Public Function Zune(r As Req) As Resp
        If r.Host = "image.catalog.zune.net" Then
            Dim a = Artists.FirstOrDefault(Function(x) r.Path = "/v3.2/image/" & x.Picture & ".png")
            Return If(a Is Nothing, Resp.NotFound(r.Url), Resp.Bytes(Media.Picture(a.Name, a.Colour, 240, 320), "image/png", False))
        End If
        If r.Path.ToLowerInvariant() <> "/search.aspx" Then Return Resp.NotFound(r.Url)
        Dim q = r.Q("keyword")
        Dim found = Match(q, Artists, Function(a) a.Words)
        Dim songs = FindSongs(q)
        Return Resp.Html(Page(q & " - Zune Marketplace", If(found.Count = 0, "<p>No artists found.</p>", "<h2>artists</h2><ul>" & String.Concat(found.Select(Function(a) _
            "<li class=""artist""><a href=""/artist/" & Slug(a.Name) & """><img width=""100"" src=""http://image.catalog.zune.net/v3.2/image/" & a.Picture & ".png"" alt=""" & Enc(a.Name) & """/></a>" &
            "<a class=""name"" href=""/artist/" & Slug(a.Name) & """>" & Enc(a.Name) & "</a><div class=""Detail"" style=""margin-top:3px; overflow:hidden;"">" & Enc(a.Summary) & "</div></li>")) & "</ul>") &
            "<h2>songs</h2><ul>" & Build(songs, Function(s) "<li>" & Enc(s.Name) & "</li>", "") & "</ul>"))
    End Function

    ' ---- 16. Google and Bing: results plus a spelling suggestion computed from the catalogue ----
    Public Function WebSearch(r As Req) As Resp
        If r.Path <> "/search" Then Return Resp.NotFound(r.Url)
        Dim q = r.Q("q"), google = r.Host.Contains("google")
        Dim changed As List(Of Integer) = Nothing, close As Boolean
        Dim fixedWords = Suggest(q, changed, close)
        Dim spell = ""
        If fixedWords IsNot Nothing Then
            Dim fixedText = String.Join(" ", fixedWords)
            Dim shown = String.Join(" ", fixedWords.Select(Function(w, i) If(changed.Contains(i), "<b><i>" & Enc(w) & "</i></b>", Enc(w))))
            Dim href = "/search?q=" & Esc(fixedText)
            If google Then
                spell = If(close, "<div id=""topstuff""><p class=""ssp""><span class=""spell"">Showing results for </span><a class=""spell"" href=""" & href & "&amp;spell=1"">" & shown & "</a><br>" &
                                  "<span class=""spell_orig"">Search instead for <a href=""/search?q=" & Esc(q) & "&amp;nfpr=1"">" & Enc(q) & "</a></span></p></div>",
                                  "<div id=""topstuff""><p class=""ssp""><span class=""spell"">Did you mean: </span><a class=""spell"" href=""" & href & "&amp;spell=1"">" & shown & "</a></p></div>")
            Else
                spell = If(close, "<div id=""sp_requery""><h2>Including results for <a href=""" & href & "&amp;FORM=SSRE"">" & shown & "</a>.</h2></div>",
                                  "<div id=""sp_requery"">Do you mean <a href=""" & href & "&amp;FORM=SSRE"">" & shown & "</a>?</div>")
            End If
        End If
        ' A close correction searches the corrected words and any other query searches the words
        ' as typed. Unlike a real engine, every result is a catalogue song linked to its last.fm
        ' page, with a one-line summary built from the catalogue fields.
        Dim results = FindSongs(If(fixedWords IsNot Nothing AndAlso close, String.Join(" ", fixedWords), q))
        Return Resp.Html(Page(q & If(google, " - Google Search", " - Bing"), spell & vbLf & "<ol id=""results"">" & Build(results, Function(s) _
            "<li class=""g""><h3><a href=""http://www.last.fm/music/" & Esc(s.Artist).Replace("%20", "+") & "/_/" & Esc(s.Title).Replace("%20", "+") & """>" & Enc(s.Name) & "</a></h3>" &
            "<div class=""s"">" & Enc(s.Title) & " by " & Enc(s.Artist) & ", from " & Enc(s.Album) & " (" & s.Year & ").</div></li>") & "</ol>"))
    End Function

    ' ---- 17. Amazon ----
    Private Function Asin(s As Song) As String
        Return "B00" & s.Id.ToString("D7")
    End Function

    Public Function Amazon(r As Req) As Resp
        If r.Path.StartsWith("/s/") Then
            Dim q = r.Q("field-keywords")
            ' Every track shows the same fixed price of $0.99, whereas the real store prices each
            ' item separately.
            Return Resp.Html(Page("Amazon.com: " & q & ": MP3 Downloads", "<div id=""atfResults"">" & Build(FindSongs(q), Function(s) _
                "<div class=""result"" name=""" & Asin(s) & """><h3 class=""title""><a class=""title"" href=""http://www.amazon.com/dp/" & Asin(s) & """>" & Enc(s.Title) & "</a> <span class=""ptBrand"">by " & Enc(s.Artist) & "</span></h3>" &
                "<a href=""/gp/dmusic/media/sample.m3u/ref=dm_sp_adp?ie=UTF8&ASIN=" & Asin(s) & "&cid=1"">Listen</a> <span class=""price"">$0.99</span> <span class=""time"">" & MinSec(s.Length) & "</span></div>") & "</div>"))
        End If
        If r.Path.StartsWith("/gp/dmusic/media/") Then
            Dim s = SongById(If(r.Q("ASIN").StartsWith("B00"), IdOf(r.Q("ASIN")), -1))
            If s Is Nothing Then Return Resp.NotFound(r.Url)
            Return Resp.Text(200, "#EXTM3U" & vbLf & "#EXTINF:" & s.Length & "," & s.Name & vbLf & "http://www.amazon.com/gp/dmusic/media/stream?ASIN=" & Asin(s) & "&URL=" & Esc(MediaUrl("media.amazon-cdn.net", s)), "audio/x-mpegurl; charset=utf-8")
        End If
        If r.Path.StartsWith("/dp/") Then
            Dim s = SongById(IdOf(r.Path.Substring(4)))
            Return If(s Is Nothing, Resp.NotFound(r.Url), Resp.Html(Page("Amazon.com: " & s.Title & ": " & s.Artist & ": MP3 Downloads", "<h1>" & Enc(s.Name) & "</h1><div>" & Enc(s.Album) & " (" & s.Year & "), " & MinSec(s.Length) & "</div>")))
        End If
        Return Resp.NotFound(r.Url)
    End Function
End Module
