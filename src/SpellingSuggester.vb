''' <summary>
''' Looks up a corrected spelling for a search query by fetching a Google results page and then a
''' Bing page, checking fixed English marker phrases on each in turn. The first marker found wins.
''' Its link text is stripped of bold, italic and strong tags and HTML entities, then trimmed.
''' Queries starting with "http:" are skipped, and Nothing means no suggestion was found.
''' </summary>
Public Class SpellingSuggester

    Public Shared Function GetSpellingSuggestion(q As String) As String
        If q.StartsWith("http:") Then Return Nothing

        ' hl=en here, and setmkt=en-us below, keep the result pages in English so the marker
        ' phrases can match.
        Dim googlePage = Http.GetString("http://www.google.com/search?q=" & Uri.EscapeDataString(q) & "&hl=en", False, Nothing)
        Dim showingResults = HtmlSlicer.BetweenValue(googlePage, "Showing results for </span>", "</p>", True)
        If showingResults IsNot Nothing Then
            Return CleanCorrect(showingResults.After("spell", False).Between(">", "</a>", False))
        End If

        Dim didYouMean = HtmlSlicer.BetweenValue(googlePage, "Did you mean: </span>", "</div>", True)
        If didYouMean IsNot Nothing Then
            Return CleanCorrect(didYouMean.After("spell", False).Between(">", "</a>", False))
        End If

        Dim bingPage = Http.GetString("http://www.bing.com/search?setmkt=en-us&q=" & Uri.EscapeDataString(q), False, Nothing)

        ' Later markers leave out their first letter, as in "ncluding" and "howing", so a
        ' capitalized and a lower-case first letter both match.
        Dim bingSuggestion = HtmlSlicer.BetweenValue(bingPage, "Were you looking for", "</a>", True)
        If bingSuggestion IsNot Nothing Then
            ' The suggestion is the text after the end of the anchor's opening tag, up to the
            ' closing tag that ended the slice.
            Return CleanCorrect(bingSuggestion.After(""">", False).AsString)
        End If

        bingSuggestion = HtmlSlicer.BetweenValue(bingPage, "ncluding results for", "</a>", True)
        If bingSuggestion IsNot Nothing Then
            Return CleanCorrect(bingSuggestion.After(""">", False).AsString)
        End If

        bingSuggestion = HtmlSlicer.BetweenValue(bingPage, "howing results for", "</a>", True)
        If bingSuggestion IsNot Nothing Then
            Return CleanCorrect(bingSuggestion.After(""">", False).AsString)
        End If

        bingSuggestion = HtmlSlicer.BetweenValue(bingPage, "Do you mean", "</a>", True)
        If bingSuggestion IsNot Nothing Then
            Return CleanCorrect(bingSuggestion.After(""">", False).AsString)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Trim also removes a colon and line breaks left at either end of the scraped text.
    ''' </summary>
    Private Shared Function CleanCorrect(ByVal correct As String) As String
        Dim text() As String = {"<b>", "</b>", "<i>", "</i>", "<strong>", "</strong>"}
        Dim cleaned As String = Http.GetStringWithoutEntites(HtmlSlicer.ReplaceAny(correct, True, text))
        Return cleaned.Trim(" "c, ControlChars.Cr, ControlChars.Lf, ":"c)
    End Function

End Class
