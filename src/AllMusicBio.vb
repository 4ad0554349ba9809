''' <summary>
''' Searches Last.fm for an artist and builds an ArtistResult with a summary, image URL, tags and up
''' to four similar artists. SearchArtist fetches the search page and parses the first five result
''' items through ArtistSearchFilter. It keeps only those with a thumbnail and picks the one with
''' the lowest Rank. It then fetches that artist's page for the summary and the similar-artist list.
''' ExcludedNames must be set before ParseResult runs, because IsUsableName reads it for every word.
''' </summary>
Public Class LastFmArtistSearch

    Private Shared ReadOnly allMusicId As String = "LastFm-1"

    Public Shared Function SearchArtist(ByVal artistName As String, ByVal proposedLanguage As String) As ArtistResult

        ' If it is an invalid site, throw the appropiate
        If Bootstrap.Settings.ContainsInstantFix(allMusicId) Then Throw New NotSupportedException

        Dim sourceCode As String = String.Empty

        sourceCode = Http.GetString("http://www.last.fm/search?q=" & Uri.EscapeDataString(artistName) & "&type=artist&setlang=" & proposedLanguage, False, Nothing)

        Dim filter As New ArtistSearchFilter
        filter.ExcludedNames = TextTokenizer.SplitWords(artistName)

        ' Select passes each chunk's position among the first five before Where drops the
        ' imageless ones, so Rank reflects the original search order.
        Dim searchingArtists = New HtmlChunker(HtmlSlicer.GetBetween(sourceCode, "<div id=""artistResults""", "</ul>", False), "<li") _
                               .Take(5) _
                               .Select(AddressOf filter.ParseResult) _
                               .Where(Function(result) Not result.ImageSource Is Nothing)

        Dim results As New List(Of ArtistResult)(searchingArtists)

        Dim best As ArtistResult = results(0)
        Dim bestIndex As Integer = 0
        ' The lowest Rank wins, and a tie keeps the earlier result. For example, result 0 with two
        ' usable words ranks 0+4=4, while result 2 with none ranks 2, so result 2 is chosen.
        For i = 1 To results.Count - 1
            If Not results(i).Rank < best.Rank Then Continue For
            best = results(i)
            bestIndex = i
        Next

        Dim tags As New List(Of String)
        ' The usable words of every kept result listed ahead of the winner become its tags.
        For i = 0 To bestIndex - 1
            tags.AddRange(results(i).FilteredWords)
        Next

        Dim artistUrl As String = "http://www.last.fm/music/" & best.ArtistPath & "?setlang=" & proposedLanguage
        sourceCode = Http.GetString(artistUrl, False, Nothing)

        best.Summary = Http.GetStringWithoutEntites(HtmlSlicer.GetBetween(sourceCode, "<div id=""wikiAbstract"">", "<div class=""wikiOptions"">", False)).Trim
        ' The thumbnail path captured after the 64s size folder is reused under the 252 folder.
        best.ImageUrl = "http://userserve-ak.last.fm/serve/252/" & best.ImageSource
        best.Tags = tags.ToArray
        best.SimilarArtists = New List(Of String)

        Dim similarCount As Integer = 0
        For Each similar In New HtmlChunker(HtmlSlicer.After(sourceCode, "<ul id=""similarArtistsImages""", False).AsString, "class=""overlay""></span></span>", "</a>")

            ' Chunks holding markup are skipped before counting. The counter rises before the
            ' check, so only the first four text chunks can be added, and one that contains "&"
            ' after decoding still uses up a slot.
            If similar.Contains("<") Then
                Continue For
            Else
                similarCount += 1
            End If

            If similarCount >= 5 Then Continue For

            Dim similarText As String = Http.GetStringWithoutEntites(similar.AsString.Trim)

            If similarText.Contains("&") Then Continue For
            best.SimilarArtists.Add(similarText)

        Next

        Return best

    End Function

    Friend Class ArtistSearchFilter

        Public ExcludedNames As String()

        Public Function ParseResult(ByVal chunk As ExtractedValue, ByVal index As Integer) As ArtistResult

            Dim result As New ArtistResult
            result.ArtistPath = chunk.GetBetween("<a href=""/music/", """", False)
            result.DisplayName = Http.GetStringWithoutEntites(chunk.GetBetween("<strong>", "</strong>", False))
            result.Words = TextTokenizer.SplitWords(result.DisplayName)
            result.FilteredWords = result.Words.Where(AddressOf IsUsableName)

            ' Lower is better. Each usable word adds two, so extra words in a name push it down
            ' more than its position in the list does.
            result.Rank = index + result.FilteredWords.Count * 2

            result.ImageSource = chunk.Between("src=""http://userserve-ak.last.fm/serve/64s/", """", True)
            ' The first search item must carry a thumbnail, or parsing stops with an exception.
            If index = 0 AndAlso result.ImageSource Is Nothing Then Throw New Exception
            Return result
        End Function

        Public Function IsUsableName(ByVal word As String) As Boolean

            ' Words of three letters or fewer, words from the searched name (matched
            ' case-sensitively) and the "feat" forms are not usable.
            If word.Length <= 3 Then Return False
            If ExcludedNames.Contains(word) Then Return False

            ' Test for non-band words
            Select Case word
                Case "feat", "featuring", "featured"
                    Return False
            End Select

            Return True
        End Function

    End Class

End Class

Public Class ArtistResult
    Public ArtistPath As String
    Public DisplayName As String
    Public ImageSource As ExtractedValue
    Public Words As String()
    ''' <summary>
    ''' This is lazy, so it is filtered again against ExcludedNames each time it is enumerated.
    ''' </summary>
    Public FilteredWords As IEnumerable(Of String)
    Public Rank As Integer

    Public Summary As String
    Public ImageUrl As String
    Public Tags As String()

    Public SimilarArtists As List(Of String)

End Class
