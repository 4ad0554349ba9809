' Holds the application-wide settings and context, and runs startup work. StartPollTimer's
' one-second timer fires its handler once. Unless the application is refreshing, that handler logs
' a start stat, checks for updates, rebuilds the taskbar jump list and arms a two-second one-shot
' timer that uploads queued stats off the UI thread. Recent file paths live in one pipe-separated
' setting that AddRecentItem prepends to and UpdateJumplist prunes, both under JumplistLock. Stats
' go as tab-separated lines into Stats.dat under StatLock, and a file past a size threshold moves
' to a queue folder that UploadStats sends and empties.
Imports System.Threading
Imports System.Timers
Imports System.Globalization
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized

Module Bootstrap
    Private _context As ApplicationInfo
    Private _settings As AppSettings
    Private logInitialized As Boolean
    Private logWriter As StreamWriter
    Private statsFilePath As String
    Private JumplistInitTimer As System.Windows.Forms.Timer
    Private statsUploaderTimer As System.Timers.Timer
    Private AutomaticModeTaskTitle As String
    Private DownloadFromYouTubeTaskTitle As String
    Private RecentCategoryTitle As String
    Private statsWriter As StreamWriter
    Private statsInitialized As Boolean
    Private ReadOnly JumplistLock As New Object
    Private ReadOnly StatLock As New Object

    ''' <summary>
    ''' Every type listed here must carry an EngineAttribute, because LogEnginesPreferences takes
    ''' element 0 of its attributes without a check; this order is also the order of entries in the
    ''' EnginesPreferences stat.
    ''' </summary>
    Public ReadOnly EngineTypes As Type() = New Type() {GetType(TopinWebSearch), GetType(BeeMp3Search), GetType(DilanDauSearch), GetType(FourSharedEngine), GetType(GoEarSearch), GetType(ProstoPleerSearch), GetType(SocBaySearch), GetType(SosoSearch), GetType(TagooSearch), GetType(TinySongSearch), GetType(WrzutaSearch), GetType(YouTubeSearch)}

    Public ReadOnly Property Context As ApplicationInfo
        Get
            Return _context
        End Get
    End Property

    Public ReadOnly Property Settings As AppSettings
        Get
            Return _settings
        End Get
    End Property

    ''' <summary>
    ''' The resource text holds literal \n sequences, which become line breaks, and its {0} receives
    ''' the engine name; only OK leads to an update check owned by the given window.
    ''' </summary>
    Public Sub ShowWarning(ByVal engineName As String, ByVal owner As IWin32Window)
        If MessageBox.Show(String.Format(StringResources.UnsupportedSearchEngineCheckUpdate.Replace("\n", vbCrLf), engineName), Context.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.OK Then
            Context.UpdateManager.CheckForUpdates(owner)
        End If
    End Sub

    ''' <summary>
    ''' Must run before anything reads Settings or Context, since both properties return Nothing
    ''' until these fields are assigned.
    ''' </summary>
    Friend Sub InitializeSettings()
        _settings = New AppSettings()
        _context = New ApplicationInfo()
    End Sub

    ''' <summary>
    ''' Pairs each fixed key with its localized text; Populate is called on the result before the
    ''' survey dialog receives it.
    ''' </summary>
    Private Function CreateUninstallReasons() As UninstallReasonList
        Dim reasons As New UninstallReasonList()
        reasons.AddReason("SlowStartup", StringResources.UninstallSlowStartup)
        reasons.AddReason("SlowDownloads", StringResources.UninstallSlowDownloads)
        reasons.AddReason("UnreliableDownloads", StringResources.UninstallUnreliableDownloads)
        reasons.AddReason("SongsNotFound", StringResources.UninstallSongsNotFound)
        reasons.AddReason("DifficultUse", StringResources.UninstallDifficultUse)
        reasons.AddReason("Reinstall", StringResources.UninstallReinstall)
        reasons.AddReason("NoNeed", StringResources.UninstallNoNeed)
        reasons.AddReason("LacksFeatures", StringResources.UninstallLacksFeatures)
        Return reasons
    End Function

    ''' <summary>The uninstall survey (/Uninstall): the feedback dialog listing the reasons.</summary>
    Friend Sub ShowUninstallSurvey()
        Dim reasons = CreateUninstallReasons()
        reasons.Populate()
        Using dialog As New ErrorDialog(Context, reasons)
            dialog.ShowDialog()
        End Using
    End Sub

    Public ReadOnly Property LogFilePath As String
        Get
            Return Settings.UserLocalAppData & "\Garbefen.log"
        End Get
    End Property

    ''' <summary>
    ''' Each line is stamped with the local time from Now, formatted by the current culture, and
    ''' flushed at once, so the file stays current even if the process ends abruptly.
    ''' </summary>
    Public Sub WriteLog(ByVal message As String)
        If Not Settings.EnableLogFile Then Return

        ' The log file is opened on the first write, and again after ClearLog. The flag is set even
        ' if opening fails, so later calls return at the null check without retrying.
        If Not logInitialized Then
            Try
                ' Append keeps lines from earlier sessions, and FileShare.Read lets the log be
                ' read while this writer holds it open.
                Dim stream As FileStream = File.Open(LogFilePath, FileMode.Append, FileAccess.Write, FileShare.Read)
                logWriter = New StreamWriter(stream, System.Text.Encoding.UTF8)
            Catch ex As Exception
            End Try
            logInitialized = True
        End If

        If logWriter Is Nothing Then Return

        logWriter.WriteLine("[" & Now.ToString() & "] " & message)
        logWriter.Flush()
    End Sub

    Public Sub ClearLog()
        ' The writer is closed first so that its open handle does not block the delete below.
        If logWriter IsNot Nothing Then
            logWriter.Close()
        End If
        ' logInitialized is cleared, so the next WriteLog opens a new log.
        logWriter = Nothing
        logInitialized = False
        File.Delete(LogFilePath)
    End Sub

    ''' <summary>
    ''' Deletes the whole upload queue, swallowing errors such as a missing folder, then closes and
    ''' deletes the current Stats.dat; when no writer is open, Stats.dat is left in place and
    ''' statsInitialized is unchanged.
    ''' </summary>
    Public Sub ClearStats()
        SyncLock StatLock
            Try
                Directory.Delete(StatsQueueFolder, True)
            Catch ex As Exception
            End Try

            If statsWriter IsNot Nothing Then
                statsWriter.Close()
                statsWriter = Nothing
                ' The next LogStat opens a new Stats.dat.
                statsInitialized = False
                File.Delete(statsFilePath)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Defers startup work by one second on the UI thread; the tick handler stops the timer on its
    ''' first run, so the work below it happens at most once.
    ''' </summary>
    Public Sub StartPollTimer()
        JumplistInitTimer = New System.Windows.Forms.Timer()
        JumplistInitTimer.Interval = 1000
        AddHandler JumplistInitTimer.Tick, AddressOf InitializeJumplistTimer_Tick
        JumplistInitTimer.Start()
    End Sub

    Private Sub InitializeJumplistTimer_Tick(sender As Object, e As EventArgs)
        ' A tick after the timer has been stopped does nothing.
        If Not JumplistInitTimer.Enabled Then Return

        JumplistInitTimer.Stop()

        ' While the application is refreshing, the tick ends here with the timer already stopped,
        ' so none of the startup work below runs unless the timer is started again.
        If My.Application.IsRefreshing Then
            Return
        End If

        LogStat("Started", Context.GetWindowsVersion().ToString())

        Context.UpdateManager.CheckAutomatically()

        ' System.Timers.Timer raises Elapsed on a thread-pool thread, so OnTimeEvent runs off the
        ' UI thread; with AutoReset False it fires once, two seconds from here.
        statsUploaderTimer = New System.Timers.Timer(2000)
        statsUploaderTimer.AutoReset = False
        AddHandler statsUploaderTimer.Elapsed, AddressOf OnTimeEvent
        statsUploaderTimer.Start()

        RefreshJumpList()
    End Sub

    ''' <summary>
    ''' Shows an empty form minimized, then builds the jump list synchronously on the calling
    ''' thread, unlike RefreshJumpList, which queues the rebuild.
    ''' </summary>
    Public Sub ShowHiddenForm()
        Dim form As New Form
        form.WindowState = FormWindowState.Minimized
        form.Show()

        InitializeJumpList()
    End Sub

    Public Sub InitializeJumpList()
        AutomaticModeTaskTitle = StringResources.JumpListAutomaticMode
        DownloadFromYouTubeTaskTitle = StringResources.JumpListDownloadFromYoutube
        RecentCategoryTitle = StringResources.JumpListRecent

        UpdateJumplist()
    End Sub

    ''' <summary>
    ''' When HelpImproveThrottle(1) allows, about one run in 30 starts the launcher with
    ''' /SchedulePerformanceTest, since Next(30) returns 0 to 29 and only 7 matches. Launch and
    ''' upload failures are swallowed, so the proxy test still runs.
    ''' </summary>
    Private Sub OnTimeEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If Context.HelpImproveThrottle(1) Then
            Dim generator As New Random()
            If generator.Next(30) = 7 Then
                Dim launcher = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\GarbefenJumplistLauncher.exe"
                Try
                    Process.Start(launcher, "/SchedulePerformanceTest")
                Catch ex As Exception
                End Try

            End If
        End If

        If Settings.HelpImprove Then
            Try
                UploadStats()
            Catch ex As Exception
            End Try
        End If

        If Not Settings.IsStreamingProxyTested Then
            StreamingProxy.TestStreamingProxy()
        End If

    End Sub

    ''' <summary>
    ''' New entries go to the front, so the list is newest first; a path added twice appears twice,
    ''' and trimming to 30 existing files happens in UpdateJumplist.
    ''' </summary>
    Public Sub AddRecentItem(ByVal url As String)

        ' Under JumplistLock, so a rebuild cannot write back a list read before this entry.
        SyncLock JumplistLock
            Dim items = CStr(Settings("RecentItems"))
            ' CStr of an unset setting gives Nothing, which is treated as empty, so the first
            ' entry becomes the path followed by a bare separator.
            If String.IsNullOrEmpty(items) Then items = String.Empty
            ' For example, adding C:\b.mp3 to "C:\a.mp3|" gives "C:\b.mp3|C:\a.mp3|"; the trailing
            ' empty piece is dropped later by IsFileAvailable.
            items = url & "|" & items
            Settings("RecentItems") = items
        End SyncLock

        RefreshJumpList()
    End Sub

    ''' <summary>
    ''' Titles are reloaded from resources on the calling thread, then the rebuild runs on a
    ''' thread-pool thread.
    ''' </summary>
    Public Sub RefreshJumpList()
        AutomaticModeTaskTitle = StringResources.JumpListAutomaticMode
        DownloadFromYouTubeTaskTitle = StringResources.JumpListDownloadFromYoutube
        RecentCategoryTitle = StringResources.JumpListRecent

        ThreadPool.QueueUserWorkItem(AddressOf UpdateJumplist)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole jump list from the RecentItems setting, so each call replaces what the
    ''' previous one set. Returns early on platforms without taskbar support.
    ''' </summary>
    Private Sub UpdateJumplist()
        If Not ShellTaskbar.IsPlatformSupported Then
            Return
        End If
        SyncLock JumplistLock
            Try
                Dim appJumpList = JumpList.CreateJumpList()
                Dim recentCategory = New JumpListCustomCategory(RecentCategoryTitle)

                Dim launcher = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\GarbefenJumplistLauncher.exe"
                Dim mainapp = System.Windows.Forms.Application.ExecutablePath

                Dim storedItems = CStr(Settings("RecentItems"))
                Dim items As List(Of String)
                If String.IsNullOrEmpty(storedItems) Then
                    items = New List(Of String)()
                Else
                    items = storedItems.Split("|"c).ToList()
                End If

                ' Missing files are filtered out before Take, so up to 30 existing files survive;
                ' saving the pruned list back removes missing paths from the setting as well.
                Dim existingItems = items.Where(AddressOf IsFileAvailable).Take(30).ToArray()

                Settings("RecentItems") = String.Join("|", existingItems)

                Dim maxJumplistItem As Integer

                ' The user's Explorer setting caps how many recent links are added; 10 is used
                ' when that value is absent.
                maxJumplistItem = CInt(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "Start_JumpListItems", 10))

                ' The array is sized for every surviving path, but the loop stops at the cap, so
                ' later slots stay Nothing: with 12 paths and a cap of 10, links(10) and links(11)
                ' remain empty.
                Dim links(existingItems.Length - 1) As IJumpListItem
                For n = 0 To existingItems.Length - 1
                    Dim item = existingItems(n)
                    If maxJumplistItem = 0 Then Exit For
                    maxJumplistItem -= 1

                    Dim link = New JumpListLink(launcher, Path.GetFileNameWithoutExtension(item))
                    ' The path is passed as Base64 of its UTF-16 bytes, so spaces and quotes in it
                    ' reach the launcher inside a single command-line argument.
                    link.Arguments = Convert.ToBase64String(System.Text.Encoding.Unicode.GetBytes(item))

                    ' The icon location is split at its last comma into file and index, so commas
                    ' earlier in the path are kept; "C:\x\app.exe,-3" gives file C:\x\app.exe and
                    ' index -3, and with no comma the index is 0.
                    Dim iconLocation As String = ShellLauncher.GetFileTypeIcon(Path.GetExtension(item))
                    If iconLocation IsNot Nothing Then
                        Dim commaIndex As Integer = iconLocation.LastIndexOf(","c)
                        If commaIndex = -1 Then
                            link.IconReference = New IconReference(iconLocation, 0)
                        Else
                            link.IconReference = New IconReference(iconLocation.Substring(0, commaIndex), CInt(iconLocation.Substring(commaIndex + 1)))
                        End If
                    End If

                    links(n) = link
                Next

                recentCategory.AddJumpListItems(links)

                ' A non-zero value converts to True and shows the recent category; when the value
                ' is absent, the default 1 shows it.
                If CInt(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "Start_ShowRecentDocs", 1)) Then
                    appJumpList.AddCustomCategories(New JumpListCustomCategory() {recentCategory})
                End If

                appJumpList.AddUserTasks(New JumpListTask() {New JumpListLink(mainapp, AutomaticModeTaskTitle) With { _
                    .Arguments = "/AutomaticMode", .IconReference = New IconReference(mainapp, 1)}})


                appJumpList.AddUserTasks(New JumpListTask() {New JumpListLink(mainapp, DownloadFromYouTubeTaskTitle) With { _
                    .Arguments = "/DownloadFromYouTube", .IconReference = New IconReference(mainapp, 2)}})
                ' An UnauthorizedAccessException from Refresh is ignored here; any other failure
                ' in the rebuild reaches the outer handler.
                Try
                    appJumpList.Refresh()
                Catch ex As UnauthorizedAccessException
                End Try
            Catch ex As Exception
                ' Failures are only counted, and the count stops rising at 2; the exception is
                ' otherwise discarded.
                If Settings.JumplistErrorDisplayCount >= 2 Then
                    Return
                End If
                Settings.JumplistErrorDisplayCount += 1
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends each queued file as a "Stats" upload and deletes it only after HttpUploadFile returns,
    ''' so an exception stops the loop and leaves that file and the rest for the next run. A missing
    ''' queue folder makes GetFiles throw, which OnTimeEvent swallows. Holding StatLock keeps
    ''' LogStat and ClearStats from changing the queue during the upload.
    ''' </summary>
    Private Sub UploadStats()
        Dim values As NameValueCollection
        SyncLock StatLock
            Dim queueFolder As New IO.DirectoryInfo(StatsQueueFolder)

            For Each statsFile In queueFolder.GetFiles()
                values = New NameValueCollection
                ' Queued files are named by LogStat as UTC ticks plus .dat, so each one is sent
                ' under its tick number.
                values.Add("StatsName", statsFile.Name.Replace(".dat", String.Empty))
                values.Add("StatsData", File.ReadAllText(statsFile.FullName))

                Context.HttpUploadFile("Stats", values)

                File.Delete(statsFile.FullName)
            Next
        End SyncLock
    End Sub

    Private ReadOnly Property StatsQueueFolder As String
        Get
            Return (Settings.UserLocalAppData & "\StatsQueue")
        End Get
    End Property

    ''' <summary>
    ''' Writes one line of UTC ticks, the message, then each parameter, all tab-separated, formatted
    ''' with the invariant culture and ended by CR LF; LogStat("Started", v) writes the ticks, a
    ''' tab, Started, a tab and v.
    ''' </summary>
    Public Sub LogStat(ByVal message As String, ByVal ParamArray params As Object())
        ' Does nothing unless at least one of HelpImprove and EnableLogFile is on.
        If Not Settings.HelpImprove AndAlso Not Settings.EnableLogFile Then Return

        SyncLock StatLock
            ' This block runs on the first call, and again after ClearStats: it rotates the file,
            ' opens the writer and writes the one-time preference stats. The flag is set even if
            ' opening fails, so later calls return at the null check.
            If Not statsInitialized Then
                statsFilePath = Path.Combine(Settings.UserLocalAppData, "Stats.dat")

                Try
                    Dim f As New FileInfo(statsFilePath)
                    ' The rotation threshold is MinStatsSize but never less than 2000 bytes: with
                    ' MinStatsSize 500 a file over 2000 bytes is queued, with 5000 one over 5000.
                    ' Rotation is checked only here, so the file can grow past the threshold
                    ' during a session.
                    If f.Exists AndAlso f.Length > Math.Max(Settings.MinStatsSize, 2000) Then
                        Directory.CreateDirectory(StatsQueueFolder)
                        f.MoveTo(Path.Combine(StatsQueueFolder, DateTime.UtcNow.Ticks.ToString() & ".dat"))
                    End If

                    ' Append mode lets a file still under the threshold keep collecting lines
                    ' across sessions.
                    statsWriter = New StreamWriter(statsFilePath, True, System.Text.Encoding.UTF8)
                Catch ex As Exception
                End Try
                statsInitialized = True

                ' These nested LogStat calls re-enter while StatLock is held. SyncLock is
                ' reentrant on the same thread, and statsInitialized is already true, so they skip
                ' this block.
                If Not Settings.H_AlwaysUseWindowsMediaPlayer2 AndAlso Context.HelpImproveThrottle(10) Then
                    LogStat("UseDefaultMediaPlayer2", Settings.AlwaysUseWindowsMediaPlayer, ShellLauncher.GetMp3HandlerCommand())
                    Settings.H_AlwaysUseWindowsMediaPlayer2 = True
                End If

                If Not Settings.H_DisabledEngines AndAlso Context.HelpImproveThrottle(40) Then
                    LogEnginesPreferences()
                End If
            End If

            If statsWriter Is Nothing Then Return

            statsWriter.Write(System.DateTime.UtcNow.Ticks)
            statsWriter.Write(ControlChars.Tab)
            statsWriter.Write(message)
            For Each param In params
                statsWriter.Write(ControlChars.Tab)
                statsWriter.Write(Convert.ToString(param, CultureInfo.InvariantCulture))
            Next
            statsWriter.Write(vbCrLf)
            statsWriter.Flush()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds "id=True;" or "id=False;" pairs in EngineTypes order; two engines A and B with B
    ''' disabled give "A=True;B=False;". It runs only from inside LogStat while StatLock is held.
    ''' </summary>
    Private Sub LogEnginesPreferences()
        Dim engines As New System.Text.StringBuilder(2048)
        For Each engine In EngineTypes
            Dim attribs As EngineAttribute = DirectCast(engine.GetCustomAttributes(GetType(EngineAttribute), False)(0), EngineAttribute)

            engines.Append(attribs.EngineId)
            engines.Append("=")
            engines.Append(IsEngineEnabled(attribs.EngineId))
            engines.Append(";")
        Next
        LogStat("EnginesPreferences", engines.ToString())
        Settings.H_DisabledEngines = True
    End Sub

    ''' <summary>
    ''' An engine is off only when its "Disable-" setting converts to 1; a value that converts to 0,
    ''' such as Nothing, leaves it enabled.
    ''' </summary>
    Public Function IsEngineEnabled(ByVal engineId As String) As Boolean
        Return Not (CInt(Settings("Disable-" & engineId)) = 1)
    End Function

    ''' <summary>
    ''' Returns group 1 of the first match, or Nothing when there is no match; a pattern with no
    ''' group 1 yields an empty string.
    ''' </summary>
    Public Function MatchGroup(ByVal input As String, ByVal pattern As String) As String
        Dim m As Match = Regex.Match(input, pattern)
        If Not m.Success Then
            Return Nothing
        End If
        Return m.Groups(1).Value
    End Function

    ''' <summary>
    ''' Behaves like MatchGroup, except that no match throws InvalidDataException instead of
    ''' returning Nothing.
    ''' </summary>
    Public Function MatchGroupOrThrow(ByVal input As String, ByVal pattern As String) As String
        Dim m As Match = Regex.Match(input, pattern)
        If Not m.Success Then
            Throw New InvalidDataException("Data does not match the pattern")
        End If
        Return m.Groups(1).Value
    End Function

    ''' <summary>
    ''' Empty pieces, such as the one left by the trailing separator in RecentItems, count as
    ''' unavailable, and any exception while checking is treated as a missing file.
    ''' </summary>
    Private Function IsFileAvailable(ByVal path As String) As Boolean
        If path = String.Empty Then Return False
        Try
            Return System.IO.File.Exists(path)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
