Imports System.Net
Imports System.Text

<Engine("Audiodump.com-4", "Audiodump.com", False)>
Public Class TopinWebSearch
    Inherits SearchProvider

    Shared DecorativeSymbols() As String = {"•", "~", "ღ", "ι", "ܓ"}

    Protected Overrides Sub Search()

        Dim url As String = "http://www.topinweb.com/search.php?p=1&q=" & Uri.EscapeDataString(Me.QueryNoAccents)
        Dim s As String = Nothing
        Dim trials As Integer = 3
        Do
            Try
                s = Http.GetString(url, False, Nothing)
                Exit Do
            Catch ex As WebException When DirectCast(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.InternalServerError
                trials -= 1
                If trials = 0 Then Throw
            End Try
        Loop


        Dim d As New HtmlChunker(s, "<a ")

        Dim dups As New List(Of String)
        Dim sb As New StringBuilder(200)

        For Each u In d

            ' This ends the whole search, not just the current result.
            If u.Contains("Content-Type: text/html") Then
                Exit Sub
            End If

            Dim m As String = u.GetBetween("href=""", """", True)
            If m Is Nothing Then Continue For
            If Not m.StartsWith("http://") Then
                If m.StartsWith("/") Then
                    m = "http://www.topinweb.com" & m
                Else
                    m = "http://www.topinweb.com/" & m
                End If
            End If

            Dim length As TimeSpan = ExtractLength(u, "</a> (", ")")
            If length.Ticks = 0 Then Continue For

            Dim title As String = Http.GetStringWithoutEntites(u.GetBetween(""">", "</a>", False))
            title = RemoveDecorativeSymbols(title, sb)

            Dim words() As String = TextTokenizer.SplitWords(title)
            Array.Sort(words)

            ' Sorting the words makes the key order-independent. For example, words {"Song","B"}
            ' at 200 seconds give "B;Song200" in either order, so only the first such link is
            ' added.
            Dim final As String = String.Join(";", words) & length.TotalSeconds.ToString()
            If dups.Contains(final) Then Continue For
            dups.Add(final)


            Dim s1 As New P3pSource(m)
            s1.Name = title.Trim()
            s1.Duration = length


            Me.Add(s1, False)


        Next u


    End Sub

    ''' <summary>
    ''' Drops every OtherSymbol character, then the DecorativeSymbols strings. sb is cleared first so one builder
    ''' serves every title in a search.
    ''' </summary>
    Private Shared Function RemoveDecorativeSymbols(ByVal s As String, ByVal sb As StringBuilder) As String
        sb.Length = 0
        For i As Integer = 0 To s.Length - 1
            Dim ch As Char = s(i)
            If Char.GetUnicodeCategory(ch) <> Globalization.UnicodeCategory.OtherSymbol Then
                sb.Append(ch)
            End If
        Next i
        Return HtmlSlicer.ReplaceAny(sb.ToString(), True, DecorativeSymbols)
    End Function
End Class
