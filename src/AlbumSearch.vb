''' <summary>
''' Searches an album site for a query and turns each result row into an Album, kept in the Albums
''' list. The constructor splits the query into words and hands DoSearch to the base as its work
''' action, and Execute calls the base's Start. DoSearch gets filtered rows from GetSearchResults,
''' builds one Album per distinct link, then puts trusted albums first.
''' </summary>
Public Class AlbumSearch
    Inherits SearchBase

    Private _Query As String
    Private _Words As String()
    Private _Albums As New List(Of Album)

    Public Shared ReadOnly CollectionTag As String = "Full-Albums-7"

    Public ReadOnly Property Albums As List(Of Album)
        Get
            Return _Albums
        End Get
    End Property

    Public Sub New(ByVal query As String)
        _Query = query
        ' These words are passed to every Album built in DoSearch.
        _Words = TextTokenizer.SplitWords(_Query)
        MyBase.DoWorkAction = AddressOf DoSearch
    End Sub

#Region "Built in search"
    Private Function GetSearchResults(ByVal query As String) As List(Of ExtractedValue)
        Dim html As String
        Try
            html = Http.GetString("http://free-albums.net/index.php?search=" & Uri.EscapeDataString(query), False, "iso-8859-1")
        Catch ex As Exception
            If Http.IsInternetAvailable() Then Throw New Exception("Unable to connect to Free-Albums.net. The site may be temporarily unavailable. " & ex.Message, ex)
            Throw New Exception("Unable to get search results. Please check your Internet connection. " & ex.Message, ex)
        End Try

        ' Splits the page into chunks that each begin at a result-row marker, and drops chunks
        ' containing either excluded marker.
        Dim results = New HtmlChunker(html, "<tr><td bgcolor").Where(Function(i) Not i.Contains("mp3-find.com") AndAlso Not i.Contains("orange>")).ToList()

        If results.Count > 0 Then Return results

        ' There are no results. Check for errors.
        Dim htmlmin = html.ToLowerInvariant()
        ' With no rows, the lowercased page is checked for outage wording, so an error page is
        ' reported as a site problem rather than as an empty result.
        If htmlmin.Contains("database") OrElse htmlmin.Contains("temporarily") OrElse htmlmin.Contains("check back soon") OrElse htmlmin.Contains("maintenance") OrElse htmlmin.Contains("is down") Then Throw New Exception("Free-Albums.net is experiencing technical problems.")

        ' If neither of the page's own markers is present, the page is not a recognised results
        ' page; otherwise an empty list means the search found nothing.
        If Not html.Contains("<option>Albums</option>") AndAlso Not html.Contains("Copyright FREE-ALBUMS.NET") Then Throw New Exception("Unable to get search results. Free-Albums.net may be unavailable.")
        Return results
    End Function

    Private Sub DoSearch()
        Dim results = GetSearchResults(_Query)

        For Each result In results
            Dim link As String = result.GetBetween("href=""", """", False)

            ' A link already in the list is skipped, so repeated rows give one album; a link that
            ' makes the Album constructor throw UriFormatException is dropped silently.
            If _Albums.TrueForAll(Function(a) a.Url <> link) Then
                Try
                    _Albums.Add(New Album(link, _Words))
                Catch ex As UriFormatException
                End Try
            End If
        Next

        Dim Trusted = From t In _Albums Where t.IsTrusted
        Dim Untrusted = From t In _Albums Where Not t.IsTrusted
        ' Reorders into trusted albums first, each group keeping its original order, e.g. U1,T1,U2
        ' becomes T1,U1,U2.
        _Albums = Trusted.Concat(Untrusted).ToList()
    End Sub
#End Region

    Public Overrides Sub Execute()
        Start()
    End Sub
End Class
