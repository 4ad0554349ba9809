''' <summary>
''' Fetches YouTube's music-category results page as UTF-8 and splits the region between search-main
''' and search-footer-box at each " *sr" marker. For each result's watch link it adds a
''' PreviewableResult, named by the title attribute after its h3, with entities decoded and bold
''' tags removed.
''' </summary>
<Engine("YouTubeSearch-4", "YouTube (music)", False)>
Public Class YouTubeSearch
    Inherits SearchProvider

    Protected Overrides Sub Search()
        Dim s As String = Http.GetString("http://www.youtube.com/results?search_category=10&search_query=" & Uri.EscapeDataString(Me.Query) & "&search_type=videos&suggested_categories=10%2C1&uni=3", False, "UTF-8")

        Dim d As New HtmlChunker(HtmlSlicer.GetBetween(s, "search-main", "search-footer-box", False), " *sr")


        For Each g In d
            Dim name As String = HtmlSlicer.ReplaceAny(Http.GetStringWithoutEntites(g.After("<h3", False).GetBetween("title=""", """", False)), False, New String() {"<b>", "</b>"})
            Dim ur As String = g.GetBetween("/watch", """", True)
            ' Results with no /watch link, or one containing "encrypt", are skipped. The kept path
            ' is entity-decoded, so &amp; becomes &.
            If ur Is Nothing Then Continue For
            If ur.Contains("encrypt") Then Continue For
            Dim res As New PreviewableResult("http://www.youtube.com/watch" & Http.GetStringWithoutEntites(ur))
            res.SetName(name)
            Add(res, False)
        Next


    End Sub
End Class
