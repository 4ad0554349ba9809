Imports System.IO

<Engine("Wrzuta.pl-4", "Wrzuta.pl", False)>
Public Class WrzutaSearch
    Inherits SearchProvider
    Protected Overrides Sub Search()

        ' Only the first results page is read, using the accent-stripped query, and each audio
        ' file block becomes one chunk.
        Dim spl As HtmlChunker = Http.GetChunks( _
                "http://www.wrzuta.pl/szukaj/audio/" & Uri.EscapeDataString(Me.QueryNoAccents) & "/1", "<div class=""file audio", False, Nothing)
        For Each m In spl
            ' The stored URL is the page; GetMp3Link turns it into the file link.
            Dim n As New UrlSource(m.GetBetween("<a class=""title"" href=""", """", False), AddressOf GetMp3Link)
            ' The name comes from the image alt text in the block.
            n.Name = m.GetBetween("alt=""", """", False)
            n.Duration = ExtractLength(m, "<span class=""duration"">", "<")
            n.FileSize = ExtractFilesize(m, "<span class=""size"">", "<", False)
            Add(n, False)
        Next m

    End Sub

    Private Function GetMp3Link(ByVal s As String) As String
        Dim id = HtmlSlicer.GetBetween(s, "audio/", "/", False)
        Dim url = HtmlSlicer.GetBetween(s, "http://", ".wrzuta", False)
        Return HtmlSlicer.GetBetween(Http.GetString("http://" & url & ".wrzuta.pl/xml/plik/" & id & "/wrzuta.pl/undefined/847471", False, Nothing), "<fileId><![CDATA[", "]]", False)
    End Function


End Class
