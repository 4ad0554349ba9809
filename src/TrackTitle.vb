''' <summary>
''' Turns a track's name into a sorted set of distinct words and picks up to seven "title words"
''' that are not part of the artist's name, then scores those words against the artist view's tag
''' data. The artist words to exclude come from the item's Artist field, or else from whichever side
''' of an "x - y" name shares words with the artist. WordsScore is a weighted average of per-word
''' tag scores, minus fixed penalties for remix, cover, live, edit and "vs" tracks.
''' </summary>
Public Class TrackTitle
    Private Shared ReadOnly ConnectorWords() As String = New String() {"feat", "ft", "remix", "rmx", "dj", "vs", "and"}
    Private Shared ReadOnly Separators() As String = New String() {" - ", "-"}

    Public HasStartedPlaying, IsCountedAsPlayed As Boolean
    Public FirstPlayedAt As DateTime?

    Private artistView As ArtistMixView

    Public Sub New(ByVal item As UrlSource, ByVal artist As ArtistMixView)
        Source = item
        Me.artistView = artist
        Dim artistWords() As String = artist.ArtistNameWords()
        Dim excludedWords() As String = Nothing

        If item.Artist IsNot Nothing Then
            excludedWords = TextTokenizer.GetDistinctWords(item.Artist)
        Else
            ' " - " is listed first so it is tried before a bare "-"; only names that split into
            ' exactly two pieces are examined.
            Dim parts() As String = item.Name.Split(Separators, StringSplitOptions.None)
            If parts.Count = 2 Then

                Dim firstWords() As String = TextTokenizer.GetDistinctWords(parts(0)), secondWords() As String = TextTokenizer.GetDistinctWords(parts(1))

                Dim firstMatches As Int32 = firstWords.Intersect(artistWords).Count, secondMatches As Int32 = secondWords.Intersect(artistWords).Count

                ' A side is taken as the artist credit only when it alone shares words with the
                ' artist; if both sides match, or neither does, nothing extra is excluded.
                If firstMatches > 0 AndAlso secondMatches = 0 Then
                    excludedWords = firstWords
                ElseIf firstMatches = 0 AndAlso secondMatches > 0 Then
                    excludedWords = secondWords
                End If

                ' A side with at least four words that are not connector words is too long to
                ' count as an artist credit, so it is not excluded.
                If excludedWords IsNot Nothing AndAlso excludedWords.Count >= 4 AndAlso excludedWords.Except(ConnectorWords).Count >= 4 Then excludedWords = Nothing

            End If
        End If

        Dim sortedWords() As String = TextTokenizer.GetDistinctWords(item.Name)

        ' Sorting makes Take(7) keep the alphabetically first title words, and it gives
        ' JoinedWords the same value for any two names with the same word set.
        Array.Sort(sortedWords)
        Words = sortedWords
        JoinedWords = String.Join("|", Words)

        TitleWords = sortedWords.Where(Function(word As String)
                                           If artistWords.Contains(word) Then Return False
                                           If excludedWords IsNot Nothing AndAlso excludedWords.Contains(word) Then Return False
                                           Return True
                                       End Function).Take(7).ToList
    End Sub

    Public Function ContainsAnyWord(ByVal candidates() As String) As Boolean
        If candidates Is Nothing Then Return False
        Return candidates.Any(Function(word As String) Words.Contains(word))
    End Function

    Public ReadOnly Source As UrlSource
    Public ReadOnly Property WordsScore() As Double
        Get
            If Not Me.TitleWords.Any Then Return 0

            Dim total As Double = 0
            Dim weightSum As Double = 0

            For Each word As String In Me.TitleWords
                Dim tagWeight As Double = Me.artistView.GetTagWeight(word)
                Dim tagCount As Int32 = Me.artistView.GetTagCount(word)

                Dim weight As Double = 1
                If word = "the" Then weight = 0.4
                If word = "of" Then weight = 0.3
                If word = "mp3" Then weight = 0.1

                ' Frequent tags count for less: weight 12 with count 1 gives 12/7 ≈ 1.71, while
                ' count 0 keeps the full 12.
                Dim wordScore As Double = tagWeight / (6 * tagCount + 1)
                total += wordScore * weight
                weightSum += weight
            Next
            ' weightSum is positive here because TitleWords is not empty and every weight is
            ' greater than zero.
            Dim score As Double = total / weightSum

            If Me.Source.IsRemixOrCover() Then score -= 20
            If Me.Words.Contains("live") Then score -= 5
            If Me.Words.Contains("edit") Then score -= 5
            If Me.Words.Contains("vs") Then score -= 5

            Return score
        End Get
    End Property

    Public ReadOnly JoinedWords As String, Words() As String
    Public ReadOnly TitleWords As List(Of String)
End Class
