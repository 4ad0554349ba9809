Public Class AmazonResolver

    Public Shared DefaultId As String = "Amazon.com-1"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Searches Amazon's digital music listing and follows the first media link. It returns the
    ''' unescaped text from after "&amp;URL=" to the end of that page; a page without it throws.
    ''' </summary>
    Public Shared Function ResolveDownloadUrl(ByVal operation As FunctionOperation(Of String), ByVal query As String) As String
        Dim mediaUrl As String
        Dim page As String
        page = Http.GetString("http://www.amazon.com/s/ref=nb_ss?url=search-alias%3Ddigital-music&field-keywords=" + System.Uri.EscapeDataString(query), False, Nothing)
        mediaUrl = "http://www.amazon.com/gp/dmusic/media" + HtmlSlicer.GetBetween(page, "<a href=""/gp/dmusic/media", """", False)
        ' Checked between the two downloads, so a cancel skips the second request.
        If operation.IsCancellationRequested() Then
            Throw CancellationErrors.CanceledError
        End If
        page = Http.GetString(mediaUrl, False, Nothing)
        Return Uri.UnescapeDataString(HtmlSlicer.After(page, "&URL=", False))
    End Function

End Class
