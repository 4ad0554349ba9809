''' <summary>
''' Searches beemp3.com for the query and turns each result block into a BeeMp3Source added to the
''' provider's results. The page is split into chunks at each title span. From each chunk, the name,
''' ringtone title, artist, album, year, duration, host and bitrate are sliced between fixed
''' markers, and the download link is built from the chunk's download.php href.
''' </summary>
<Engine("BeeMp3-1", "BeeMp3.com", False)>
Public Class BeeMp3Search
    Inherits SearchProvider

    Protected Overrides Sub Search()

        Dim spl As HtmlChunker = Http.GetChunks( _
        "http://beemp3.com/index.php?q=" & Uri.EscapeDataString(Me.Query) & "&st=all", _
        "<span class=""title"">File:", False, Nothing)

        For Each s In spl
            Dim title As String = HtmlSlicer.ReplaceAny(s.GetBetween(""" >", "</", False), True, New String() {".mp3", "mp3"}).Trim()
            Dim ringtoneTitle As String = ExtractBetween(s, "Send """, """ Ringtone")
            Dim artist As String = ExtractBetween(s, "&st=artist"">", "<")
            ' A title of exactly 32 characters with no spaces and at least one digit is cleared to
            ' Nothing, so it is not used as the source's Name.
            If title.Length = 32 AndAlso title.All(Function(c) c <> " ") AndAlso title.Any(AddressOf Char.IsDigit) Then title = Nothing
            Dim ws As New BeeMp3Source("http://beemp3.com/download.php" & s.Between("href=""download.php", """", False))
            ws.Name = title
            ws.Title = ringtoneTitle
            ws.Artist = artist
            ws.Album = ExtractBetween(s, "&st=album"">", "<")
            ws.Year = ExtractBetween(s, "Year: <span>", "<")
            ws.Duration = ExtractLength(s, "Duration: <span>", "<")
            ws.Host = ExtractBetween(s, "Domain: <a target=""_blank""  rel=""nofollow"" href=""http://", """")
            Dim b As String = s.GetBetween("Bitrate: <span>", "</", True)
            If b IsNot Nothing Then
                ' Bitrates end up as kbps numbers: "128000" loses its trailing three zeros to
                ' become "128", and "128 Kbps" drops the suffix. If the result still is not a
                ' number, TryParse leaves Bitrate at 0.
                If b.EndsWith("000") Then b = b.Substring(0, b.Length - 3)
                b = b.Replace(" Kbps", String.Empty)
                Integer.TryParse(b, ws.Bitrate)
            End If
            Add(ws, False)
        Next s


    End Sub
End Class
