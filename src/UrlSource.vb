Imports System.IO

''' <summary>
''' A song found at an address. Engines that only know a page give a resolver, which turns the
''' page into the song's address once, when it is first needed.
''' </summary>
Public Class UrlSource
    Inherits SearchResult

    ''' <summary>
    ''' The address the engine gave: the song itself, or a page when a resolver is set.
    ''' </summary>
    Private ReadOnly _url As String
    Private ReadOnly _resolver As Func(Of String, String)
    ''' <summary>
    ''' Cache of the resolver's answer; a resolver that returns Nothing is asked again on the next
    ''' call.
    ''' </summary>
    Private _resolvedUrl As String
    Private _subTitle As String

    Public Artist As String
    Public Title As String
    Public Album As String
    Public Year As String
    Public Song As String
    ''' <summary>
    ''' Set from the address in the constructor; Nothing when the address is not absolute.
    ''' </summary>
    Public Host As String
    Public Property Duration As TimeSpan
    Public Property Bitrate As Integer
    Public Property FileSize As Long

    Public Sub New(url As String)
        Me.New(url, Nothing)
    End Sub

    Public Sub New(url As String, resolver As Func(Of String, String))
        _url = url
        _resolver = resolver
        Host = ExtractHost(url)
    End Sub

    ''' <summary>
    ''' The order of choice is an explicit name, then "Artist - title", then the title alone, then
    ''' the address's file name.
    ''' </summary>
    Public Overrides Property Name As String
        Get
            If MyBase.Name IsNot Nothing Then Return MyBase.Name
            ' Song is used only when Title is Nothing, so an empty Title hides Song and falls
            ' through to the file name.
            Dim songTitle = If(Title, Song)
            If Not String.IsNullOrEmpty(Artist) AndAlso Not String.IsNullOrEmpty(songTitle) Then Return Artist & " - " & songTitle
            If Not String.IsNullOrEmpty(songTitle) Then Return songTitle
            Return Path.GetFileNameWithoutExtension(Uri.UnescapeDataString(New Uri(_url).AbsolutePath))
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    Public Shared Function ExtractHost(url As String) As String
        Dim uri As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, uri) Then Return uri.Host
        Return Nothing
    End Function

    Public Sub SetSubTitle(text As String)
        _subTitle = text
    End Sub

    Public Function HasNoResolver() As Boolean
        Return _resolver Is Nothing
    End Function

    ''' <summary>True when the song's address is known without asking the site again.</summary>
    Public ReadOnly Property IsDirectUrl As Boolean
        Get
            Return _resolver Is Nothing OrElse _resolvedUrl IsNot Nothing
        End Get
    End Property

    Public Function IsUnsupportedHost() As Boolean
        Return Bootstrap.Settings.MatchesInstantFix(Host)
    End Function

    Public Function IsRemixOrCover() As Boolean
        ' Whole tokens of the chosen Name are compared, not substrings.
        Dim words = TextTokenizer.SplitWords(Name)
        Return words.Contains("remix") OrElse words.Contains("rmx") OrElse words.Contains("cover")
    End Function

    Public Overridable Overloads Function ResolveUrl() As String
        If _resolver Is Nothing Then Return _url
        If _resolvedUrl Is Nothing Then _resolvedUrl = _resolver(_url)
        Return _resolvedUrl
    End Function

    ''' <summary>
    ''' Callers with a window always go through PromptForUrl, which subclasses may replace.
    ''' </summary>
    Public Overloads Overrides Function ResolveUrl(owner As IWin32Window) As String
        Return PromptForUrl(owner)
    End Function

    ''' <summary>Resolves with a progress dialog; Nothing when it was cancelled or failed.</summary>
    Protected Overridable Function PromptForUrl(owner As IWin32Window) As String
        ' A known address skips the dialog entirely.
        If IsDirectUrl Then Return ResolveUrl()
        ' The lambda calls the parameterless overload, so a success is cached and later calls no
        ' longer prompt.
        Dim operation As New FunctionOperation(Of String)(Function() ResolveUrl())
        ProgressDialog.ShowProgress(StringResources.RetrievingFullUrl, operation, owner)
        If operation.HasError() Then Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.GetSongFullUrlError, operation.GetError(), owner)
        ' Every outcome that is not a success returns Nothing; only one with an error is reported
        ' first.
        Return If(operation.IsSucceeded(), operation.GetResult(), Nothing)
    End Function

    Public Overridable ReadOnly Property SupportsDownload As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>Saves the song where the user chooses, or hands it to the chosen download manager.</summary>
    Public Overridable Sub Download(owner As IWin32Window)
        Dim url = ResolveUrl(owner)
        If url Is Nothing Then Return
        ' A manager is chosen only when its name equals the setting and it exists. It receives the
        ' resolved address directly, while the file and player paths pass through StreamingProxy.
        Dim manager = DownloadItem.GetDownloadManagers().FirstOrDefault(Function(m) m.Name = Bootstrap.Settings.DownloadManager AndAlso m.Exists)
        If manager IsNot Nothing Then
            manager.Download(url, Name)
            Return
        End If
        Dim file As String = Nothing
        ' The suggested file name is Name with ".mp3"; a result of 0 ends the download without
        ' saving or logging.
        If SaveDialogHelper.ShowSaveDialog(Name & ".mp3", file, "MP3|*.mp3", 1, owner) = 0 Then Return
        Bootstrap.WriteLog("Download: " & Name & " from " & url)
        Dim handle As New DownloadHandle(New FileDownloader(StreamingProxy.ResolveStreamUrl(Name, url), file), owner)
    End Sub

    Public Overridable Sub PlayInPreferredPlayer(owner As IWin32Window)
        Dim url = ResolveUrl(owner)
        If url Is Nothing Then Return
        ShellLauncher.OpenWithPreferredPlayer(StreamingProxy.ResolveStreamUrl(Name, url))
    End Sub

    ''' <summary>
    ''' CanPreview and CanCopyURL both follow SupportsDownload, so a subclass that turns downloads
    ''' off loses both, while CanPlay stays True.
    ''' </summary>
    Public Overrides ReadOnly Property CanPreview As Boolean
        Get
            Return SupportsDownload
        End Get
    End Property

    Public Overrides ReadOnly Property CanPlay As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanCopyURL As Boolean
        Get
            Return SupportsDownload
        End Get
    End Property

    ''' <summary>
    ''' Preview is the same as Download.
    ''' </summary>
    Public Overrides Sub Preview(owner As IWin32Window)
        Download(owner)
    End Sub

    Public Overrides Sub Play(owner As IWin32Window)
        PlayInPreferredPlayer(owner)
    End Sub

    Public Overrides Sub Enqueue(changes As ItemChanges)
        changes.Enqueue(Me)
    End Sub

    Public Overrides ReadOnly Property RawURL As String
        Get
            Return _url
        End Get
    End Property

    Public Overrides Function GetToolTip() As String
        Return FormatLine(Name) & FormatLine(_subTitle) & FormatField("Artist", Artist) & FormatField("Album", Album) & FormatField("Year", Year) & FormatField("Host", Host)
    End Function

    Protected Overrides Sub ConfigureListItem(item As ListViewItem)
        ' A zero duration shows blank. 3723 seconds shows "1:02:03", and 185 seconds shows "3:05".
        item.SubItems.Add(If(Duration.Ticks = 0, String.Empty, Duration.ToString(If(Duration.TotalHours >= 1, "h\:mm\:ss", "m\:ss"))))
        item.SubItems.Add(If(Bitrate = 0, String.Empty, Bitrate & " kbps"))
        item.SubItems.Add(If(FileSize = 0, String.Empty, ByteSize.Format(FileSize, "0.0", ByteSize.Unit.Auto)))
    End Sub
End Class

''' <summary>A BeeMp3 download page.</summary>
Public Class BeeMp3Source
    Inherits UrlSource

    ''' <summary>
    ''' No resolver is passed, so IsDirectUrl is True and the address is used as given.
    ''' </summary>
    Public Sub New(url As String)
        MyBase.New(url)
    End Sub
End Class

''' <summary>A TopinWeb (Audiodump) link.</summary>
Public Class P3pSource
    Inherits UrlSource

    ''' <summary>
    ''' No resolver is passed, so IsDirectUrl is True and the address is used as given.
    ''' </summary>
    Public Sub New(url As String)
        MyBase.New(url)
    End Sub
End Class
