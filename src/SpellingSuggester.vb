''' <summary>
''' Gets a corrected spelling for a query by reading web search result pages.
''' </summary>
Public Class SpellingSuggester

    Public Shared Function GetSpellingSuggestion(q As String) As String
        ' URL queries are not sent.
        If q.StartsWith("http:") Then Return Nothing

        ' Google is tried first, with its two phrasings, before falling back to Bing.
        Dim s = Http.GetString("http://www.google.com/search?q=" & Uri.EscapeDataString(q) & "&hl=en", False, Nothing)
        Dim r2 = HtmlSlicer.BetweenValue(s, "Showing results for </span>", "</p>", True)
        If r2 IsNot Nothing Then
            Return CleanCorrect(r2.After("spell", False).Between(">", "</a>", False))
        End If

        Dim r3 = HtmlSlicer.BetweenValue(s, "Did you mean: </span>", "</div>", True)
        If r3 IsNot Nothing Then
            Return CleanCorrect(r3.After("spell", False).Between(">", "</a>", False))
        End If

        Dim initial_s = Http.GetString("http://www.bing.com/search?setmkt=en-us&q=" & Uri.EscapeDataString(q), False, Nothing)

        ' Some markers drop their first letter so that either capitalization of it matches.
        Dim r1 = HtmlSlicer.BetweenValue(initial_s, "Were you looking for", "</a>", True)
        If r1 IsNot Nothing Then
            Return CleanCorrect(r1.After(""">", False).AsString)
        End If

        r1 = HtmlSlicer.BetweenValue(initial_s, "ncluding results for", "</a>", True)
        If r1 IsNot Nothing Then
            Return CleanCorrect(r1.After(""">", False).AsString)
        End If

        r1 = HtmlSlicer.BetweenValue(initial_s, "howing results for", "</a>", True)
        If r1 IsNot Nothing Then
            Return CleanCorrect(r1.After(""">", False).AsString)
        End If

        r1 = HtmlSlicer.BetweenValue(initial_s, "Do you mean", "</a>", True)
        If r1 IsNot Nothing Then
            Return CleanCorrect(r1.After(""">", False).AsString)
        End If

        ' Nothing means no suggestion was found on either page.
        Return Nothing
    End Function

    Private Shared Function CleanCorrect(ByVal correct As String) As String
        Dim s As String = correct
        Dim text() As String = {"<b>", "</b>", "<i>", "</i>", "<strong>", "</strong>"}
        ' Bold and italic tags that highlight corrected words are stripped before entities are
        ' decoded. The trim then removes spaces, line breaks and colons left from the label.
        Dim str3 As String = Http.GetStringWithoutEntites(HtmlSlicer.ReplaceAny(s, True, text))
        Return str3.Trim(" "c, ControlChars.Cr, ControlChars.Lf, ":"c)
    End Function

End Class
