Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' An album found on free-albums.net. The search gives only its link; the album's page, read once
''' when it is first needed (Open), gives the names, the cover, the description and the mirrors.
''' </summary>
Public Class Album
    Public ReadOnly Url As String
    Public ReadOnly Id As String
    ''' <summary>True when the album's name holds every query word; trusted albums are listed first.</summary>
    Public ReadOnly IsTrusted As Boolean
    Public Artist, Title, ImageUrl, Nfo As String
    Private _downloadLocations As List(Of DownloadLocation)

    ''' <summary>
    ''' link is http://free-albums.net/album/{Id}/{Artist}-{Title}.html, spaces written as
    ''' underscores. A relative or malformed link throws UriFormatException.
    ''' </summary>
    Public Sub New(link As String, queryWords As String())
        Dim address As New Uri(link)
        Url = address.AbsoluteUri
        Dim segments = address.AbsolutePath.Split("/"c)
        Id = segments(segments.Length - 2)
        ' Until the page is read, the artist and the title come from the link's file name.
        Dim name = Uri.UnescapeDataString(IO.Path.GetFileNameWithoutExtension(segments.Last())).Replace("_", " ")
        Dim dash = name.IndexOf("-"c)
        Artist = If(dash < 0, String.Empty, name.Substring(0, dash))
        Title = name.Substring(dash + 1)
        IsTrusted = TextTokenizer.ContainsAllWords(name, queryWords)
    End Sub

    Public ReadOnly Property FullName As String
        Get
            Return Artist & " - " & Title
        End Get
    End Property

    ''' <summary>The mirrors listed on the album's page; the page is read on first use.</summary>
    Public ReadOnly Property DownloadLocations As List(Of DownloadLocation)
        Get
            If _downloadLocations Is Nothing Then ReadPage()
            Return _downloadLocations
        End Get
    End Property

    ''' <summary>
    ''' The page holds &lt;span class="artist"&gt;, &lt;span class="album"&gt;, optionally
    ''' &lt;img id="cover" src="..."&gt; and &lt;pre class="nfo"&gt;, and one &lt;li class="mirror"&gt;
    ''' per mirror.
    ''' </summary>
    Private Sub ReadPage()
        Dim page As New ExtractedValue(Http.GetString(Url, False, "iso-8859-1"))
        Artist = Http.GetStringWithoutEntites(page.GetBetween("<span class=""artist"">", "</span>", False))
        Title = Http.GetStringWithoutEntites(page.GetBetween("<span class=""album"">", "</span>", False))
        ImageUrl = Http.GetStringWithoutEntites(page.GetBetween("<img id=""cover"" src=""", """", True))
        Nfo = Http.GetStringWithoutEntites(page.GetBetween("<pre class=""nfo"">", "</pre>", True))
        ' The description box needs CRLF line breaks.
        If Nfo IsNot Nothing Then Nfo = Regex.Replace(Nfo, "\r?\n", vbCrLf)
        _downloadLocations = New HtmlChunker(page, "<li class=""mirror""", "</li>").Select(Function(mirror) New DownloadLocation(mirror)).ToList()
    End Sub

    ''' <summary>The row AlbumsSearchView lists: the album's name with the "album" image.</summary>
    Public Function CreateListItem() As ListViewItem
        Return New ListViewItem(FullName, "album") With {.Tag = Me}
    End Function

    ''' <summary>Reads the album's page under a progress dialog the first time, then shows the album.</summary>
    Public Sub Open(owner As IWin32Window)
        If _downloadLocations Is Nothing Then
            Dim reading As New FunctionOperation(Of List(Of DownloadLocation))(Function() DownloadLocations)
            ProgressDialog.ShowProgress(StringResources.PleaseWaitLabel, reading, owner)
            If reading.HasError() Then Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.GetAlbumDataError, reading.GetError(), owner)
            ' Cancelled or failed: nothing is shown.
            If Not reading.IsSucceeded() Then Return
        End If
        If DownloadLocations.Count = 0 Then
            MessageBox.Show(owner, StringResources.FullAlbumNoDownloadLinks, FullName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Using form As New FullAlbumForm(Me)
            form.ShowDialog(owner)
        End Using
    End Sub

    Public Sub ViewPage()
        ShellLauncher.OpenInBrowser(Url)
    End Sub

    Public Sub OpenProviderPage()
        ShellLauncher.OpenInBrowser("http://free-albums.net/")
    End Sub
End Class

''' <summary>
''' One mirror on an album's page: its &lt;span class="name"&gt;, a link to download.php?Id={Id},
''' one link to download{N}.php?Id={Id} for each further part, and &lt;span class="password"&gt;
''' when the archive has one.
''' </summary>
Public Class DownloadLocation
    Public ReadOnly DisplayName, Id, Password As String
    Public ReadOnly PartCount As Integer

    Public Sub New(mirror As ExtractedValue)
        Id = mirror.GetBetween("download.php?Id=", """", False)
        DisplayName = Http.GetStringWithoutEntites(mirror.GetBetween("<span class=""name"">", "</span>", False))
        PartCount = Regex.Matches(mirror, "\.php\?Id=").Count
        Password = Http.GetStringWithoutEntites(mirror.GetBetween("<span class=""password"">", "</span>", True))
    End Sub

    ''' <summary>
    ''' Follows a download[N].php link to the file's address: the redirect's Location, or else the
    ''' first link on the page it answers with.
    ''' </summary>
    Public Shared Function ResolveDownloadUrl(url As String) As String
        Dim request = Http.CreateRequest(url, False)
        request.AllowAutoRedirect = False
        Using response = request.GetResponse()
            Dim location = response.Headers(HttpResponseHeader.Location)
            If location IsNot Nothing Then Return New Uri(New Uri(url), location).AbsoluteUri
            Using reader As New IO.StreamReader(response.GetResponseStream(), Text.Encoding.GetEncoding("iso-8859-1"))
                Return Http.GetStringWithoutEntites(HtmlSlicer.GetBetween(reader.ReadToEnd(), "href=""", """", False))
            End Using
        End Using
    End Function
End Class
