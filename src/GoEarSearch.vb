' Searches goear.com and adds each result item as a UrlSource whose audio address is resolved
' later through GetSongUrl. Results are cut from the results list into "<li" chunks. When
' resolved, the song ID from the page URL is sent to a tracker page and that page's path attribute
' is returned.
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

<Engine("GoEar.com-6", "GoEar.com", False)>
Public Class GoEarSearch
    Inherits SearchProvider

    Protected Overrides Sub Search()

        Dim s As String = Http.GetString("http://www.goear.com/search/" & Uri.EscapeDataString(Me.Query) & "/", True, Nothing)
        For Each song In New HtmlChunker(HtmlSlicer.GetBetween(s, "<ol id=""results"">", "</ol>", False), "<li")

            ' The chunk holding the "Next >>" pager link is not a song and is skipped.
            If song.Contains("Next >></font>") Then Continue For
            Dim artist As String = song.GetBetween("<span class=""group"">", "</span>", False)
            Dim name As String = song.GetBetween("<span class=""song"">", "</span>", False)
            Add(New UrlSource("http://www.goear.com/" & song.GetBetween("href=""", """", False), AddressOf GetSongUrl) With {.Artist = artist, .Title = name}, False)

        Next song

    End Sub


    Private Function GetSongUrl(ByVal url As String) As String
        Try
            ' Any exception from this first attempt triggers exactly one retry, and the retry's
            ' exception is not caught here.
            Return GetSongUrl(url, 1)
        Catch ex As Exception
            Return GetSongUrl(url, 2)
        End Try
    End Function


    Private Function GetSongUrl(ByVal url As String, ByVal TrialNumber As Integer) As String
        Try
            Dim songID As String = HtmlSlicer.GetBetween(url, "listen/", "/", False)
            Return HtmlSlicer.GetBetween(Http.GetString("http://www.goear.com/tracker758.php?f=" & songID, True, Nothing), "path=""", """", False)

        Catch ex1 As Exception
            ' The trial number is attached to the rethrown exception, so a failure shows which
            ' attempt produced it.
            Throw ExceptionFactory.WithData(ex1, "TrialNumber: " & TrialNumber)
        End Try

    End Function
End Class
