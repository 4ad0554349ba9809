' Runs an automatic download for one search phrase. The phrase comes either from Open or from the
' input box. A SearchSession queries two search types and feeds matching UrlSource results into a
' locked list. GetNextBestResult picks the best untried, acceptable result, and StartDownload
' wraps it in an AutoDownloadItem whose events drive the progress bar, title and taskbar. Errors,
' low bitrate, excluded keywords and the other-version link all cancel the current item and call
' DownloadNextBestResult again. Finish stops the timer, the download and the search, and logs
' statistics once before the form closes.
Imports System.IO

Public Class AutoDownloadForm

    ''' <summary>
    ''' Taskbar used for progress display; it stays Nothing when ProgressReporter reports no taskbar
    ''' support, and then the window title shows progress instead.
    ''' </summary>
    Private mainTaskbar As ShellTaskbar
    ' words of every name that was tried so far
    Private seenWords As New List(Of String)()
    ' words the user asked to leave out
    Private excludedWords As New List(Of String)()
    ''' <summary>
    ''' Phrase being searched; Nothing until a search starts, which is how Load, Shown and
    ''' UpdateTitle tell the input-box mode from the direct-search mode.
    ''' </summary>
    Private searchText As String
    ''' <summary>
    ''' Tokens of searchText; KeywordFilter uses them so that words of the search itself are never
    ''' offered for removal.
    ''' </summary>
    Private searchWords() As String
    Private fileSearch As SearchSession
    ''' <summary>
    ''' Results gathered from search callbacks and read by GetNextBestResult; both sides lock the
    ''' list itself.
    ''' </summary>
    Private searchResults As New List(Of UrlSource)()
    ''' <summary>
    ''' Raw URLs already started, so GetNextBestResult never offers the same source twice; the same
    ''' list is also handed to each AutoDownloadItem.
    ''' </summary>
    Private triedUrls As New List(Of String)()
    ''' <summary>
    ''' Every item started during this form's life, kept for the statistics in Finish and for
    ''' deleting marked files when the form closes.
    ''' </summary>
    Private currentDownloads As New List(Of AutoDownloadItem)()
    ''' <summary>
    ''' Set once the search has completed and no acceptable result remains; it keeps
    ''' OnEnabledChanged from switching the bar back to marquee.
    ''' </summary>
    Private searchExhausted As Boolean = False
    ''' <summary>
    ''' True while the form should start a download as soon as results arrive; cleared only after a
    ''' successful download.
    ''' </summary>
    Private waitingForResults As Boolean = True
    ''' <summary>
    ''' Item being downloaded now; Nothing means no active download (see HasActiveDownload), and
    ''' DownloadNextBestResult requires it to be Nothing.
    ''' </summary>
    Private currentDownloadInfo As AutoDownloadItem
    ''' <summary>
    ''' Item whose details the file info group shows; set by the first download and then by list
    ''' selection, so it can differ from currentDownloadInfo.
    ''' </summary>
    Private displayedDownload As AutoDownloadItem
    Private closeTimer As Timer
    ''' <summary>
    ''' Seconds left before auto close; counts down from 20 once per one-second tick.
    ''' </summary>
    Private closeCountdown As Integer
    Private mainForm As HistoryForm
    ''' <summary>
    ''' Title without a progress prefix, restored whenever no percentage should show.
    ''' </summary>
    Private originalTitle As String
    Private downloadCompleted As Boolean
    Private formActive As Boolean
    ''' <summary>
    ''' Guards Finish so statistics are logged once, even though Finish runs again from FormClosing
    ''' after CancelButton or the timer.
    ''' </summary>
    Private statsLogged As Boolean
    Private wasShown As Boolean

#Region "Timers"

    ''' <summary>
    ''' Stops the countdown and removes the seconds suffix from the close button; does nothing if
    ''' the timer was never created.
    ''' </summary>
    Private Sub StopCloseTimer()
        If Me.closeTimer Is Nothing Then
            Return
        End If
        Me.closeTimer.Stop()
        Me.CancelButton.Text = StringResources.AutoDownloadClose
    End Sub

    ''' <summary>
    ''' Starts the 20-second auto-close countdown, but only when the setting allows it and nothing
    ''' is downloading. The handlers are attached only when the timer is first created, so repeated
    ''' calls restart the countdown without adding duplicate handlers.
    ''' </summary>
    Private Sub StartCloseTimer()
        If Not Bootstrap.Settings.AutoCloseAutoDownload Then Return
        If Me.HasActiveDownload Then Return
        If Me.closeTimer Is Nothing Then
            Me.closeTimer = New Timer()
            Me.closeTimer.Interval = 1000
            AddHandler Me.BottomPanel.MouseEnter, AddressOf Me.BottomPanel_MouseEnter
            AddHandler Me.closeTimer.Tick, AddressOf Me.CloseTimer_Tick
        End If
        Me.closeCountdown = 20
        Me.CancelButton.Text = StringResources.AutoDownloadClose & " (20)"
        Me.closeTimer.Start()
    End Sub

#End Region

    <DebuggerStepThrough()>
    Protected Overrides Sub DefWndProc(ByRef msg As Message)
        ' A message numbered 161 closes the dropdown's items; WParam values 513 and 516 forward
        ' LParam as an int to the panel's mouse-down handling.
        If msg.Msg = 161 AndAlso Me.DidYouMeanPanel IsNot Nothing Then
            Me.DidYouMeanPanel.CloseItems()
        End If
        If CLng(msg.WParam) = 513 OrElse CLng(msg.WParam) = 516 Then
            If Me.DidYouMeanPanel IsNot Nothing Then
                Me.DidYouMeanPanel.OnParentMouseDown(CInt(msg.LParam))
            End If
        End If
        MyBase.DefWndProc(msg)
    End Sub

    ''' <summary>
    ''' Prefixes the title with a percentage while the window is inactive. This is used only in the
    ''' path without taskbar support, because the activation handlers and the other callers are
    ''' wired only then.
    ''' </summary>
    Private Sub UpdateTitle()
        If Me.searchText Is Nothing Then
            Return
        End If
        If Not Me.formActive Then
            If Me.downloadCompleted Then
                Me.Text = "100% " & Me.originalTitle
                Return
            End If
            Dim download As AutoDownloadItem = Me.currentDownloadInfo
            If download IsNot Nothing Then
                Dim operation As FileDownloader = download.DownloadOperation
                If operation IsNot Nothing AndAlso operation.GetEnabled() Then
                    Try
                        ' Progress is capped at 99 so that 100% appears only after completion; for
                        ' example, 0.996 gives CInt(99.6) = 100, which Min turns into 99. A
                        ' progress value that cannot convert raises an ArithmeticException, which
                        ' is swallowed and leaves the title as it was.
                        Me.Text = Math.Min(99, CInt(operation.GetProgress() * 100.0F)).ToString() & "% " & Me.originalTitle
                    Catch ex As ArithmeticException
                    End Try
                    Return
                End If
            End If
        End If
        Me.Text = Me.originalTitle
    End Sub

#Region "New Forms - Loads"

    ''' <summary>
    ''' Shared setup for both public entry points. The form starts at its minimum height, and
    ''' activation tracking is wired only when there is no taskbar.
    ''' </summary>
    Private Sub New()
        Me.InitializeComponent()
        Me.originalTitle = Me.Text
        Me.Height = Me.MinimumSize.Height

        If ProgressReporter.IsTaskbarSupported() Then
            Me.mainTaskbar = ShellTaskbar.Instance
        Else
            AddHandler Deactivate, AddressOf Me.AutoDownloadForm_Deactivate
            AddHandler Activated, AddressOf Me.AutoDownloadForm_Activated
        End If

        Me.OtherVersionLink.Text = StringResources.SearchAnotherVersion
    End Sub

    ''' <summary>
    ''' Input-box mode: searchText stays Nothing, so Load skips the search and waits until the
    ''' dropdown's item is selected.
    ''' </summary>
    Public Sub New(ByVal mainForm As HistoryForm)
        Me.New()
        Me.mainForm = mainForm
        Me.InputPanel.Visible = True
        Me.SearchBox.SetPlaceholder(StringResources.SearchBoxDefaultText)

        Me.DidYouMeanPanel.AttachedTextBox = Me.SearchBox
        Me.DidYouMeanPanel.AttachedButton = Me.SearchButton
        Me.DidYouMeanPanel.Items.Add(StringResources.SearchDropdownAutomatic)
        Me.DidYouMeanPanel.ShowItems()
        Me.SearchBox.Font = Me.Font
        AddHandler Me.DidYouMeanPanel.ItemSelected, AddressOf Me.DidYouMeanPanel_ItemSelected
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Direct mode used by Open; Load sees searchText set and searches at once.
    ''' </summary>
    Private Sub New(ByVal searchText As String, ByVal mainForm As HistoryForm)
        Me.New()
        Me.mainForm = mainForm
        Me.searchText = searchText
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    Public Shared Sub Open(ByVal searchText As String, ByVal mainForm As HistoryForm)
        Dim form As New AutoDownloadForm(searchText, mainForm)
        form.Show()
        form.Activate()
    End Sub
#End Region

#Region "Search features"

    ''' <summary>
    ''' Switches the form from input to search view and starts the session. Completion and value
    ''' callbacks go to OnSearchCompleted and OnSearchValueChanged, which are registered before the
    ''' session starts.
    ''' </summary>
    Private Sub StartSearch()
        Me.ProgressBar.Visible = True
        Me.searchWords = TextTokenizer.SplitWords(Me.searchText)

        Me.InputPanel.Visible = False
        Me.StatusLabel.Visible = True
        Me.StatusDetailsLabel.Visible = True
        Me.FullSearchLink.Visible = True
        ' The folder hint stays hidden after the user has used ChangeFolderLink once, because that
        ' link sets the setting.
        Me.ChangeFolderLink.Visible = Not Bootstrap.Settings.UserKnowsHowToChangeDefaultFolder

        Me.originalTitle = Me.searchText & " - Garbefen"
        Me.Text = Me.originalTitle
        Me.SetStatus(StringResources.AutoDownloadSearchingMusic, False)

        Me.fileSearch = New SearchSession(Me.searchText, False, GetType(BeeMp3Search), GetType(YouTubeSearch))
        Me.fileSearch.AddCompleted(AddressOf Me.OnSearchCompleted)
        Me.fileSearch.AddValueChanged(AddressOf Me.OnSearchValueChanged)
        Me.fileSearch.StartOnCurrentContext()
    End Sub

    Private Sub AutoDownloadForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.DownloadList.Visible = False
        Me.OpenFolderLink.Visible = False
        Me.FileInfoGroup.Visible = False

        ' Without a phrase, only the input panel's height is recomputed, the same way the
        ' dropdown's visibility changes do it.
        If Me.searchText IsNot Nothing Then
            Me.StartSearch()
        Else
            Me.DidYouMeanPanel_VisibleChanged(sender, e)
        End If
    End Sub
#End Region

#Region "Code to update this form each time the state of the search changed"

    ''' <summary>
    ''' Does nothing while an item is active; otherwise it resets the file fields and tries the next
    ''' best result.
    ''' </summary>
    Private Sub TryStartDownload()
        If Me.HasActiveDownload Then Return

        Me.BitrateEdit.Text = StringResources.AutoDownloadNotAvailable
        Me.DurationEdit.Text = StringResources.AutoDownloadNotAvailable
        Me.HostEdit.Text = StringResources.AutoDownloadNotAvailable
        Me.SizeEdit.Text = StringResources.AutoDownloadNotAvailable
        Me.TransferRateEdit.Text = String.Empty
        Me.DownloadNextBestResult()
    End Sub

    Private Sub OnSearchCompleted(ByVal search As SearchSession)
        ' A failed session returns silently, while one holding an error rethrows it on this
        ' callback.
        If search.IsFailed Then
            Return
        End If
        If search.HasError() Then
            Throw search.GetError()
        End If
        ' Gives a last chance to start when the trigger of more than 20 results was never reached.
        If Me.waitingForResults Then
            Me.TryStartDownload()
        End If
        ' When every search type failed, the user sees a report and the form finishes; it is not
        ' closed here.
        If search.AllFailed Then
            Bootstrap.Context.AnonymousReportingManager.ShowMessageReport(StringResources.AllErrors, Me)
            Me.Finish()
            Return
        End If
    End Sub

#End Region

#Region "Handling text events while searching"

    Private Sub OnSearchValueChanged(ByVal value As Object)
        ' Result batches only fill the list, keeping UrlSource entries that match all query words,
        ' and then return; the count check below runs only on the other values the session
        ' reports.
        If TypeOf value Is LibraryCollection Then
            SyncLock Me.searchResults
                For Each result As SearchResult In DirectCast(value, LibraryCollection).Items
                    If TypeOf result Is UrlSource AndAlso result.MatchesAllQueryWords Then
                        Me.searchResults.Add(DirectCast(result, UrlSource))
                    End If
                Next
            End SyncLock
            Return
        End If

        If Not Me.HasActiveDownload Then
            Me.StatusDetailsLabel.Text = Me.fileSearch.Summary
        End If

        ' Waits until more than 20 results exist before picking, so relevance is compared over a
        ' usable set; for example, the 21st kept result lets the first download start.
        If Me.searchResults.Count > 20 AndAlso Me.waitingForResults Then
            Me.TryStartDownload()
        End If
    End Sub

    ''' <summary>
    ''' Callers must clear currentDownloadInfo first, through CancelCurrentDownload or by setting it
    ''' to Nothing, or this throws.
    ''' </summary>
    Private Sub DownloadNextBestResult()
        If Me.HasActiveDownload Then
            Throw New InvalidOperationException()
        End If

        Me.SetMarquee()

        Dim source As UrlSource = Me.GetNextBestResult()

        ' With nothing to pick, a completed search ends in the final no-results state. If the
        ' search is still running, the form goes back to waiting so a later value or completion
        ' callback retries.
        If source Is Nothing Then
            If Me.fileSearch.IsCompleted Then
                Me.searchExhausted = True
                Me.SetStatus(StringResources.AutoDownloadNoRelevantResults, True)
                Me.ProgressBar.Value = 0
                Me.ProgressBar.Style = ProgressBarStyle.Continuous
                If Me.mainTaskbar IsNot Nothing Then
                    Me.mainTaskbar.SetProgressValue(1, 1, Me.Handle)
                    Me.mainTaskbar.SetProgressState(TaskbarProgressState.NoProgress, Me.Handle)
                End If
                Me.OtherVersionLink.Visible = False
            Else
                Me.waitingForResults = True
                Me.SetStatus(StringResources.AutoDownloadSearchingMusic, False)
            End If
        Else
            Me.StartDownload(source)
        End If
    End Sub

    ''' <summary>
    ''' Registers the source as tried before building the item, so even a failed start is not picked
    ''' again. The item's events come back through CurrentDownload_Started and
    ''' CurrentDownload_Completed. It also rebuilds the keyword links that let the user rule out
    ''' words.
    ''' </summary>
    Private Sub StartDownload(ByVal source As UrlSource)
        Dim filter As New KeywordFilter()
        filter._owner = Me
        Me.DownloadList.Visible = True
        Me.OpenFolderLink.Visible = True
        Me.OtherVersionLink.Visible = True
        Me.downloadCompleted = False
        Me.triedUrls.Add(source.RawUrl)

        Me.currentDownloadInfo = New AutoDownloadItem(source, Me.triedUrls)
        Me.currentDownloads.Add(Me.currentDownloadInfo)
        AddHandler Me.currentDownloadInfo.Completed, AddressOf Me.CurrentDownload_Completed
        AddHandler Me.currentDownloadInfo.Started, AddressOf Me.CurrentDownload_Started
        If Me.displayedDownload Is Nothing Then
            Me.displayedDownload = Me.currentDownloadInfo
        End If

        Me.UpdateFileInfo()

        Me.FileInfoGroup.Visible = True
        Me.currentDownloadInfo.Start()
        Me.SetStatus(String.Format(StringResources.AutoDownloadDownloading, source.Name), False)

        filter._stopWords = New String() {"mp3", "download", "the", "of"}
        Dim words() As String = TextTokenizer.SplitWords(Me.currentDownloadInfo.Name)
        ' A word is offered for removal only if it already appeared in an earlier tried name,
        ' because seenWords is extended after this filter runs, so keep the AddRange below the
        ' ToList. Example: search "song", first name gives {song, live}, nothing offered; second
        ' name gives {song, live, remix}, only "live" is offered, since "song" is in the search
        ' and "remix" has not been seen before.
        Dim newWords As List(Of String) = words.Where(New Func(Of String, Boolean)(AddressOf filter.IsUsableWord)).Distinct().ToList()

        Me.seenWords.AddRange(words)
        If newWords.Count > 0 Then
            ' The controls are copied to a list first, because removing them while enumerating the
            ' collection itself would break the loop; the header label is kept.
            For Each c As Control In Me.KeywordPanel.Controls.Cast(Of Control)().ToList()
                If Not ReferenceEquals(c, Me.RemoveKeywordsLabel) Then
                    Me.KeywordPanel.Controls.Remove(c)
                End If
            Next

            Dim link As KeywordFilter.SuggestionLink = Nothing
            For Each word As String In newWords
                ' Each link gets its own word, label and filter right after being built, so only
                ' the fields set below take effect.
                link = New KeywordFilter.SuggestionLink(link)
                link._filter = filter
                link._link = New LinkLabel()
                link._link.LinkColor = Color.DarkRed
                link._link.Font = Me.Font
                link._link.Text = word
                link._link.Margin = New Padding(0, 0, 6, 0)
                link._link.AutoSize = True
                link._word = word
                ' A click routes through SuggestionLink.Dismiss to ExcludeWord, which removes this
                ' label and moves on to another result.
                AddHandler link._link.Click, AddressOf link.OnClick
                Me.KeywordPanel.Controls.Add(link._link)
            Next
            Me.KeywordPanel.Visible = True
        Else
            Me.KeywordPanel.Visible = False
        End If
    End Sub

    Private Sub SetMarquee()
        Me.ProgressBar.Style = ProgressBarStyle.Marquee
        If Me.mainTaskbar IsNot Nothing Then
            Me.mainTaskbar.SetProgressState(TaskbarProgressState.Indeterminate, Me.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Infinite rates are ignored. The rate shows only while the displayed item is downloading,
    ''' even though the caller reports the current item's speed.
    ''' </summary>
    Private Sub UpdateTransferRate(ByVal rawTransferRate As Single)
        If Single.IsInfinity(rawTransferRate) Then
            Return
        End If

        If Me.displayedDownload.Status = AutoDownloadItem.DownloadStatus.Downloading Then
            Me.TransferRateEdit.Text = ByteSize.Format(CLng(rawTransferRate), "0", ByteSize.Unit.Auto) & " / sec"
        End If
    End Sub

    Private Sub UpdateProgress(ByVal progress As Single)
        If Not Me.HasActiveDownload Then Return
        ' Progress runs from 0 to 1 and is scaled to the bar; the taskbar uses a fixed scale of
        ' 256, so 0.5 becomes 128 of 256.
        Me.ProgressBar.Value = CInt(progress * Me.ProgressBar.Maximum)
        If Me.mainTaskbar IsNot Nothing Then
            Me.mainTaskbar.SetProgressValue(CInt(progress * 256.0F), 256, Me.Handle)
        Else
            Me.UpdateTitle()
        End If
    End Sub

    ''' <summary>
    ''' An enabled operation shows a real progress bar. A disabled one goes back to marquee, unless
    ''' the search is exhausted and the bar should stay still.
    ''' </summary>
    Private Sub OnEnabledChanged(ByVal enabled As Boolean)
        If Not Me.HasActiveDownload Then
            Return
        End If

        If enabled Then
            Me.ProgressBar.Style = ProgressBarStyle.Continuous
            If Me.mainTaskbar IsNot Nothing Then
                Me.mainTaskbar.SetProgressState(TaskbarProgressState.Normal)
            End If
        ElseIf Not Me.searchExhausted Then
            Me.SetMarquee()
        End If
    End Sub

    Private Sub OnDownloadCompleted(ByVal operation As FileDownloader)
        If operation.IsFailed Then
            Return
        End If

        ' An errored item loses its list row and is dropped before the next result is tried; this
        ' order is needed because DownloadNextBestResult throws while an item is active.
        If operation.HasError() Then
            Me.DownloadList.Items.Remove(Me.currentDownloadInfo.Item)
            Me.currentDownloadInfo = Nothing
            Me.DownloadNextBestResult()
        End If

        ' Success stops waiting for results, which keeps later search callbacks from starting
        ' another download, and it marks the title as 100% in the path without a taskbar.
        If operation.IsSucceeded Then
            Me.waitingForResults = False
            Me.OtherSearchLink.Visible = True
            Me.CancelButton.Text = StringResources.AutoDownloadClose

            Me.SetStatus(StringResources.DownloadFinished, True)
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
            Me.UpdateFileInfo()
            Me.currentDownloadInfo = Nothing
            Me.downloadCompleted = True
            If Me.mainTaskbar Is Nothing Then
                Me.UpdateTitle()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The word is recorded before the next pick so that GetNextBestResult already skips names
    ''' containing it; the cancel must come first or DownloadNextBestResult throws.
    ''' </summary>
    Private Sub ExcludeWord(ByVal word As String, ByVal linkLbl As LinkLabel)
        linkLbl.Parent.Controls.Remove(linkLbl)
        Me.excludedWords.Add(word)
        Me.CancelCurrentDownload()
        Me.DownloadNextBestResult()
    End Sub

    ''' <summary>
    ''' Shows the status line, optionally in bold, and clears the details line
    ''' </summary>
    Private Sub SetStatus(ByVal status As String, Optional ByVal bold As Boolean = False)
        ' A new Font is built from the current one each time, so only the style changes.
        Me.StatusLabel.Font = New Font(Me.StatusLabel.Font, If(bold, FontStyle.Bold, FontStyle.Regular))
        Me.StatusLabel.Text = status
        Me.StatusDetailsLabel.Text = String.Empty
    End Sub

#End Region

#Region "Shortcut Properties"

    Public ReadOnly Property HasActiveDownload() As Boolean
        Get
            If Me.currentDownloadInfo IsNot Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Refreshes the details group from displayedDownload, which must be set. Fields fall back to
    ''' "not available" unless the item supplies data.
    ''' </summary>
    Private Sub UpdateFileInfo()
        Me.BitrateEdit.Text = StringResources.AutoDownloadNotAvailable
        Me.DurationEdit.Text = StringResources.AutoDownloadNotAvailable
        Me.SizeEdit.Text = StringResources.AutoDownloadNotAvailable

        Me.BitrateEdit.ForeColor = Color.Black
        Me.DurationEdit.ForeColor = Color.Black
        Me.SizeEdit.ForeColor = Color.Black
        Me.PlayButton.Enabled = Not Me.displayedDownload.Deleted
        ' Delete and restore are allowed only for finished items; play stays enabled until the
        ' item is marked deleted.
        Me.RemoveButton.Enabled = (Me.displayedDownload.Status = AutoDownloadItem.DownloadStatus.Ready)
        Me.RemoveButton.Text = If(Me.displayedDownload.Deleted, StringResources.AutoDownloadRestore, StringResources.AutoDownloadDelete)
        If Me.displayedDownload.Status = AutoDownloadItem.DownloadStatus.Downloading Then
            Me.UpdateTransferRate(Me.displayedDownload.DownloadOperation.GetSpeed())
        End If

        ' A size of -1 means unknown and leaves the field as "not available".
        If Me.displayedDownload.Size <> -1 Then
            Me.SizeEdit.Text = ByteSize.Format(Me.displayedDownload.Size, Nothing, ByteSize.Unit.Auto)
        End If
        Me.FileInfoGroup.Text = Me.displayedDownload.Name
        Me.FileInfoGroup.Text = Me.displayedDownload.Name
        Dim thisInfo As Mp3Info
        Dim isDownloading As Boolean = Me.displayedDownload.Status = AutoDownloadItem.DownloadStatus.Downloading
        Me.TransferRateEdit.Visible = isDownloading
        Me.SpeedLabel.Visible = isDownloading

        Me.HostEdit.Text = Me.displayedDownload.Song.Host

        thisInfo = Me.displayedDownload.Mp3Info
        ' Parsed values below 110 kbps or 50 seconds are shown in red. For example, 96 kbps turns
        ' red, and a duration of 245 seconds shows as 00:04:05.
        If thisInfo.IsParsed Then
            If thisInfo.Bitrate < 110 Then
                Me.BitrateEdit.ForeColor = Color.Red
            End If
            If thisInfo.Duration < 50 Then
                Me.DurationEdit.ForeColor = Color.Red
            End If
            Me.BitrateEdit.Text = thisInfo.Bitrate.ToString() & " kbps"
            Me.DurationEdit.Text = (New TimeSpan(0, 0, thisInfo.Duration)).ToString()
        End If
    End Sub

    ''' <summary>
    ''' Get the next best result from those found so far
    ''' </summary>
    Private Function GetNextBestResult() As UrlSource
        Dim filter As TitleWordFilter = Nothing
        Dim ret As UrlSource = Nothing

        ' Chooses the highest Relevance among untried results. A result is kept only if its
        ' bitrate is unknown (0) or at least 94, its duration is unknown (zero ticks) or at least
        ' 30 seconds, and its name holds no excluded word. Ties keep the earlier result. For
        ' example, with A at relevance 5 and 128 kbps, and B at relevance 7 and 64 kbps, A is
        ' returned.
        SyncLock Me.searchResults
            For Each currentCheck As UrlSource In Me.searchResults
                ' A filter object is built each pass only to carry this name's words into the
                ' ContainsWord delegate.
                filter = New TitleWordFilter(filter)

                ' this one has already been tried
                If Me.triedUrls.Contains(currentCheck.RawUrl) Then
                    Continue For
                End If

                If currentCheck.Bitrate = 0 OrElse currentCheck.Bitrate >= 94 Then
                    If currentCheck.Duration.Ticks <> 0 AndAlso currentCheck.Duration.TotalSeconds < 30 Then
                        Continue For
                    End If

                    ' skip names holding a word the user left out
                    filter._titleWords = TextTokenizer.SplitWords(currentCheck.Name)
                    If Me.excludedWords.Any(New Func(Of String, Boolean)(AddressOf filter.ContainsWord)) Then
                        Continue For
                    End If

                    If ret Is Nothing Then
                        ret = currentCheck
                    ElseIf currentCheck.Relevance > ret.Relevance Then
                        ret = currentCheck
                    End If
                End If
            Next
        End SyncLock
        Return ret
    End Function

    ''' <summary>
    ''' Used by every closing path, so it must tolerate repeats: cancelling twice is harmless, and
    ''' statsLogged stops a second log. If no search ever started, nothing is logged.
    ''' </summary>
    Private Sub Finish()
        Me.StopCloseTimer()
        Me.CancelCurrentDownload()

        If Me.fileSearch IsNot Nothing Then

            ' Stop searching
            Me.fileSearch.Cancel()

            If Me.statsLogged Then Return
            Me.statsLogged = True
            ' Logs the phrase, each started item's serialized info joined by "|;|", and the
            ' excluded words joined by ";".
            Bootstrap.LogStat("AutoDload", Me.searchText, String.Join("|;|", Me.currentDownloads.Select(Function(download As AutoDownloadItem) download.SerializedInfo).ToArray()), String.Join(";", Me.excludedWords.ToArray()), Bootstrap.Settings.AlwaysUseStreamingProxy)
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        Me.Finish()
        Me.Close()
    End Sub

    Private Sub FullSearchLink_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowMainForm()
    End Sub

    Private Sub FullSearchLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles FullSearchLink.LinkClicked
        Me.StopCloseTimer()
        Me.ShowMainForm()
    End Sub

    ''' <summary>
    ''' Hands the phrase to the main window, creating a new one if it was never given or has been
    ''' disposed, and then closes this form.
    ''' </summary>
    Private Sub ShowMainForm()
        Me.CancelCurrentDownload()

        If Me.mainForm Is Nothing OrElse Me.mainForm.IsDisposed Then
            Me.mainForm = New HistoryForm()
            Me.mainForm.Show()
        End If

        Me.mainForm.Activate()
        Me.mainForm.StartSearch(Me.searchText, SortOrder.Ascending)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Safe when nothing is active; the reference is always cleared so HasActiveDownload turns
    ''' false.
    ''' </summary>
    Private Sub CancelCurrentDownload()
        If Me.currentDownloadInfo IsNot Nothing Then
            Me.currentDownloadInfo.Cancel()
        End If
        Me.currentDownloadInfo = Nothing
    End Sub

    ''' <summary>
    ''' Only toggles the Deleted mark; the file itself is deleted in FormClosing, so the user can
    ''' restore it until the form closes.
    ''' </summary>
    Private Sub RemoveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveButton.Click
        Me.StopCloseTimer()
        Dim downl As AutoDownloadItem = Me.displayedDownload
        Try
            If downl.Deleted Then
                downl.Deleted = False
            Else
                downl.Deleted = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Me.UpdateFileInfo()
    End Sub

    Private Sub DownloadList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DownloadList.SelectedIndexChanged
        ' Mono raises this when a failed download's row is removed, which can leave the list empty.
        If Me.DownloadList.Items.Count = 0 Then Return
        ' Without exactly one selected row, the last row, which is the newest started item, is
        ' shown.
        If Me.DownloadList.SelectedItems.Count <> 1 Then
            ' the last item if none is selected
            Me.displayedDownload = CType(Me.DownloadList.Items(Me.DownloadList.Items.Count - 1).Tag, AutoDownloadItem)
        Else
            Me.displayedDownload = CType(Me.DownloadList.SelectedItems(0).Tag, AutoDownloadItem)
        End If

        Me.UpdateFileInfo()
    End Sub

    Private Sub DownloadList_ItemActivate(ByVal sender As Object, ByVal e As EventArgs) Handles DownloadList.ItemActivate
        If Me.displayedDownload Is Nothing Then Return
        If Me.displayedDownload.Deleted Then Return

        ' Double-clicking a row opens the file in the media player unless it is marked deleted.
        ShellLauncher.OpenWithMediaPlayer(Me.displayedDownload.ActualPath)
    End Sub

    Private Sub PlayButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PlayButton.Click
        Me.displayedDownload.Play(Me)
        ' After playing, the form begins its auto-close countdown, which moving the mouse over the
        ' bottom panel or using the links cancels.
        Me.StartCloseTimer()
    End Sub

    Private Sub AutoDownloadForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Shown can fire again, for example after OtherSearchLink's Hide; the flag keeps the focus
        ' and marquee setup to the first time.
        If Me.wasShown Then
            Return
        End If
        Me.wasShown = True
        If Me.searchText Is Nothing Then
            Me.SearchBox.Focus()
        Else
            Me.SetMarquee()
        End If
    End Sub

    ''' <summary>
    ''' Files of items still marked deleted are removed here; failures are ignored, so a file in use
    ''' stays on disk.
    ''' </summary>
    Private Sub AutoDownloadForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Finish()
        For Each dl As AutoDownloadItem In Me.currentDownloads
            If dl.Deleted Then
                Try
                    File.Delete(dl.ActualPath)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    Private Sub DidYouMeanPanel_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DidYouMeanPanel.VisibleChanged, DidYouMeanPanel.SizeChanged
        ' Fits the input panel to the search box plus the dropdown when it is visible, with a
        ' 2-pixel gap; for example, a Top of 10, a box height of 20 and a visible panel of 60 give
        ' 92.
        Me.InputPanel.Height = Me.SearchBox.Top + Me.SearchBox.Height + If(Me.DidYouMeanPanel.Visible, Me.DidYouMeanPanel.Height + 2, 0)
    End Sub

    Private Sub ChangeFolderLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles ChangeFolderLink.LinkClicked
        ' Setting this flag hides the folder hint on later searches.
        Bootstrap.Settings.UserKnowsHowToChangeDefaultFolder = True
        My.Forms.SettingsForm.SettingsTabControl.SelectedTab = My.Forms.SettingsForm.DownloadsTab
        My.Forms.SettingsForm.ShowDialog(Me)
    End Sub

    Private Sub OpenFolderLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles OpenFolderLink.LinkClicked
        ' A finished, kept file is selected in Explorer; in every other case the downloads folder
        ' is opened.
        If Me.displayedDownload.Status = AutoDownloadItem.DownloadStatus.Ready AndAlso Not Me.displayedDownload.Deleted Then
            ShellLauncher.SelectFileInExplorer(Me.displayedDownload.ActualPath)
        Else
            ShellLauncher.StartProcess(Bootstrap.Settings.DownloadsFolder)
        End If
    End Sub

    ''' <summary>
    ''' Skips the current file in favour of the next best result; the cancel must come before
    ''' DownloadNextBestResult.
    ''' </summary>
    Private Sub OtherVersionLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles OtherVersionLink.LinkClicked
        Me.FullSearchLink.Focus()
        Me.StopCloseTimer()
        Me.CancelCurrentDownload()
        Me.DownloadNextBestResult()
    End Sub

    ''' <summary>
    ''' Replaces this form with a fresh input-box form at the same location; Finish logs and cancels
    ''' before the swap.
    ''' </summary>
    Private Sub OtherSearchLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles OtherSearchLink.LinkClicked
        Me.Finish()
        Me.Hide()
        Dim newForm As AutoDownloadForm
        newForm = New AutoDownloadForm(Me.mainForm)
        newForm.StartPosition = FormStartPosition.Manual
        newForm.Location = Me.Location
        newForm.Show()
        Me.Close()
    End Sub

    Private Sub BottomPanel_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        Me.StopCloseTimer()
    End Sub

    ''' <summary>
    ''' At one tick per second, the 20th tick reaches zero and closes the form through Finish.
    ''' </summary>
    Private Sub CloseTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Me.closeCountdown -= 1
        Me.CancelButton.Text = StringResources.AutoDownloadClose & " (" & Me.closeCountdown.ToString() & ")"
        If Me.closeCountdown = 0 Then
            Me.closeTimer.Stop()
            Me.Finish()
            Me.Close()
        End If
    End Sub

    Private Sub AutoDownloadForm_Deactivate(ByVal sender As Object, ByVal e As EventArgs)
        Me.formActive = False
        Me.UpdateTitle()
    End Sub

    Private Sub AutoDownloadForm_Activated(ByVal sender As Object, ByVal e As EventArgs)
        Me.formActive = True
        Me.UpdateTitle()
    End Sub

    ''' <summary>
    ''' Input with no words is ignored. Any selected item starts the search with the text typed in
    ''' the box.
    ''' </summary>
    Private Sub DidYouMeanPanel_ItemSelected(ByVal index As Integer, ByVal keepControlStyle As Boolean)
        If TextTokenizer.SplitWords(Me.SearchBox.Text).Length = 0 Then
            Return
        End If
        Me.InputPanel.Visible = False
        Me.searchText = Me.SearchBox.Text
        Me.SetMarquee()
        Me.StartSearch()
    End Sub

    ''' <summary>
    ''' A finished item below the low-bitrate threshold is dropped and another result is tried; the
    ''' cancel comes first so DownloadNextBestResult does not throw.
    ''' </summary>
    Private Sub CurrentDownload_Completed()
        Me.UpdateFileInfo()
        If Me.currentDownloadInfo IsNot Nothing AndAlso Me.currentDownloadInfo.IsLowBitrate() Then
            Me.CancelCurrentDownload()
            Me.DownloadNextBestResult()
        End If
    End Sub

    Private Sub CurrentDownload_Started()
        ' Runs once the item's operation exists. The list row and the operation's progress,
        ' enabled, completed and speed handlers are attached only here.
        Dim operation As FileDownloader = Me.currentDownloadInfo.DownloadOperation
        Me.SetStatus(String.Format(StringResources.DownloadDownloadingFrom, Me.currentDownloadInfo.Name, New Uri(Me.currentDownloadInfo.Song.ResolveUrl()).Host), False)
        Me.DownloadList.Items.Add(Me.currentDownloadInfo.Item)
        ' The list grows by 18 pixels per row up to 4 rows plus 5 pixels: 1 row gives 23, and 6
        ' rows give 77.
        Me.DownloadList.Height = 5 + Math.Min(Me.DownloadList.Items.Count, 4) * 18
        AddHandler operation.ProgressChanged, AddressOf Me.UpdateProgress
        AddHandler operation.EnabledChanged, AddressOf Me.OnEnabledChanged
        operation.AddCompleted(AddressOf Me.OnDownloadCompleted)
        AddHandler operation.SpeedChanged, AddressOf Me.UpdateTransferRate
    End Sub

#Region "Embedded Classes"

    ''' <summary>
    ''' Supplies the predicate StartDownload uses to choose suggestion words, reading the owning
    ''' form's seen and search words.
    ''' </summary>
    Friend Class KeywordFilter
        Public _stopWords() As String
        Public _owner As AutoDownloadForm

        Public Sub New()
        End Sub

        Public Function IsUsableWord(ByVal word As String) As Boolean
            ' A word is rejected if it has one character or fewer, was never seen in an earlier
            ' name, is part of the search, starts with a digit, or is a stop word. For example,
            ' with "love" seen before and searched "song", "love" passes, while "2010" and "mp3"
            ' fail.
            If word.Length <= 1 OrElse Not Me._owner.seenWords.Contains(word) OrElse Me._owner.searchWords.Contains(word) OrElse Char.IsDigit(word(0)) OrElse Me._stopWords.Contains(word) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Ties one suggestion label to its word and filter, so a click can reach the owning form.
        ''' </summary>
        Friend Class SuggestionLink
            Public _word As String
            Public _link As LinkLabel
            Public _filter As KeywordFilter

            Public Sub New(ByVal original As SuggestionLink)
                If original IsNot Nothing Then
                    Me._word = original._word
                    Me._link = original._link
                End If
            End Sub

            <DebuggerStepThrough()>
            Public Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
                Me.Dismiss()
            End Sub

            Public Sub Dismiss()
                Me._filter._owner.ExcludeWord(Me._word, Me._link)
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Holds one result name's words so that excludedWords.Any can test them through ContainsWord.
    ''' </summary>
    Friend Class TitleWordFilter
        Public _titleWords() As String

        Public Sub New(ByVal original As TitleWordFilter)
            If original IsNot Nothing Then
                Me._titleWords = original._titleWords
            End If
        End Sub

        Public Function ContainsWord(ByVal word As String) As Boolean
            Return Me._titleWords.Contains(word)
        End Function
    End Class
#End Region

End Class
