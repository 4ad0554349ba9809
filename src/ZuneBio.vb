''' <summary>
''' Searches the Zune social site for an artist and scrapes an image address and summary text from
''' the results page into a ZuneArtistInfo. A single call fetches the page, cuts it down to the
''' artists section, and then extracts both fields from what remains.
''' </summary>
Public Class ZuneArtistSearch

    Private Shared ReadOnly zuneId As String = "Zune-1"

    Public Shared Function FindArtist(ByVal artistName As String) As ZuneArtistInfo
        ' If it is an invalid site, throw the appropiate
        If Bootstrap.Settings.ContainsInstantFix(zuneId) Then Throw New NotSupportedException

        Dim sourceCode As String

        ' Escaping keeps spaces or ampersands in the name from breaking the query string.
        sourceCode = Http.GetString("http://social.zune.net/search.aspx?keyword=" & Uri.EscapeDataString(artistName), False, Nothing)

        Dim bio As New ZuneArtistInfo
        ' Dropping everything before the artists heading makes both searches below match the first
        ' artist result rather than earlier page content.
        sourceCode = HtmlSlicer.After(sourceCode, "<h2>artists</h2>", False).AsString

        ' Search image
        bio.ImageUrl = "http://image.catalog.zune.net" & HtmlSlicer.GetBetween(sourceCode, " src=""http://image.catalog.zune.net", """", False)
        bio.Summary = Http.GetStringWithoutEntites(HtmlSlicer.GetBetween(sourceCode, "<div class=""Detail"" style=""margin-top:3px; overflow:hidden;"">", "</div>", False)).Trim

        Return bio

    End Function

End Class

Public Class ZuneArtistInfo
    Public Summary As String
    Public ImageUrl As String ' Photo
End Class
