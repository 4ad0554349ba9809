Imports System.Net

<Engine("Tagoo.ru-1", "Tagoo.ru", False)>
Public Class TagooSearch
    Inherits SearchProvider

    Protected _webClient As New WebClient

    Protected Overrides Sub Search()

        ' Fetches the results page for the escaped query and splits it at each play_id=" marker,
        ' so each chunk holds one track.
        Dim spl As HtmlChunker = Http.GetChunks( _
        "http://tagoo.ru/en/search.php?for=audio&search=" & Uri.EscapeDataString(Me.Query), _
        "play_id=""", False, Nothing)

        For Each chunk In spl

            ' The fileinfo text holds year, bitrate, length and size, each cut out by its
            ' neighbouring text, e.g. bitrate between ", " and " Kbps".
            Dim fileInfo = chunk.Between("fileinfo"">", "<", False)

            Add(New UrlSource("http://" & chunk.GetBetween("href=""http://", """", False)) With {.Title = Http.GetStringWithoutEntites(chunk.GetBetween("sp_download"">", "</a>", False)), .Artist = Http.GetStringWithoutEntites(chunk.GetBetween("taginfo_artist"" title=""", """", True)), .Album = Http.GetStringWithoutEntites(chunk.GetBetween("album=on"" title=""", """", True)), .Year = fileInfo.GetBetween("Year: ", " ", True), .Bitrate = ExtractBitrate(fileInfo, ", ", " Kbps"), .Duration = ExtractLength(fileInfo, "b, ", ", "), .FileSize = ExtractFilesize(fileInfo, "bps, ", ",", True)}, False)
        Next chunk

    End Sub

End Class
