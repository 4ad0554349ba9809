Imports System.Net

<Engine("Tagoo.ru-1", "Tagoo.ru", False)>
Public Class TagooSearch
    Inherits SearchProvider

    Protected _webClient As New WebClient

    Protected Overrides Sub Search()

        Dim spl As HtmlChunker = Http.GetChunks( _
        "http://tagoo.ru/en/search.php?for=audio&search=" & Uri.EscapeDataString(Me.Query), _
        "play_id=""", False, Nothing)

        For Each lol In spl

            ' The fileinfo text holds year, bitrate, length and size, each cut out by its
            ' neighbouring text, e.g. bitrate between ", " and " Kbps".
            Dim rx = lol.Between("fileinfo"">", "<", False)

            Add(New UrlSource("http://" & lol.GetBetween("href=""http://", """", False)) With {.Title = Http.GetStringWithoutEntites(lol.GetBetween("sp_download"">", "</a>", False)), .Artist = Http.GetStringWithoutEntites(lol.GetBetween("taginfo_artist"" title=""", """", True)), .Album = Http.GetStringWithoutEntites(lol.GetBetween("album=on"" title=""", """", True)), .Year = rx.GetBetween("Year: ", " ", True), .Bitrate = ExtractBitrate(rx, ", ", " Kbps"), .Duration = ExtractLength(rx, "b, ", ", "), .FileSize = ExtractFilesize(rx, "bps, ", ",", True)}, False)
        Next lol

    End Sub

End Class
