Public Class ZuneArtistSearch

    Private Shared ReadOnly zuneId As String = "Zune-1"

    Public Shared Function FindArtist(ByVal artistName As String) As ZuneArtistInfo
        ' If it is an invalid site, throw the appropiate
        If Bootstrap.Settings.a(zuneId) Then Throw New NotSupportedException

        Dim sourceCode As String

        sourceCode = Http.a("http://social.zune.net/search.aspx?keyword=" & Uri.EscapeDataString(artistName), False, Nothing)

        Dim bio As New ZuneArtistInfo
        sourceCode = HtmlSlicer.a(sourceCode, "<h2>artists</h2>", False).AsString

        ' Search image
        bio.ImageUrl = "http://image.catalog.zune.net" & HtmlSlicer.a(sourceCode, " src=""http://image.catalog.zune.net", """", False)
        bio.Summary = Http.a(HtmlSlicer.a(sourceCode, "<div class=""Detail"" style=""margin-top:3px; overflow:hidden;"">", "</div>", False)).Trim

        Return bio

    End Function

End Class

Public Class ZuneArtistInfo
    Public Summary As String
    Public ImageUrl As String ' Photo
End Class
