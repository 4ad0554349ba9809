''' <summary>
''' The main window: a search box whose drop-down picks the kind of search, and the view of the
''' current search (songs, albums or an artist mix) below it.
''' </summary>
Public Class HistoryForm

    ''' <summary>
    ''' Shared with every song view this window creates, so one preview panel, status label and stop
    ''' button serve whichever view is current.
    ''' </summary>
    Private ReadOnly Changes As ItemChanges
    Private ReadOnly forYouTubeLink As Boolean
    Private ReadOnly originalTitle As String
    ''' <summary>
    ''' The view inside ContentPanel; ShowView is the only place that sets it.
    ''' </summary>
    Private currentView As Control
    ''' <summary>
    ''' At most one of songSession, albumSearch and mixView is set at a time: ShowView clears all
    ''' three through EndCurrentView, then one search path sets its own. Completion handlers compare
    ''' against these fields to ignore operations that were replaced.
    ''' </summary>
    Private songSession As SearchSession
    Private albumSearch As AlbumSearch
    Private mixView As ArtistMixView
    ''' <summary>
    ''' Can run alongside songSession; it is cancelled and cleared with the view it belongs to.
    ''' </summary>
    Private spellOperation As FunctionOperation(Of String)

    Public Sub New()
        Me.InitializeComponent()
        ' Read after InitializeComponent so it holds the designer's title, which StartSearch puts
        ' after each query.
        Me.originalTitle = Me.Text
        Me.Changes = New ItemChanges(Me.PreviewPanel, Me.PreviewStatusLabel, Me.PreviewStopButton)
        Me.SearchBox.SetPlaceholder(StringResources.SearchBoxDefaultText)
        Me.SearchBox.AccessibleName = StringResources.AccessibleSearchBoxName

        ' The items follow SortOrder, so an item's index is the kind StartSearch is given.
        Me.DidYouMeanPanel.AttachedTextBox = Me.SearchBox
        Me.DidYouMeanPanel.AttachedButton = Me.SearchButton
        Me.DidYouMeanPanel.Items.Add(StringResources.SearchDropdownSingleTracks)
        Me.DidYouMeanPanel.Items.Add(StringResources.SearchDropdownAlbums)
        Me.DidYouMeanPanel.Items.Add(StringResources.SearchDropdownArtist)
        Me.DidYouMeanPanel.Items.Add(StringResources.SearchDropdownAutomatic)
        AddHandler Me.DidYouMeanPanel.ItemSelected, AddressOf Me.DidYouMeanPanel_ItemSelected

        ' An empty position keeps the default placement.
        If Not String.IsNullOrEmpty(Bootstrap.Settings.MainForm_Position) Then
            Me.StartPosition = FormStartPosition.Manual
            Bootstrap.Settings.RestoreFormState(Bootstrap.Settings.MainForm_Position, Me)
        End If
    End Sub

    ''' <summary>
    ''' Opened from the jump list task: the search box gets the focus and a hint.
    ''' </summary>
    Public Sub New(ByVal forYouTubeLink As Boolean)
        ' Chains to the default constructor, so the search box and drop-down are set up before the
        ' flag is stored for the Shown handler.
        Me.New()
        Me.forYouTubeLink = forYouTubeLink
    End Sub

    ''' <summary>
    ''' Exposes the stop item so code outside this form can reach it.
    ''' </summary>
    Public ReadOnly Property StopMixCommand As ToolStripItem
        Get
            Return Me.StopMixMenuItem
        End Get
    End Property

    ''' <summary>
    ''' Called before Show: the window opens over the previous one, one title bar lower and to the
    ''' right.
    ''' </summary>
    Public Sub PlaceAfter(ByVal previous As HistoryForm)
        ' For example, a caption height of 23 and a previous window at (100, 100) place this one
        ' at (123, 123), with the same size.
        Dim offset As Integer = SystemInformation.CaptionHeight
        Me.StartPosition = FormStartPosition.Manual
        Me.Size = previous.Size
        Me.Location = New Point(previous.Left + offset, previous.Top + offset)
    End Sub

    <DebuggerStepThrough()>
    Protected Overrides Sub DefWndProc(ByRef msg As Message)
        ' The checks for Nothing cover messages handled while the panel field is not yet set.
        ' Message 161 closes the choices outright.
        If msg.Msg = 161 AndAlso Me.DidYouMeanPanel IsNot Nothing Then
            Me.DidYouMeanPanel.CloseItems()
        End If
        ' For these two WParam values the LParam goes to OnParentMouseDown, which keeps the list
        ' open only when the point is on the list or on the search box.
        If CLng(msg.WParam) = 513 OrElse CLng(msg.WParam) = 516 Then
            If Me.DidYouMeanPanel IsNot Nothing Then
                Me.DidYouMeanPanel.OnParentMouseDown(CInt(msg.LParam))
            End If
        End If
        MyBase.DefWndProc(msg)
    End Sub

#Region "Searches"

    ''' <summary>
    ''' Ascending searches songs, Descending albums, Unsorted plays an artist mix and Default opens
    ''' the automatic download.
    ''' </summary>
    Public Sub StartSearch(ByVal query As String, ByVal kind As SortOrder)
        Me.SearchBox.Text = query
        Me.DidYouMeanPanel.CloseItems()
        ' Highlights the row of the kind searched, so Enter or the search button in the box
        ' repeats the same kind.
        Me.DidYouMeanPanel.SelectedIndex = kind
        ' The automatic download returns before the title and the view change, so the current
        ' results stay in place.
        If kind = SortOrder.Default Then
            AutoDownloadForm.Open(query, Me)
            Return
        End If
        ' For example, query abc and an original title T give "abc - T"; building on originalTitle
        ' keeps titles from piling up over searches.
        Me.Text = query & " - " & Me.originalTitle
        Select Case kind
            Case SortOrder.Ascending
                Me.SearchSongs(query)
            Case SortOrder.Descending
                Me.SearchAlbums(query)
            Case SortOrder.Unsorted
                Me.PlayArtistMix(query)
        End Select
    End Sub

    Private Sub DidYouMeanPanel_ItemSelected(ByVal index As Integer, ByVal keepControlStyle As Boolean)
        ' Text without any words does not start a search.
        If TextTokenizer.SplitWords(Me.SearchBox.Text).Length = 0 Then
            Return
        End If
        ' The row index is cast directly to SortOrder, so choosing row 1 (albums) becomes
        ' Descending and goes to SearchAlbums.
        Me.StartSearch(Me.SearchBox.Text, CType(index, SortOrder))
    End Sub

    ''' <summary>
    ''' Replaces the current view. The view that goes is stopped first and its statistics logged.
    ''' </summary>
    Private Sub ShowView(ByVal view As Control)
        ' Stops the old view's operations and clears their fields before the new view arrives, so
        ' their late results are dropped by the identity checks.
        Me.EndCurrentView()
        If Me.currentView IsNot Nothing Then
            Dim oldView As Control = Me.currentView
            Me.ContentPanel.Controls.Remove(oldView)
            ' Disposed once the current event is over, as it may come from a control of the old
            ' view (a similar artist's link).
            Me.BeginInvoke(New MethodInvoker(AddressOf oldView.Dispose))
        End If
        view.Dock = DockStyle.Fill
        Me.ContentPanel.Controls.Add(view)
        Me.currentView = view
    End Sub

    ''' <summary>
    ''' Also runs when the window closes, so a song session is logged and a mix session saved even
    ''' without a new search.
    ''' </summary>
    Private Sub EndCurrentView()
        Me.Changes.StopPreview()
        Me.SpellingLink.Visible = False
        Me.BusyProgressBar.Visible = False
        Me.StatusLabel.Text = String.Empty
        If Me.spellOperation IsNot Nothing Then
            Me.spellOperation.Cancel()
            Me.spellOperation = Nothing
        End If
        ' LogSession also cancels a session still running.
        If Me.songSession IsNot Nothing Then
            Me.songSession.LogSession()
            Me.songSession = Nothing
        End If
        If Me.albumSearch IsNot Nothing Then
            Me.albumSearch.Cancel()
            Me.albumSearch = Nothing
        End If
        If Me.mixView IsNot Nothing Then
            Me.mixView.SaveSession()
            Me.mixView = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A link is not searched: a YouTube video is listed as the only result, any other address is
    ''' downloaded at once.
    ''' </summary>
    Private Sub SearchSongs(ByVal query As String)
        Dim link As Uri = Nothing
        ' Only http links count here; any other text, an https address included, falls through to
        ' an ordinary song search.
        If Uri.TryCreate(query, UriKind.Absolute, link) AndAlso link.Scheme = Uri.UriSchemeHttp Then
            If link.Host.EndsWith("youtube.com") AndAlso link.AbsolutePath = "/watch" Then
                ' This view gets no session; its single result is loaded when the listing
                ' completes, and errors are reported rather than thrown.
                Dim videoView As New SongsSearchView(Nothing, Me.Changes)
                Me.ShowView(videoView)
                Dim listing As New FunctionOperation(Of LibraryCollection)(Function(op) ListVideoLink(query))
                listing.AddCompleted(Sub(op)
                                         If listing.HasError() Then Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.GetSongFullUrlError, listing.GetError(), Me)
                                         If listing.IsSucceeded() Then videoView.LoadResults(listing.GetResult())
                                     End Sub)
                listing.StartOnCurrentContext()
            Else
                ' Any other http address is previewed as a web file instead of being searched;
                ' both link cases return before any song session is created.
                Call New WebFileEntry(query).Preview(Me)
            End If
            Return
        End If

        ' The session and the view are created together so the handlers below can capture both.
        Dim session As New SearchSession(query, False)
        Dim view As New SongsSearchView(session, Me.Changes)
        Me.ShowView(view)
        ' Assigned after ShowView: set earlier, EndCurrentView would log and clear the new session
        ' at once.
        Me.songSession = session
        Me.BusyProgressBar.Visible = True
        session.AddValueChanged(Sub(value) Me.OnSongsValueChanged(session, view, value))
        ' Handlers are attached before the session starts, so no early value or completion is
        ' missed.
        session.AddCompleted(Sub(op) Me.OnSongsCompleted(session, view))
        session.StartOnCurrentContext()

        If Bootstrap.Settings.SpellCheck Then
            Dim operation As New FunctionOperation(Of String)(Function(op) SpellingSuggester.GetSpellingSuggestion(query))
            ' Stored so EndCurrentView can cancel it and OnSpellingCompleted can ignore a lookup
            ' from an earlier search.
            Me.spellOperation = operation
            operation.AddCompleted(Sub(op) Me.OnSpellingCompleted(operation, query))
            operation.StartOnCurrentContext()
        End If
    End Sub

    ''' <summary>
    ''' A YouTube link lists as its only result, named after its watch page's title (the link itself
    ''' where there is none) and scored against that name, so it is a full match.
    ''' </summary>
    Friend Shared Function ListVideoLink(ByVal link As String) As LibraryCollection
        Dim video As New PreviewableResult(link)
        ' The name is the text between the page's title tag and " - YouTube</title>", with
        ' entities decoded; when that yields Nothing, the link itself is used.
        video.SetName(If(Http.GetStringWithoutEntites(HtmlSlicer.GetBetween(Http.GetString(link, False, "UTF-8"), "<title>", " - YouTube</title>", True)), link))
        ' The engine is built with the video's own name as its query, words and accent-free form,
        ' so the added result is scored as a full match.
        Dim engine = SearchProvider.Create(GetType(YouTubeSearch), video.Name, TextTokenizer.RemoveDiacritics(video.Name), TextTokenizer.SplitWords(video.Name), False)
        engine.Add(video, False)
        Return engine.Results
    End Function

    Private Sub OnSongsValueChanged(ByVal session As SearchSession, ByVal view As SongsSearchView, ByVal value As Object)
        ' A replaced session may still report engines that were already running.
        If session IsNot Me.songSession Then
            Return
        End If
        ' Values are either a collection of results, which refills the view, or progress, which
        ' only updates the status text.
        If TypeOf value Is LibraryCollection Then
            view.LoadResults(DirectCast(value, LibraryCollection))
        Else
            Me.StatusLabel.Text = session.Summary
        End If
    End Sub

    Private Sub OnSongsCompleted(ByVal session As SearchSession, ByVal view As SongsSearchView)
        ' Ignores a session that has been replaced and one that IsFailed reports as failed; an
        ' error is rethrown here, on this window's context.
        If session IsNot Me.songSession OrElse session.IsFailed() Then
            Return
        End If
        Me.BusyProgressBar.Visible = False
        If session.HasError() Then
            Throw session.GetError()
        End If
        view.WaitVisible = False
        ' With no results the text reads NoResults, a space, then the session summary; otherwise
        ' only the summary.
        Me.StatusLabel.Text = If(session.ResultCount = 0, StringResources.NoResults & " ", String.Empty) & session.Summary
        If session.AllFailed Then
            Bootstrap.Context.AnonymousReportingManager.ShowMessageReport(StringResources.AllErrors, Me)
        End If
    End Sub

    Private Sub OnSpellingCompleted(ByVal operation As FunctionOperation(Of String), ByVal query As String)
        ' A failed lookup shows nothing.
        If operation IsNot Me.spellOperation OrElse Not operation.IsSucceeded() Then
            Return
        End If
        Dim suggestion As String = operation.GetResult()
        ' An empty suggestion, or one equal to the query apart from case, shows no link.
        If String.IsNullOrEmpty(suggestion) OrElse String.Equals(suggestion, query, StringComparison.OrdinalIgnoreCase) Then
            Return
        End If
        Dim text As String = String.Format(StringResources.SpellCheckDidYouMean, suggestion)
        Me.SpellingLink.Text = text
        ' Only the suggestion inside the formatted sentence is clickable: if the text reads "Did
        ' you mean abc?", the link covers the 3 letters from where abc starts.
        Me.SpellingLink.LinkArea = New LinkArea(text.IndexOf(suggestion), suggestion.Length)
        ' The suggestion is kept in Tag so the click handler can search it as a song query.
        Me.SpellingLink.Tag = suggestion
        Me.SpellingLink.Visible = True
    End Sub

    Private Sub SpellingLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles SpellingLink.LinkClicked
        Me.StartSearch(CStr(Me.SpellingLink.Tag), SortOrder.Ascending)
    End Sub

    Private Sub SearchAlbums(ByVal query As String)
        Dim view As New AlbumsSearchView()
        Me.ShowView(view)
        view.SetSearchWaitVisible = True
        Me.BusyProgressBar.Visible = True
        Dim search As New AlbumSearch(query)
        ' Assigned after ShowView for the same reason as songSession, so EndCurrentView cannot
        ' cancel the new search.
        Me.albumSearch = search
        search.AddCompleted(Sub(op) Me.OnAlbumsCompleted(search, view))
        search.Execute()
    End Sub

    Private Sub OnAlbumsCompleted(ByVal search As AlbumSearch, ByVal view As AlbumsSearchView)
        ' A replaced or failed search leaves the view and the busy bar to whatever replaced it.
        If search IsNot Me.albumSearch OrElse search.IsFailed() Then
            Return
        End If
        Me.BusyProgressBar.Visible = False
        view.SetSearchWaitVisible = False
        If search.HasError() Then
            Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.AlbumsSearchError, search.GetError(), Me)
            Return
        End If
        For Each album As Album In search.Albums
            ' Each album keeps its object in Tag and uses the "album" image key of the view's
            ' image list.
            view.AddListItem(New ListViewItem(album.FullName, "album") With {.Tag = album})
        Next
        If search.Albums.Count = 0 Then
            Me.StatusLabel.Text = StringResources.NoResults
        End If
    End Sub

    Private Sub PlayArtistMix(ByVal artistName As String)
        Dim view As New ArtistMixView()
        Me.ShowView(view)
        Me.mixView = view
        ' The bar stays visible until OnArtistSearchEnded, StopMixMenuItem_Click or the next view
        ' hides it.
        Me.BusyProgressBar.Visible = True
        view.PlayArtist(artistName, Me)
    End Sub

    ''' <summary>
    ''' Public so code outside this form can end the busy state of a mix.
    ''' </summary>
    Public Sub OnArtistSearchEnded()
        Me.BusyProgressBar.Visible = False
    End Sub

    Private Sub StopMixMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StopMixMenuItem.Click
        ' The stopped view stays in sight, disabled, until another search replaces it.
        Me.mixView.SaveSession()
        Me.mixView.Enabled = False
        Me.mixView = Nothing
        Me.BusyProgressBar.Visible = False
    End Sub

#End Region

#Region "Menu"

    Private Sub ToolsMenu_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles ToolsMenu.DropDownOpening
        ' Checked each time the menu opens, so a change to the setting shows without a restart.
        Me.BuyMusicMenuItem.Visible = Not Bootstrap.Settings.HideBuyMusicMenu
    End Sub

    Private Sub AutomaticDownloadMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AutomaticDownloadMenuItem.Click
        Call New AutoDownloadForm(Me).Show()
    End Sub

    ''' <summary>
    ''' Opens the Amazon page of the selected song, or of the search box's text when no song is
    ''' selected.
    ''' </summary>
    Private Sub BuyMusicMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BuyMusicMenuItem.Click
        ' A store the server marked as broken asks for an update instead.
        If Bootstrap.Settings.ContainsInstantFix(AmazonResolver.DefaultId) Then
            Bootstrap.ShowWarning("Amazon.com", Me)
            Return
        End If
        Dim query As String = Me.SearchBox.Text
        Dim songs As SongsSearchView = TryCast(Me.currentView, SongsSearchView)
        ' A selected song's name takes precedence over the typed text.
        If songs IsNot Nothing AndAlso songs.SelectedResult IsNot Nothing Then
            query = songs.SelectedResult.Name
        End If
        Dim operation As New FunctionOperation(Of String)(Function(op) AmazonResolver.ResolveDownloadUrl(op, query))
        ' The menu text without its ampersand mnemonic marker titles the progress window; the
        ' outcome is read once ShowProgress returns.
        ProgressDialog.ShowProgress(Me.BuyMusicMenuItem.Text.Replace("&", String.Empty), operation, Me)
        If operation.HasError() Then
            ' The error's own message is used as the report's text.
            Bootstrap.Context.AnonymousReportingManager.ReportError(operation.GetError().Message, operation.GetError(), Me)
        ElseIf operation.IsSucceeded() Then
            ShellLauncher.OpenInBrowser(operation.GetResult())
        End If
    End Sub

    Private Sub SettingsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SettingsMenuItem.Click
        My.Forms.SettingsForm.ShowDialog(Me)
    End Sub

    Private Sub CheckUpdatesMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckUpdatesMenuItem.Click
        Bootstrap.Context.UpdateManager.CheckForUpdates(Me)
    End Sub

    Private Sub FeedbackMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FeedbackMenuItem.Click
        Bootstrap.Context.ShowFeedbackDialog(Me, ErrorDialogKind.Comment, Nothing)
    End Sub

#End Region

    Private Sub HistoryForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If Me.forYouTubeLink Then
            Me.SearchBox.Focus()
            ' Placed one box height above the search box and shown for 8000 ms.
            Me.HintToolTip.Show(StringResources.JumpListDownloadFromYoutube, Me.SearchBox, 0, -Me.SearchBox.Height, 8000)
        End If
    End Sub

    Private Sub HistoryForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Ends the current view first so its session is logged or saved before the settings are
        ' written.
        Me.EndCurrentView()
        ' The window state is serialized into the setting that the constructor restores on the
        ' next start.
        Bootstrap.Settings.MainForm_Position = Bootstrap.Settings.SerializeFormState(Me)
        Bootstrap.Settings.SaveSettings()
    End Sub
End Class
