' Stand-in for the web sites and services the program contacts; not the real sites.
' Generated media: silent MPEG-1 Layer III CBR files, FLV videos with MP3 audio, PNG pictures and
' ZIP archives for album mirrors.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Module Media
    ''' <summary>Hosts that serve songs as /{songId}/{slug}.mp3 (plus the video and album-file hosts).</summary>
    Public ReadOnly Hosts As New HashSet(Of String) From {
        "media.beemp3-cdn.net", "media.dilandau-cdn.net", "media.4sharedcdn.net", "media.goear-cdn.net",
        "c1.socbaycdn.com", "media.soso-cdn.net", "media.tagoo-cdn.net", "media.topinweb-cdn.net",
        "media.wrzuta-cdn.net", "media.amazon-cdn.net", "r1.ytstream-cdn.net", "files.freealbums-cdn.net"}

    Private ReadOnly Kbps As Integer() = {32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320}

    Public Function Serve(r As Req) As Resp
        ' The itag query value is ignored, so the hd720 and medium entries of the stream map both
        ' return this one audio-only FLV, unlike YouTube, where each itag names a different
        ' encoding of the video.
        If r.Host = "r1.ytstream-cdn.net" Then
            Dim s = Sites.SongByVideo(r.Q("id"))
            If s Is Nothing OrElse r.Path <> "/videoplayback" Then Return Resp.NotFound(r.Url)
            Return Resp.Bytes(Flv(s), "video/x-flv")
        End If
        Dim p = r.Path.Split("/"c)
        Dim id As Integer
        If p.Length < 3 OrElse Not Integer.TryParse(p(1), id) Then Return Resp.NotFound(r.Url)
        If r.Host = "files.freealbums-cdn.net" Then Return Sites.AlbumFile(id, Server.Unesc(p(2)))
        Dim song = Catalogue.SongById(id)
        If song Is Nothing OrElse Not p(2).EndsWith(".mp3") Then Return Resp.NotFound(r.Url)
        Return Mp3Resp(song)
    End Function

    Public Function Mp3Resp(s As Song) As Resp
        If s.Fails <> 0 Then Return Resp.Text(s.Fails, "WebStub: " & s.Name & " fails with " & s.Fails)
        Dim r = Resp.Bytes(Mp3(s), "audio/mpeg")
        r.Headers.Add("Content-Disposition: attachment; filename=""" & s.Slug & ".mp3""")
        Return r
    End Function

    Private Function FrameCount(s As Song) As Integer
        Return CInt(Math.Ceiling(s.Length * 44100.0 / 1152))
    End Function

    ''' <summary>Byte offset of frame i: frames are 144*bitrate/44100 bytes, padded as encoders do.</summary>
    Private Function FrameStart(s As Song, i As Integer) As Integer
        Return CInt(CLng(i) * 144 * s.Bitrate * 1000 \ 44100)
    End Function

    Public Function Mp3Size(s As Song) As Integer
        Return FrameStart(s, FrameCount(s)) + 128
    End Function

    ''' <summary>Silent CBR frames (44100 Hz, mono, no CRC) then an ID3v1 tag.</summary>
    Public Function Mp3(s As Song) As Byte()
        Dim n = FrameCount(s), index = Array.IndexOf(Kbps, s.Bitrate) + 1
        If index = 0 Then Throw New InvalidDataException("unsupported bitrate " & s.Bitrate)
        ' The array starts zeroed and only the four header bytes of each frame and the ID3v1 tag
        ' are written, so all frame data stays zero, unlike a real download, which carries encoded
        ' sound of this length and bitrate.
        Dim b(Mp3Size(s) - 1) As Byte
        Dim plain = 144 * s.Bitrate * 1000 \ 44100
        For i = 0 To n - 1
            Dim o = FrameStart(s, i), pad = FrameStart(s, i + 1) - o - plain
            b(o) = &HFF : b(o + 1) = &HFB : b(o + 2) = CByte(index << 4 Or pad << 1) : b(o + 3) = &HC4
        Next
        Dim tag = Encoding.GetEncoding(28591)
        Dim t = b.Length - 128
        tag.GetBytes("TAG").CopyTo(b, t)
        For Each f In {New With {.V = s.Title, .O = 3, .L = 30}, New With {.V = s.Artist, .O = 33, .L = 30},
                       New With {.V = s.Album, .O = 63, .L = 30}, New With {.V = s.Year, .O = 93, .L = 4},
                       New With {.V = "WebStub stand-in audio", .O = 97, .L = 30}}
            Dim v = tag.GetBytes(If(f.V, ""))
            Array.Copy(v, 0, b, t + f.O, Math.Min(v.Length, f.L))
        Next
        b(b.Length - 1) = 255
        Return b
    End Function

    ''' <summary>An audio-only FLV: header, onMetaData with the duration, one tag per MP3 frame.</summary>
    Public Function Flv(s As Song) As Byte()
        Dim mp3b = Mp3(s), ms As New MemoryStream()
        Dim w = Sub(bytes As Byte()) ms.Write(bytes, 0, bytes.Length)
        Dim be = Function(v As Long, n As Integer)
                     Dim r(n - 1) As Byte
                     For k = 0 To n - 1 : r(k) = CByte((v >> (8 * (n - 1 - k))) And 255) : Next
                     Return r
                 End Function
        Dim tagOut = Sub(type As Byte, ms2 As Integer, data As Byte())
                         ms.WriteByte(type) : w(be(data.Length, 3)) : w(be(ms2 And &HFFFFFF, 3)) : ms.WriteByte(CByte((ms2 >> 24) And 255))
                         w({0, 0, 0}) : w(data) : w(be(11 + data.Length, 4))
                     End Sub
        w(Encoding.ASCII.GetBytes("FLV")) : w({1, 4, 0, 0, 0, 9, 0, 0, 0, 0})
        Dim meta As New MemoryStream()
        Dim name = Encoding.ASCII.GetBytes("onMetaData"), key = Encoding.ASCII.GetBytes("duration")
        meta.WriteByte(2) : meta.Write(be(name.Length, 2), 0, 2) : meta.Write(name, 0, name.Length)
        meta.WriteByte(8) : meta.Write(be(1, 4), 0, 4)
        meta.Write(be(key.Length, 2), 0, 2) : meta.Write(key, 0, key.Length)
        meta.WriteByte(0) : meta.Write(be(BitConverter.DoubleToInt64Bits(s.Length), 8), 0, 8)
        meta.Write({0, 0, 9}, 0, 3)
        tagOut(18, 0, meta.ToArray())
        For i = 0 To FrameCount(s) - 1
            Dim o = FrameStart(s, i), len = FrameStart(s, i + 1) - o
            Dim data(len) As Byte
            data(0) = &H2E ' MP3, 44 kHz, 16-bit, mono
            Array.Copy(mp3b, o, data, 1, len)
            tagOut(8, CInt(CLng(i) * 1152 * 1000 \ 44100), data)
        Next
        Return ms.ToArray()
    End Function

    ''' <summary>A w x h PNG: a gradient in the given colour with the name's initials.</summary>
    Public Function Picture(name As String, colour As String, w As Integer, h As Integer) As Byte()
        ' Artist pictures and album covers are drawn here from a colour, a gradient and initials
        ' rather than being real photos, and they come out at whatever width and height the caller
        ' passes.
        Using bmp As New Bitmap(w, h), g = Graphics.FromImage(bmp)
            Dim c = ColorTranslator.FromHtml(If(String.IsNullOrEmpty(colour), "#406080", colour))
            Using br As New LinearGradientBrush(New Rectangle(0, 0, w, h), c, Color.Black, 45.0F)
                g.FillRectangle(br, 0, 0, w, h)
            End Using
            Using pen As New Pen(Color.FromArgb(90, Color.White), Math.Max(1, w \ 40))
                g.DrawEllipse(pen, w \ 8, h \ 8, w * 3 \ 4, h * 3 \ 4)
            End Using
            Try
                Dim initials = String.Concat(name.Split(" "c).Where(Function(p) p <> "").Take(2).Select(Function(p) p(0)))
                Using f As New Font(FontFamily.GenericSansSerif, Math.Max(6, h \ 4), FontStyle.Bold, GraphicsUnit.Pixel)
                    Dim sz = g.MeasureString(initials, f)
                    g.DrawString(initials, f, Brushes.White, (w - sz.Width) / 2, (h - sz.Height) / 2)
                End Using
            Catch ex As Exception ' no fonts installed: the picture keeps its gradient
            End Try
            Dim ms As New MemoryStream()
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>A ZIP holding text files (name, text) pairs.</summary>
    Public Function Zip(files As IEnumerable(Of KeyValuePair(Of String, String))) As Byte()
        Dim ms As New MemoryStream()
        Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
            For Each f In files
                Using sw As New StreamWriter(z.CreateEntry(f.Key).Open(), New UTF8Encoding(False))
                    sw.Write(f.Value)
                End Using
            Next
        End Using
        Return ms.ToArray()
    End Function
End Module
