' Queries a JSON-P search endpoint addressed by IP and port and splits the reply at each {"id":
' object. Each object becomes one UrlSource built from its sin, tit, url, al, bit, du and si
' fields.
Imports System.Security.Cryptography

<Engine("SocBay-5", "SocBay.com", False)> _
Public Class SocBaySearch
    Inherits SearchProvider

    Protected Overrides Sub Search()

        Dim spl As HtmlChunker = Http.GetChunks("http://123.30.6.9:3761/Search.aspx?q=" & Uri.EscapeDataString(Me.QueryNoAccents) & "&num=15&f=0&r=0&start=0&callback=jsonp1256738944353&_=1256738947634", "{""id"":", False, Nothing)

        For Each t In spl
            Dim singer As String = t.GetBetween("""sin"":""", """", False)
            Dim title As String = t.GetBetween("""tit"":""", """", False)
            Dim abs = t.GetBetween("""url"":""", """", False)
            ' Both rewrites are plain substring replacements, so they apply wherever the text
            ' occurs in the URL, not only in the host.
            abs = abs.Replace("//cache", "//c")
            abs = abs.Replace("quechoa.com", "socbaycdn.com")
            ' du is converted with CDbl, so fractional seconds are kept.
            Add(New UrlSource(abs) With {.Title = title, .Artist = singer, .Album = t.GetBetween("""al"":""", """", False), .Bitrate = ExtractBitrate(t, """bit"":", ","), .Duration = TimeSpan.FromSeconds(CDbl(t.GetBetween("""du"":", ",", False))), .FileSize = ExtractBitrate(t, """si"":", ",")}, True)
        Next t
    End Sub
End Class
