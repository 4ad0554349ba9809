' Searches music.soso.com and splits the results at each hover handler, reading each result's
' "@"-separated field list. Field 14 holds the candidate URLs, and fields 0, 2, 4 and 6 give the
' title, album, artist and size.
Imports System.Security.Cryptography

<Engine("Soso.com-3", "Soso.com", False)>
Public Class SosoSearch
    Inherits SearchProvider

    ''' <summary>
    ''' Holds the links this instance has added. It persists across Search calls, so a link found in
    ''' an earlier search is not added again.
    ''' </summary>
    Private already As New List(Of String)

    Protected Overrides Sub Search()
        Dim spl As HtmlChunker = Http.GetChunks("http://cgi.music.soso.com/fcgi-bin/m.q?w=" & Uri.EscapeDataString(Me.QueryNoAccents) & "&p=1&t=1", "onmouseover=""soso.ie6hover(", False, Nothing)
        For Each t In spl
            Dim s() As String = t.GetBetween("@@", ">", False).Split("@"c)
            Dim links = New HtmlChunker(s(14), "http://", ";")

            Dim link As String = Nothing
            ' The first candidate that is not a .wma file and whose host does not match
            ' MatchesInstantFix is taken as the link.
            For Each v In links

                Dim absuri = "http://" & v.AsString
                If absuri.EndsWith(".wma") Then Continue For
                Dim h = UrlSource.ExtractHost(absuri)
                If Bootstrap.Settings.MatchesInstantFix(h) Then Continue For
                link = absuri
                Exit For


            Next v

            If link Is Nothing Then Continue For
            If already.Contains(link) Then Continue For
            already.Add(link)


            If link.Contains("@") Then Continue For
            Dim source As New UrlSource(link)
            source.Title = s(0)
            source.Album = s(2)
            source.Artist = s(4)
            ' An empty size field gives 0; any other text is converted with CInt.
            source.FileSize = If(s(6) = String.Empty, 0, CInt(s(6)))
            Add(source, False)

        Next t

    End Sub
End Class
