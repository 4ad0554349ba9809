' Runs an artist mix player. Search results arrive through OnSearchValueChanged, which keeps URL
' sources that match every query word as TrackTitle entries in _tracks and recounts their title
' words. When the search completes, or when paging is on and more than 40 tracks are collected,
' StartMix calls PlayNext: IsCandidate filters _tracks, ScoreTrack ranks them, and the top one
' goes to PlayTrack. PlayTrack either plays the source URL at once or resolves it in a background
' operation, and StartPlayback then sends it to the Windows Media Player control through the
' streaming proxy. Player events drive CurrentState from there: end of media plays the next track,
' while media errors, low bitrate, status timer ticks and user requests all go through
' TryAnotherVersion to pick a different upload of the same title.
Imports WMPLib

Partial Public Class ArtistMixView
    ''' <summary>
    ''' Held both while results are added to _tracks and while candidates are ranked, so the list is
    ''' never enumerated while it grows.
    ''' </summary>
    Private ReadOnly _lock As Object = New Object
    ''' <summary>
    ''' When True, a non-collection search update with more than 40 tracks collected starts the mix
    ''' early. StartMix and OnSearchCompleted clear it, so that early start can happen only once.
    ''' </summary>
    Public _pagingEnabled As Boolean
    ''' <summary>
    ''' CountWords gives these words an entry of zero but never increments it, so they carry no
    ''' weight in GetTagWeight.
    ''' </summary>
    Private Shared ReadOnly IgnoredWords() As String = {"remix", "rmx", "cover"}

    ''' <summary>
    ''' Runs only in waiting states. Each tick counts as a timeout and switches to another version.
    ''' </summary>
    Private _statusTimer As System.Windows.Forms.Timer
    Private _artistName As String
    Private ReadOnly _tracks As New List(Of TrackTitle)
    Private _searchQuery As String
    Private _searchOperation As BackgroundOperation

    Private _state As PlaybackState
    ''' <summary>
    ''' Setting the state also refreshes every status control and decides whether the status timer
    ''' runs. The internal label shows the enum name, such as Buffering.
    ''' </summary>
    Private Property CurrentState() As PlaybackState
        Get
            Return Me._state
        End Get
        Set(ByVal value As PlaybackState)
            Me._state = value
            Me.InternalStatusLabel.Text = [Enum].GetName(GetType(PlaybackState), Me._state)
            Me.HostLabel.Visible = False
            Me.UserStatusLabel.Visible = True
            Me.OtherVersionLink.Visible = False
            Me.SimilarArtistsContainer.Visible = True
            ' Stays True only for Starting, Buffering and Playing, the states in which a stalled
            ' player should lead to a version switch.
            Dim useTimer As Boolean
            Select Case value
                Case PlaybackState.Searching
                    Me.UserStatusLabel.Text = StringResources.ArtistSearchSearchingMusic()
                    useTimer = False
                    Me.SimilarArtistsContainer.Visible = False
                Case PlaybackState.ResolvingUrl
                    Me.UserStatusLabel.Text = StringResources.RetrievingFullUrl()
                    useTimer = False
                Case PlaybackState.Starting
                    Me.UserStatusLabel.Text = StringResources.ArtistSearchConnecting()
                    useTimer = True
                Case PlaybackState.Buffering
                    Me.UserStatusLabel.Text = StringResources.ArtistSearchBuffering()
                    useTimer = True
                Case PlaybackState.Playing
                    Me.UserStatusLabel.Text = String.Empty
                    Me.UserStatusLabel.Visible = False
                    useTimer = True
                    Me._hasPlayed = True
                    Me.HostLabel.Text = Me._currentTrack.Source.Host.Replace("www.", String.Empty)
                    Me.HostLabel.Visible = True
                    Me.OtherVersionLink.Visible = True
                Case PlaybackState.Paused
                    Me.UserStatusLabel.Text = StringResources.ArtistSearchPaused()
                    useTimer = False
                    ' Another version of nothing: after "No relevant results" Pause has no track.
                    Me.OtherVersionLink.Visible = Me._currentTrack IsNot Nothing
                Case PlaybackState.Idle
                    ' Chooses the Idle message: after anything has played there are no other
                    ' tracks, and before that nothing relevant was found.
                    If Me._hasPlayed Then
                        Me.UserStatusLabel.Text = StringResources.ArtistSearchNoOtherTracks()
                    Else
                        Me.UserStatusLabel.Text = StringResources.AutoDownloadNoRelevantResults()
                    End If
                    useTimer = False
            End Select
            Me._timerActive = useTimer
            If Me._timerActive Then
                ' Stopping before starting restarts the countdown, so each new waiting state gets
                ' a full interval instead of what was left of the previous one.
                Me._statusTimer.Stop()
                Me._statusTimer.Start()
            Else
                Me._statusTimer.Stop()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set once playback reaches Playing. It chooses the Idle message.
    ''' </summary>
    Private _hasPlayed As Boolean
    ''' <summary>
    ''' These usage counters are only read by SaveSession's log record. Skips are split by whether
    ''' the current version was loading or was already playing or paused.
    ''' </summary>
    Private _historyPlayCount As Integer
    Private _historyDownloadCount As Integer
    Private _downloadCount As Integer
    Private _loadingSkipCount As Integer
    Private _playingSkipCount As Integer
    ''' <summary>
    ''' Where the artist information came from: 1 = Last.fm, 2 = Zune.
    ''' </summary>
    Private _artistInfoSource As Integer
    Private _artistTags As String()
    ''' <summary>
    ''' Counts status timer ticks. The next field counts clicks on the other-version link, and the
    ''' one after it counts every TryAnotherVersion call, whatever its cause.
    ''' </summary>
    Private _timeoutCount As Integer
    Private _otherVersionCount As Integer
    Private _versionSwitchCount As Integer
    ''' <summary>
    ''' JoinedWords of the tracks counted as played. IsCandidate rejects any track with the same
    ''' joined words, so a title is played once even when several uploads of it exist.
    ''' </summary>
    Private ReadOnly _playedKeys As New List(Of String)
    Private _historyForm As HistoryForm
    ''' <summary>
    ''' Rebuilt from all of _tracks by CountWords and read by GetTagWeight.
    ''' </summary>
    Private _wordCounts As Dictionary(Of String, Integer)
    Friend _currentTrack As TrackTitle
    Private _player As WindowsMediaPlayer
    Private _artistNameWords As String()
    ''' <summary>
    ''' Every track handed to PlayTrack. Nothing here removes entries, so IsCandidate does not offer
    ''' the same upload twice.
    ''' </summary>
    Private ReadOnly _triedTracks As New List(Of TrackTitle)
    Private ReadOnly _playedTracks As New List(Of TrackTitle)
    ''' <summary>
    ''' For each title word, the number of tracks counted as played that contain it. GetTagCount
    ''' reads it and UnmarkPlayed decrements it.
    ''' </summary>
    Private ReadOnly _playedWordCounts As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' The pending URL resolution. It is cancelled when another track starts and when the view
    ''' stops.
    ''' </summary>
    Private _urlOperation As FunctionOperation(Of String)
    ''' <summary>
    ''' When set, the next wmppsReady event plays this track and clears the field.
    ''' </summary>
    Private _queuedTrack As TrackTitle
    ''' <summary>
    ''' Together with _suppressMenuClick, this lets the click that closed the history menu be
    ''' recognised and ignored.
    ''' </summary>
    Private _menuClosedAt As DateTime
    Private _suppressMenuClick As Boolean
    ''' <summary>
    ''' Set by SaveSession. The player event handlers return at once when it is set, so no new
    ''' playback begins during shutdown.
    ''' </summary>
    Private _stopped As Boolean
    Private _timerActive As Boolean
    ''' <summary>
    ''' The last nonzero network bitrate reported for the current track. Both it and the following
    ''' flag are reset by PlayTrack.
    ''' </summary>
    Private _actualBitrate As Integer
    Private _lowQualitySkipped As Boolean

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        Me.OtherVersionLink.Text = StringResources.SearchAnotherVersion()
    End Sub

    ''' <summary>
    ''' A tick means the player stayed in a waiting state for a full interval, so it counts as a
    ''' timeout and another version is tried.
    ''' </summary>
    Private Sub StatusTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me._timeoutCount += 1
        Me.TryAnotherVersion()
    End Sub

    ''' <summary>
    ''' Fallback artist information. On success it shows the image and summary and records source 2;
    ''' on any other outcome the picture and description stay unchanged.
    ''' </summary>
    Private Sub OnZuneInfoCompleted(ByVal operation As AsyncOperationBase)
        Dim zuneOperation As FunctionOperation(Of ZuneArtistInfo) = DirectCast(operation, FunctionOperation(Of ZuneArtistInfo))
        If zuneOperation.IsSucceeded() Then
            Dim info As ZuneArtistInfo = zuneOperation.GetResult()
            Me.ArtistPictureBox.ImageLocation = info.ImageUrl
            Me.ArtistDescriptionLabel.Text = info.Summary
            Me._artistInfoSource = 2
        End If
    End Sub

    ''' <summary>
    ''' Shows the artist information from Last.fm, or asks Zune when Last.fm has none.
    ''' </summary>
    Private Sub OnArtistInfoCompleted(ByVal operation As AsyncOperationBase)
        Dim artistOperation As FunctionOperation(Of ArtistResult) = DirectCast(operation, FunctionOperation(Of ArtistResult))
        ' On any error the fallback search runs for the same artist name and its handler fills the
        ' panel; _artistTags stays as it was.
        If artistOperation.HasError() Then
            Dim zuneOperation As New FunctionOperation(Of ZuneArtistInfo)(Function(op) ZuneArtistSearch.FindArtist(Me._artistName))
            AddHandler zuneOperation.Completed, AddressOf Me.OnZuneInfoCompleted
            zuneOperation.StartOnCurrentContext()
            Return
        End If
        Dim artist As ArtistResult = artistOperation.GetResult()
        Me._artistTags = artist.Tags
        ' Tags can arrive after playback has begun. A current track whose title contains a tag
        ' word is one that IsCandidate would now reject, so the mix moves on.
        If Me._currentTrack IsNot Nothing AndAlso Me._currentTrack.ContainsAnyWord(Me._artistTags) Then
            Me.PlayNext()
        End If
        ' Set artist image and description
        Me.ArtistPictureBox.ImageLocation = artist.ImageUrl
        Me.ArtistDescriptionLabel.Text = artist.Summary
        Me._artistInfoSource = 1
        ' Fill similar artists list
        If Not artist.SimilarArtists.Any() Then
            Return
        End If
        Dim headerLabel As New Label With {.Text = StringResources.ArtistSearchSimilarArtists(), .AutoSize = True, .Margin = New Padding(0)}
        Me.SimilarArtistsPanel.Controls.Add(headerLabel)
        For Each similarArtist As String In artist.SimilarArtists
            Dim link As New ClickableLink With {.AutoSize = True, .Margin = New Padding(0, 0, 5, 0), .Text = similarArtist}
            ' A middle click pauses this mix and opens a new window searching for the similar
            ' artist. A left click reruns the search in the owning history form.
            AddHandler link.MouseUp,
                Sub(sender As Object, e2 As MouseEventArgs)
                    If e2.Button = MouseButtons.Middle Then
                        If Me._urlOperation IsNot Nothing Then
                            ' Cancelling the pending resolution keeps a URL that is still being
                            ' fetched from starting playback behind the new window.
                            Me._urlOperation.Cancel()
                        End If
                        Me.ResumeButton.Enabled = True
                        Me.ResumeButton.Visible = True
                        Me.PauseButton.Visible = False
                        Me.CurrentState = PlaybackState.Paused
                        Me._player.controls.pause()
                        Dim newWindow As New HistoryForm()
                        newWindow.PlaceAfter(Me._historyForm)
                        newWindow.Show()
                        newWindow.StartSearch(similarArtist, SortOrder.Unsorted)
                        Return
                    End If
                    If e2.Button = MouseButtons.Left Then
                        Me._historyForm.StartSearch(similarArtist, SortOrder.Unsorted)
                    End If
                End Sub
            Me.SimilarArtistsPanel.Controls.Add(link)
        Next
    End Sub

    Public ReadOnly Property ArtistNameWords() As String()
        Get
            Return Me._artistNameWords
        End Get
    End Property

    ''' <summary>
    ''' Collection updates are filtered into _tracks under _lock, and the word counts are rebuilt.
    ''' Any other value only checks whether the mix can start early.
    ''' </summary>
    Private Sub OnSearchValueChanged(ByVal value As Object)
        If TypeOf value Is LibraryCollection Then
            SyncLock Me._lock
                For Each result As SearchResult In DirectCast(value, LibraryCollection).Items
                    ' Keeps only URL sources whose result matched every query word. BeeMp3Source
                    ' results are dropped even when they match.
                    If TypeOf result Is UrlSource AndAlso Not TypeOf result Is BeeMp3Source AndAlso result.MatchesAllQueryWords Then
                        Me._tracks.Add(New TrackTitle(DirectCast(result, UrlSource), Me))
                    End If
                Next
                ' Recounting inside the lock keeps _wordCounts consistent with the _tracks it was
                ' built from.
                Me.CountWords()
            End SyncLock
        ElseIf Me._tracks.Count > 40 AndAlso Me._pagingEnabled Then
            Me.StartMix()
        End If
    End Sub

    ''' <summary>
    ''' Counts title words across all collected tracks from scratch. For example, titles with words
    ''' a b and a c give a=2, b=1 and c=1.
    ''' </summary>
    Private Sub CountWords()
        Me._wordCounts = New Dictionary(Of String, Integer)
        For Each track As TrackTitle In Me._tracks
            For Each word As String In track.TitleWords
                If Not Me._wordCounts.ContainsKey(word) Then
                    Me._wordCounts(word) = 0
                End If
                If Not IgnoredWords.Contains(word) Then
                    Me._wordCounts(word) += 1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Word occurrences relative to the track count, with one added to the divisor so an empty list
    ''' cannot divide by zero: 3 occurrences over 5 tracks gives 3/6 = 0.5. The dictionary indexer
    ''' throws for a word CountWords never saw.
    ''' </summary>
    Public Function GetTagWeight(ByVal tag As String) As Double
        Return Me._wordCounts(tag) / (Me._tracks.Count + 1)
    End Function

    Public Function GetTagCount(ByVal tag As String) As Integer
        Dim count As Integer = 0
        ' On a miss, TryGetValue leaves count at 0, so a word that was never played weighs
        ' nothing.
        Me._playedWordCounts.TryGetValue(tag, count)
        Return count
    End Function

    ''' <summary>
    ''' A track qualifies only if it was never tried and its bitrate is unknown (0) or at least 120
    ''' kbps. Its duration must also be unknown (0 ticks) or at least 70 seconds, its joined words
    ''' must not have been played, and no title word may be an artist tag. A 128 kbps upload of 65
    ''' seconds fails on duration alone.
    ''' </summary>
    Private Function IsCandidate(ByVal track As TrackTitle) As Boolean
        Return (Not Me._triedTracks.Contains(track)) AndAlso
               (track.Source.Bitrate = 0 OrElse track.Source.Bitrate >= 120) AndAlso
               ((track.Source.Duration.Ticks = 0 OrElse track.Source.Duration.TotalSeconds >= 70) AndAlso
                (Not Me._playedKeys.Contains(track.JoinedWords)) AndAlso
                (Not track.ContainsAnyWord(Me._artistTags)))
    End Function

    ''' <summary>
    ''' Pairs a track with its score so the candidates can be sorted.
    ''' </summary>
    Private Class ScoredTrack
        Public ReadOnly Track As TrackTitle
        Public ReadOnly Score As Double

        Public Sub New(ByVal track As TrackTitle, ByVal score As Double)
            Me.Track = track
            Me.Score = score
        End Sub
    End Class

    ''' <summary>
    ''' Score = 10 per query word found in the title, + 4 × WordsScore, + 0.01 × Relevance, minus
    ''' 0.4 for each of the two penalised engines. Two matching query words, WordsScore 0.5 and
    ''' Relevance 30 give 20 + 2 + 0.3 = 22.3, or 21.9 from a penalised engine.
    ''' </summary>
    Private Shared Function ScoreTrack(ByVal track As TrackTitle, ByVal queryWords As String()) As ScoredTrack
        Dim score As Double = 0
        If queryWords IsNot Nothing Then
            score += 10 * queryWords.Count(Function(word) track.TitleWords.Contains(word))
        End If
        score += 4 * track.WordsScore
        score += 0.01 * track.Source.Relevance
        If TypeOf track.Source.SearchEngine Is SocBaySearch Then
            score -= 0.4
        End If
        If TypeOf track.Source.SearchEngine Is ProstoPleerSearch Then
            score -= 0.4
        End If
        Return New ScoredTrack(track, score)
    End Function

    Private Function GetCandidates(ByVal queryWords As String()) As List(Of ScoredTrack)
        Dim result As List(Of ScoredTrack)
        SyncLock Me._lock
            ' ToList builds the list inside the lock, so the result can be used after release
            ' without seeing _tracks change.
            result = Me._tracks.Where(Function(track) Me.IsCandidate(track)).Select(Function(track) ScoreTrack(track, queryWords)).OrderByDescending(Function(scored) scored.Score).ToList()
        End SyncLock
        Return result
    End Function

    ''' <summary>
    ''' Clearing paging keeps a later progress update from starting the mix a second time, before
    ''' the controls are enabled and the first track plays.
    ''' </summary>
    Private Sub StartMix()
        Me._pagingEnabled = False
        Me.NextButton.Enabled = True
        Me._historyForm.StopMixCommand.Enabled = True
        Me._historyForm.OnArtistSearchEnded()
        Me.PlayNext()
    End Sub

    Private Sub PlayTrack(ByVal track As TrackTitle)
        If Me._urlOperation IsNot Nothing Then
            Me._urlOperation.Cancel()
            Me._urlOperation = Nothing
        End If
        Dim bitrateText As String
        ' A bitrate of 0 means unknown here, as it does in IsCandidate.
        If track.Source.Bitrate = 0 Then
            bitrateText = "(Unknown)"
        Else
            bitrateText = track.Source.Bitrate.ToString() & " kbps"
        End If
        Me.BitrateLabel.Text = bitrateText
        Me.SearchEngineLabel.Text = track.Source.SearchEngine.DisplayName
        Me._currentTrack = track
        Me._lowQualitySkipped = False
        Me._actualBitrate = 0
        Me.DownloadButton.Visible = True
        Me.FileNameLabel.Text = track.Source.Name
        ' Adding the track before it plays means a version that fails is already excluded when
        ' TryAnotherVersion looks for the next one.
        Me._triedTracks.Add(track)
        ' Sources without a resolver give their URL at once. The others resolve in the background
        ' under ResolvingUrl, a state that does not run the status timer.
        If track.Source.HasNoResolver() Then
            Me.StartPlayback(track, track.Source.ResolveUrl())
        Else
            Me.UrlLabel.Text = track.Source.Host & " (retrieving full url)"
            Me.CurrentState = PlaybackState.ResolvingUrl
            Me._urlOperation = New FunctionOperation(Of String)(Function(op) track.Source.ResolveUrl())
            ' The lambda captures track, so the result always plays the track it was fetched for.
            AddHandler Me._urlOperation.Completed, Sub(op) Me.OnUrlResolved(op, track)
            Me._urlOperation.StartOnCurrentContext()
        End If
    End Sub

    Private Sub StartPlayback(ByVal track As TrackTitle, ByVal url As String)
        Me.UrlLabel.Text = url
        Me.CurrentState = PlaybackState.Starting
        Me._player.URL = StreamingProxy.ResolveStreamUrl(Me.Name, url)
        Me._player.controls.play()
    End Sub

    ''' <summary>
    ''' An operation reported as failed is dropped without action. An error switches version, and
    ''' success plays the track captured when resolution began.
    ''' </summary>
    Private Sub OnUrlResolved(ByVal sender As BackgroundOperation, ByVal track As TrackTitle)
        Dim operation As FunctionOperation(Of String) = DirectCast(sender, FunctionOperation(Of String))
        If operation.IsFailed() Then
            Return
        End If
        If operation.HasError() Then
            Me.TryAnotherVersion()
        End If
        If operation.IsSucceeded() Then
            Me.StartPlayback(track, operation.GetResult())
        End If
    End Sub

    ''' <summary>
    ''' Paging ends and the history form is notified before the outcome is checked. A session error
    ''' is rethrown, and when every engine failed the status is cleared and a report is shown.
    ''' </summary>
    Private Sub OnSearchCompleted(ByVal session As SearchSession)
        If session.IsFailed() Then
            Return
        End If
        Me._pagingEnabled = False
        Me._historyForm.OnArtistSearchEnded()
        If session.HasError() Then
            Throw session.GetError()
        End If
        If session.AllFailed() Then
            Me.UserStatusLabel.Text = String.Empty
            Bootstrap.Context.AnonymousReportingManager.ShowMessageReport(StringResources.AllErrors(), Me)
            Return
        End If
        ' The mix starts only while still Searching, because the early path with more than 40
        ' tracks may already have started it.
        If Me.CurrentState = PlaybackState.Searching Then
            Me.StartMix()
        End If
    End Sub

    Private Sub HistoryMenu_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles HistoryMenu.Closed
        ' Records the close time so that a mouse down just afterwards can be treated as the click
        ' that closed the menu.
        Me._menuClosedAt = DateTime.UtcNow
        Me.HistoryButton.Checked = False
    End Sub

    ''' <summary>
    ''' Stop everything currently happening with the view.
    ''' </summary>
    Public Sub SaveSession()
        Me._stopped = True
        If Me._searchOperation IsNot Nothing Then
            Me._searchOperation.Cancel()
        End If
        If Me._urlOperation IsNot Nothing Then
            Me._urlOperation.Cancel()
        End If
        Me._historyForm.StopMixCommand.Enabled = False
        If Me._player IsNot Nothing Then
            Me._player.controls.stop()
            Me._player.close()
        End If
        If Me._statusTimer IsNot Nothing Then
            Me._statusTimer.Dispose()
        End If
        ' Each value is identified by its index in the ArtistMix record, so reordering changes the
        ' meaning of the logged fields.
        Dim fields As Object() = New Object(14 - 1) {}
        fields(0) = Me._artistName
        fields(1) = Me._triedTracks.Count
        fields(2) = Me._playedTracks.Count
        fields(3) = Me._downloadCount
        fields(4) = Me._historyDownloadCount
        fields(5) = Me._historyPlayCount
        fields(6) = Me._loadingSkipCount
        fields(7) = Me._playingSkipCount
        fields(8) = Me._artistInfoSource
        ' Tags are joined with spaces, or left empty when no artist information arrived.
        fields(9) = If(Me._artistTags Is Nothing, String.Empty, String.Join(" ", Me._artistTags))
        fields(10) = Me._timeoutCount
        fields(11) = Me._otherVersionCount
        fields(12) = Me._versionSwitchCount
        fields(13) = Bootstrap.Settings.AlwaysUseStreamingProxy
        Bootstrap.LogStat("ArtistMix", fields)
    End Sub

    Private Sub HistoryButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HistoryButton.MouseDown
        ' A mouse down within 50 ms of the menu closing belongs to the click that closed it. The
        ' flag tells ShowHistoryClick to swallow the Click that follows.
        Me._suppressMenuClick = (DateTime.UtcNow - Me._menuClosedAt).TotalMilliseconds < 50
    End Sub

    Private Sub HistoryButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HistoryButton.MouseUp
    End Sub

    Private Sub ShowHistoryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HistoryButton.Click
        ' Checked mirrors whether the menu is open. Otherwise the menu opens at the button's
        ' bottom-left corner.
        If (Me.HistoryButton.Checked) Then
            Me.HistoryButton.Checked = False
            Me.HistoryMenu.Close()
        Else
            ' The click that closed the menu must not open it again
            If (Me._suppressMenuClick) Then
                Me._suppressMenuClick = False
                Return
            End If
            Me.HistoryButton.Checked = True
            Me.HistoryMenu.Show(Me.HistoryButton.PointToScreen(New Point(0, Me.HistoryButton.Height)), ToolStripDropDownDirection.BelowRight)
        End If
    End Sub

    Private Sub HistoryButton_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles HistoryButton.KeyDown
        ' Enter goes through the same toggle as a mouse click.
        If e.KeyCode = Keys.Enter Then
            Me.ShowHistoryClick(sender, e)
        End If
    End Sub

    Private Sub PlayNext()
        ' Without query words, the ranking rests only on word score, relevance and the engine
        ' penalty.
        Me.PlayBestMatch(Nothing)
    End Sub

    Private Sub PlayBestMatch(ByVal queryWords As String())
        Dim nextTracks As List(Of ScoredTrack) = Me.GetCandidates(queryWords)
        ' Tracks already tried are excluded, so count <= 1 means nothing is left after this one
        If nextTracks.Count <= 1 Then
            Me.CurrentState = PlaybackState.Idle
            Me.NextButton.Enabled = False
        End If
        ' With exactly one candidate left it still plays that one, but Next stays disabled. With
        ' none, the state remains Idle.
        If nextTracks.Count >= 1 Then
            Me.PlayTrack(nextTracks.First().Track)
        End If
    End Sub

    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' A skip counts as a playing skip only once the current version has reached Playing or
        ' Paused.
        If Me.CurrentState = PlaybackState.Playing OrElse Me.CurrentState = PlaybackState.Paused Then
            Me._playingSkipCount += 1
        Else
            Me._loadingSkipCount += 1
        End If
        Me.PlayNext()
    End Sub

    Private Sub ResumeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResumeButton.Click
        Me.PauseButton.Visible = True
        Me.ResumeButton.Visible = False
        ' Without a current track there is nothing to resume, so the state becomes Idle instead of
        ' Playing.
        Me.CurrentState = If(Me._currentTrack Is Nothing, PlaybackState.Idle, PlaybackState.Playing)
        Me._player.controls.play()
        Me.PauseButton.Focus()
    End Sub

    Private Sub PauseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseButton.Click
        Me.ResumeButton.Enabled = True
        Me.ResumeButton.Visible = True
        Me.PauseButton.Visible = False
        Me.CurrentState = PlaybackState.Paused
        Me._player.controls.pause()
        Me.ResumeButton.Focus()
    End Sub

    Private Sub Player_PlayStateChange(ByVal newState As Integer)
        If Me._stopped Then
            Return
        End If
        Dim bitrate As Integer
        Dim status As WMPPlayState = CType(newState, WMPPlayState)
        Me.WmpStatusLabel.Text = [Enum].GetName(GetType(WMPPlayState), status)
        ' Each event copies the player's volume back to the slider, so the two stay in step.
        Me.VolumeTrackBar.Value = Me._player.settings.volume
        bitrate = Me._player.network.bitRate
        ' The network bitrate is in bits per second, so 120000 matches the 120 kbps rule in
        ' IsCandidate. Example: 96000 shows "96 kbps" and triggers a switch. It fires once per
        ' track, since PlayTrack clears _lowQualitySkipped and _actualBitrate.
        If bitrate <> 0 AndAlso bitrate <> Me._actualBitrate Then
            Me._actualBitrate = bitrate
            Me.BitrateLabel.Text = (Me._actualBitrate / 1000).ToString() & " kbps (effettivo)"
            If Me._actualBitrate < 120000 AndAlso Not Me._lowQualitySkipped Then
                Me._lowQualitySkipped = True
                Me.TryAnotherVersion()
                ' A cleared flag means PlayTrack started another version, so this event was the
                ' old track's.
                If Not Me._lowQualitySkipped Then Return
            End If
        End If
        If status = WMPPlayState.wmppsBuffering Then
            Me.CurrentState = PlaybackState.Buffering
        End If
        ' Transitioning does not override Paused, so a paused player keeps its paused state.
        If status = WMPPlayState.wmppsTransitioning AndAlso Me.CurrentState <> PlaybackState.Paused Then
            Me.CurrentState = PlaybackState.Starting
        End If
        If status = WMPPlayState.wmppsMediaEnded Then
            ' FirstPlayedAt is filled with the first-play time below when it was empty. A stream
            ' that ends less than 3 seconds after that is treated as broken, not finished.
            If Me._currentTrack IsNot Nothing AndAlso Me._currentTrack.FirstPlayedAt.HasValue Then
                Dim dt As TimeSpan = DateTime.UtcNow - Me._currentTrack.FirstPlayedAt.Value
                If dt.TotalSeconds < 3 Then
                    Me.TryAnotherVersion()
                    Return
                End If
            End If
            ' A normal end plays the best remaining candidate, with no query words.
            Me.PlayNext()
            Return
        End If
        If status = WMPPlayState.wmppsReady AndAlso Me._queuedTrack IsNot Nothing Then
            Dim track As TrackTitle = Me._queuedTrack
            Me._queuedTrack = Nothing
            Me.PlayTrack(track)
        End If
        If status = WMPPlayState.wmppsPlaying Then
            Me.CurrentState = PlaybackState.Playing
            Me._hasPlayed = True
            Me.ResumeButton.Visible = False
            Me.PauseButton.Visible = True
            ' Setting Playing has just started the status timer through CurrentState. Stopping it
            ' here means a track that is playing never times out.
            Me._statusTimer.Stop()
            ' Only the first time a track starts playing is it recorded
            If Me._currentTrack.HasStartedPlaying Then
                Return
            End If
            Me._currentTrack.HasStartedPlaying = True
            If Not Me._currentTrack.FirstPlayedAt.HasValue Then
                Me._currentTrack.FirstPlayedAt = DateTime.UtcNow
            End If
            ' A track already flagged for low quality is not added to the history or to the played
            ' counts.
            If Not Me._lowQualitySkipped Then
                Me.AddHistoryItem(Me._currentTrack)
                Me._playedTracks.Add(Me._currentTrack)
                Me.MarkPlayed(Me._currentTrack)
            End If
        End If
    End Sub

    Private Sub Player_MediaError(ByVal pMediaObject As Object)
        If Me._stopped Then
            Return
        End If
        ' The error queue is cleared before switching version.
        Me._player.Error.clearErrorQueue()
        Me.TryAnotherVersion()
    End Sub

    ''' <summary>
    ''' Adds a history menu entry for a played track. The title item and its bold Play subitem both
    ''' replay the track, and the title item also closes the menu; Download downloads that source.
    ''' Each closure captures its own track.
    ''' </summary>
    Private Sub AddHistoryItem(ByVal track As TrackTitle)
        Dim titleItem As New ToolStripMenuItem(track.Source.Name)
        Dim playItem As New ToolStripMenuItem(StringResources.ContextPlay())
        playItem.Font = New System.Drawing.Font(playItem.Font, FontStyle.Bold)
        AddHandler playItem.Click,
            Sub(sender As Object, e2 As EventArgs)
                Me._historyPlayCount += 1
                Me.PlayFromHistory(track)
            End Sub

        AddHandler titleItem.Click,
            Sub(sender As Object, e2 As EventArgs)
                Me.HistoryMenu.Close()
                Me._historyPlayCount += 1
                Me.PlayFromHistory(track)
            End Sub

        Dim downloadItem As New ToolStripMenuItem(StringResources.ContextDownload())
        downloadItem.Tag = track
        AddHandler downloadItem.Click,
            Sub(sender As Object, e2 As EventArgs)
                Me._historyDownloadCount += 1
                track.Source.Download(Me)
            End Sub

        titleItem.DropDownItems.Add(playItem)
        titleItem.DropDownItems.Add(downloadItem)
        Me.HistoryMenu.Items.Add(titleItem)
        ' The history button appears once at least one track has been recorded.
        Me.HistoryButton.Visible = True
    End Sub

    Private Sub PlayFromHistory(ByVal track As TrackTitle)
        Me.PlayTrack(track)
    End Sub

    Private Sub DownloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadButton.Click
        Me._downloadCount += 1
        ' Uses _currentTrack, which PlayTrack sets before it makes this button visible.
        Me._currentTrack.Source.Download(Me)
    End Sub

    Private Sub VolumeTrackBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles VolumeTrackBar.Scroll
        Me._player.settings.volume = Me.VolumeTrackBar.Value
    End Sub

    Private Sub ArtistLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ArtistLink.LinkClicked
        ' The artist name is escaped so that spaces and symbols survive in the query string.
        ShellLauncher.OpenInBrowser("http://www.bing.com/search?q=" & Uri.EscapeDataString(Me._artistName) & "&setmkt=en-us")
    End Sub

    ''' <summary>
    ''' Reverses MarkPlayed. Removing the joined key lets other uploads of the same title pass
    ''' IsCandidate again, while the upload itself stays excluded through _triedTracks. Word entries
    ''' drop to their earlier values but stay in the dictionary.
    ''' </summary>
    Private Sub UnmarkPlayed(ByVal track As TrackTitle)
        If Not track.IsCountedAsPlayed Then
            Return
        End If

        track.IsCountedAsPlayed = False

        For Each k As String In track.TitleWords
            Me._playedWordCounts(k) -= 1
        Next

        ' Remove track from already played tracks
        Me._playedKeys.Remove(track.JoinedWords)

        SyncLock Me._lock
        End SyncLock

    End Sub

    Private Sub MarkPlayed(ByVal track As TrackTitle)
        ' IsCountedAsPlayed keeps MarkPlayed and UnmarkPlayed paired, so counts never go up or
        ' down twice.
        If track.IsCountedAsPlayed Then
            Return
        End If

        track.IsCountedAsPlayed = True

        Dim n As Integer
        ' Words are read from _currentTrack, not track, so track must be the current track, as it is at
        ' the only call. UnmarkPlayed undoes these counts using track's words.
        For Each k As String In Me._currentTrack.TitleWords
            n = 0
            ' With words a and b, where a is already 2, the result is a=3 and b=1.
            If Me._playedWordCounts.TryGetValue(k, n) Then
                Me._playedWordCounts(k) = n + 1
            Else
                Me._playedWordCounts.Add(k, 1)
            End If
        Next

        ' Add track to already played tracks
        Me._playedKeys.Add(track.JoinedWords)

        SyncLock Me._lock
        End SyncLock

    End Sub

    ''' <summary>
    ''' Current title words become the query, so other uploads of the same song rank first: against
    ''' a current title artist song live, an upload titled artist song gains 20 points.
    ''' _currentTrack must be set here.
    ''' </summary>
    Private Sub TryAnotherVersion()
        Me.OtherVersionLink.Visible = False
        Me._versionSwitchCount += 1
        Me.UnmarkPlayed(Me._currentTrack)
        Me.PlayBestMatch(Me._currentTrack.TitleWords.ToArray())
    End Sub

    Private Sub OtherVersionLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles OtherVersionLink.LinkClicked
        ' Counted apart from automatic switches, which only add to _versionSwitchCount.
        Me._otherVersionCount += 1
        Me.TryAnotherVersion()
    End Sub

    Private Sub ShowFeedback(ByVal sender As Object, ByVal e As EventArgs)
        Bootstrap.Context.ShowFeedbackDialog(Me, ErrorDialogKind.Comment, Nothing)
    End Sub

    ''' <summary>
    ''' Idle covers both an exhausted mix and a search that found nothing; CurrentState tells them
    ''' apart with _hasPlayed.
    ''' </summary>
    Private Enum PlaybackState As Integer
        Searching = 0
        ResolvingUrl = 1
        Starting = 2
        Buffering = 3
        Playing = 4
        Paused = 5
        Idle = 6
    End Enum
End Class
