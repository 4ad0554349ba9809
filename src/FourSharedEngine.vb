' Searches 4shared for MP3 files and turns each result row into a streaming entry whose real file
' URL is found later. Search splits the results page into row chunks, keeps rows whose title ends
' in .mp3, and hands ResolveFileUrl to each entry as its resolver. ResolveFileUrl loads the file
' page with a fresh cookie container. It returns a player or og:audio link when the page has one,
' and otherwise polls the matching /get/ page up to three times for a download link and its wait
' time.
Imports System.Net
Imports System.IO

<Engine("4shared-12", "4shared.com", False)> _
Public Class FourSharedEngine
    Inherits SearchProvider
    Public Sub New()
    End Sub

    Protected Overrides Sub Search()
        ' Each chunk starts at a result table row, so per-row fields are sliced without running
        ' into the next result.
        Dim chunks = Http.GetChunks("http://search.4shared.com/q/1/" + System.Uri.EscapeDataString(Me.Query), "<tr valign=""top"" >", False, Nothing)
        For Each chunk As ExtractedValue In chunks
            Dim title = chunk.GetBetween("    title=""", """", False)
            If Not title.EndsWith(".mp3", StringComparison.InvariantCultureIgnoreCase) Then
                Continue For
            End If
            ' The delimiter consumes the leading "http", which is put back here. ResolveFileUrl is
            ' passed along as the resolver rather than called, so searching makes no per-file
            ' requests.
            Dim entry = New StreamingUrlEntry(String.Format("http{0}", chunk.GetBetween("<a href=""http", """", False)), AddressOf ResolveFileUrl)
            entry.Name = title
            entry.SetSubTitle(SearchProvider.ExtractBetween(chunk, "<div class=""fsize"">", "</div>", True))
            Me.Add(entry, False)
        Next
    End Sub

    Private Function ResolveFileUrl(ByVal pageUrl As String) As String
        ' One container is shared by the page request and every /get/ request, so cookies set by
        ' the file page go with the download lookups.
        Dim cookies As New CookieContainer
        Dim request = Http.CreateRequest(pageUrl, False)
        request.CookieContainer = cookies
        Dim page = Http.GetResponseText(request, Nothing)
        Dim str As String
        Dim responseText, getUrl As String

        str = HtmlSlicer.GetBetween(page, "flvLink = '", "'", True)
        If Not str Is Nothing Then Return str
        str = HtmlSlicer.GetBetween(page, "<meta property=""og:audio"" content=""", """", True)
        If Not str Is Nothing Then Return str

        ' The download page is derived by swapping the /file/, /mp3/ or /audio/ segment for /get/
        ' and dropping ?s=1.
        getUrl = pageUrl.Replace("/file/", "/get/").Replace("/mp3/", "/get/").Replace("/audio/", "/get/").Replace("?s=1", String.Empty)
        responseText = Nothing
        ' A hit needs both a link and a nonzero wait. For example, a 20-second delay returns the
        ' link plus ?timeout=20.
        For i = 1 To 3
            Dim getRequest = Http.CreateRequest(getUrl, True)
            getRequest.Referer = pageUrl
            getRequest.CookieContainer = cookies
            responseText = Http.GetResponseText(getRequest, Nothing)
            Dim link = HtmlSlicer.After(responseText, "divDLStart'>", True)
            If link IsNot Nothing Then link = link.Between("href='", "'", False)
            If link Is Nothing Then link = HtmlSlicer.BetweenValue(responseText, "var dl = '", "';", True)
            Dim delay = SearchProvider.ExtractLength(New ExtractedValue(responseText), "downloadDelayTimeSec'>", "<")

            If link IsNot Nothing Then
                If delay.Ticks = 0 Then Throw New InvalidDataException("downloadDelayTimeSec not found for 4Shared link")
                Return link & "?timeout=" + delay.TotalSeconds.ToString()
            End If
        Next
        ' After three misses, the last response text is attached to the exception.
        Throw ExceptionFactory.WithData(New InvalidDataException(), responseText)
    End Function

End Class
