Imports System.IO
Imports System.Net

''' <summary>
''' One test a job, through the program's own classes, against the local web replacement that
''' test.sh starts behind http_proxy.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' Starts the program, runs one SearchSession for the query until it finishes, and gathers the
    ''' items of every LibraryCollection the run reports. Other reported values are ignored. Items
    ''' are appended under SyncLock, so callbacks arriving on different threads cannot race on the
    ''' shared list. The session must end without an error, or the calling test fails here.
    ''' </summary>
    Private Shared Function Search(query As String) As List(Of SearchResult)
        StartProgram()
        Dim results As New List(Of SearchResult)
        Dim session As New SearchSession(query, False)
        RunToCompletion(session, Sub(v) If TypeOf v Is LibraryCollection Then SyncLock results : results.AddRange(DirectCast(v, LibraryCollection).Items) : End SyncLock)
        Assert.False(session.HasError())
        Return results
    End Function

    <Fact>
    Public Sub SongSearchListsEveryEnginesMatchesWithTheirDetails()
        ' The query matches catalogue songs on many engines at once, so it checks breadth (at
        ' least eight distinct engine types, DilanDau and YouTube among them) and the parsed
        ' details of one result.
        Dim results = Search("daft punk one more time")
        Dim engines = results.Select(Function(r) r.SearchEngine.GetType()).Distinct().ToList()
        Assert.Contains(GetType(DilanDauSearch), engines)
        Assert.Contains(GetType(YouTubeSearch), engines)
        ' The message lists the engines that did answer, so a failure shows which ones are
        ' missing.
        Assert.True(engines.Count >= 8, String.Join(", ", engines))
        ' ProstoPleer puts bitrate and duration in the li attributes of its JSON html field, so
        ' these two values prove that parser read them; 320 seconds is the song's length in the
        ' catalogue.
        Dim prosto = results.OfType(Of UrlSource).First(Function(r) TypeOf r.SearchEngine Is ProstoPleerSearch)
        Assert.Equal(192, prosto.Bitrate)
        Assert.Equal(320, prosto.Duration.TotalSeconds)
        Assert.All(results, Sub(r) Assert.True(r.MatchesAllQueryWords, r.Name))
    End Sub

    <Fact>
    Public Sub EngineDisabledInSettingsIsLeftOutOfTheNextSearch()
        StartProgram()
        ' An engine is switched off by a "Disable-" setting keyed by its name and number. Setting
        ' it back to Nothing in Finally keeps the engine enabled for tests that run later in the
        ' same process.
        Bootstrap.Settings("Disable-DilanDau.com-7") = True
        Try
            Assert.DoesNotContain(Search("coldplay yellow"), Function(r) TypeOf r.SearchEngine Is DilanDauSearch)
        Finally
            Bootstrap.Settings("Disable-DilanDau.com-7") = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub TinySongJoinsWhenFewResultsMatch()
        StartProgram()
        ' Disabling these eight engines leaves too few matches, and under that condition the test
        ' expects a TinySong result to be added.
        Dim others = {"BeeMp3-1", "4shared-12", "GoEar.com-6", "ProstoPleer.com-2", "SocBay-5", "Soso.com-3", "Audiodump.com-4", "Wrzuta.pl-4"}
        For Each id In others
            Bootstrap.Settings("Disable-" & id) = True
        Next
        Try
            Dim tiny = Search("madonna like a prayer").OfType(Of GroovesharkSearchTrack)().First()
            Assert.Equal("tinysong.com", tiny.Host)
            ' The TinySong link must point at the local server on port 8083 and carry
            ' type=grooveshark.
            Assert.StartsWith("http://127.0.0.1:8083/", tiny.RawURL)
            Assert.Contains("type=grooveshark", tiny.RawURL)
        Finally
            For Each id In others
                Bootstrap.Settings("Disable-" & id) = Nothing
            Next
        End Try
    End Sub

    <Fact>
    Public Sub YouTubeLinkAsTheQueryListsOneNamedDownloadableVideo()
        StartProgram()
        ' The stub forms video ids as "GbF" plus the song id padded to eight digits, so
        ' GbF00000021 names catalogue song 21. The link must yield exactly one item, or Single
        ' throws.
        Dim video = DirectCast(HistoryForm.ListVideoLink("http://www.youtube.com/watch?v=GbF00000021").Items.Single(), PreviewableResult)
        Assert.Equal("Michael Jackson - Billie Jean", video.Name)
        Assert.True(video.MatchesAllQueryWords)
        Assert.StartsWith("http://", video.Host)
    End Sub

    <Fact>
    Public Sub PlayHandsTheLinkToTheMp3PlayerAsOneArgument()
        StartProgram()
        ' The .mp3 handler is the browser stand-in, which logs the arguments it was given.
        Dim player = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\IEXPLORE.EXE", String.Empty, Nothing))
        Microsoft.Win32.Registry.SetValue("HKEY_CLASSES_ROOT\.mp3", String.Empty, "GarbefenTest.mp3")
        Microsoft.Win32.Registry.SetValue("HKEY_CLASSES_ROOT\GarbefenTest.mp3\Shell\open\Command", String.Empty, """" & player & """ ""%1""")
        Try
            ' The URL holds embedded quotes around " /extra ". Unescaped, they would split the
            ' command line into extra switches.
            Dim song As New UrlSource("http://media.example.net/a.mp3"" /extra ""b.mp3") With {.Name = "Song"}
            song.PlayInPreferredPlayer(Nothing)
            Dim log = Environment.GetEnvironmentVariable("GARBEFEN_DESKTOP_LOG")
            Dim deadline = Now.AddSeconds(20)
            ' Launching is asynchronous, so the log is polled every 100 ms for up to 20 seconds
            ' until the launch shows up.
            Do Until (File.Exists(log) AndAlso File.ReadAllText(log).Contains("/extra")) OrElse Now > deadline
                Threading.Thread.Sleep(100)
            Loop
            ' The quotes must arrive percent-encoded as %22, which keeps the whole link one
            ' argument.
            Assert.Contains("iexplore.exe http://media.example.net/a.mp3%22 /extra %22b.mp3" & vbLf, File.ReadAllText(log))
        Finally
            ' Removes the test ProgID and the .mp3 key written above, even when the assertion
            ' fails.
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("GarbefenTest.mp3")
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(".mp3")
        End Try
    End Sub

    <Fact>
    Public Sub AlbumSearchListsTheAlbumWithItsMirrorsAndResolvesAPart()
        StartProgram()
        Dim search As New AlbumSearch("daft punk discovery")
        RunToCompletion(search)
        Dim album = search.Albums.First()
        Assert.True(album.IsTrusted)
        Assert.Equal("Daft Punk - Discovery", album.FullName)
        Dim mirror = album.DownloadLocations.First()
        ' The first mirror must be split into two parts and carry a password. Resolving
        ' download2.php asks for part 2, which the stub redirects to a files. host.
        Assert.Equal(2, mirror.PartCount)
        Assert.False(String.IsNullOrEmpty(mirror.Password))
        Assert.StartsWith("http://files.", DownloadLocation.ResolveDownloadUrl("http://free-albums.net/download2.php?Id=" & mirror.Id))
    End Sub

    <Fact>
    Public Sub ArtistInformationComesFromLastFm()
        StartProgram()
        ' Similar artists, the summary and the image all come from one Radiohead artist page. The
        ' 252 path segment is the size of the large picture.
        Dim artist = LastFmArtistSearch.SearchArtist("Radiohead", "en")
        Assert.Contains("Sigur Rós", artist.SimilarArtists)
        Assert.False(String.IsNullOrEmpty(artist.Summary))
        Assert.StartsWith("http://userserve-ak.last.fm/serve/252/", artist.ImageUrl)
    End Sub

    <Fact>
    Public Sub BuyMusicResolvesTheAmazonPage()
        StartProgram()
        ' The operation passed in returns Nothing. The resolved URL must still be http and contain
        ' the song slug "hung-up".
        Dim url = AmazonResolver.ResolveDownloadUrl(New FunctionOperation(Of String)(Function(o) Nothing), "Madonna Hung Up")
        Assert.StartsWith("http://", url)
        Assert.Contains("hung-up", url.ToLower())
    End Sub

    <Fact>
    Public Sub SettingsSurviveARestart()
        StartProgram()
        Dim folder = Path.Combine(Path.GetTempPath(), "garbefen-downloads")
        Bootstrap.Settings.DownloadsFolder = folder
        Bootstrap.Settings.SpellCheck = False
        ' SaveSettings(True) is expected to write at once, because the check below reads the
        ' registry file directly.
        Bootstrap.Settings.SaveSettings(True)
        ' A restarted process reads Mono's registry file, so the save (its new token too) is there at once.
        Assert.Contains(">" & Bootstrap.Settings("ActiveSettingsInstance") & "<", ReadShared(Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".mono/registry/CurrentUser/software/dranotia/garbefen/values.xml")))
        ' A fresh AppSettings reads the saved values back, which stands in for a restarted
        ' process.
        Dim reloaded As New AppSettings()
        Assert.Equal(folder, reloaded.DownloadsFolder)
        Assert.False(reloaded.SpellCheck)
        ' SpellCheck is turned back on and saved, so later tests start with it enabled.
        Bootstrap.Settings.SpellCheck = True
        Bootstrap.Settings.SaveSettings(True)
    End Sub

    <Fact>
    Public Sub UpdateServiceOffersTheNewerVersion()
        StartProgram()
        ' The three parameters ask for a manual update check of the exe, reported as not installed
        ' ("0"). The service must then report a newer version and an http download URL.
        Dim response = Bootstrap.Context.CallService("CheckUpdates", New Specialized.NameValueCollection From {{"UpdatesData", "ManualUpdate"}, {"ForceExe", "1"}, {"Installed", "0"}})
        Assert.Equal("1", response("UpdateAvailable"))
        Assert.StartsWith("http://", response("UpdateUrl"))
    End Sub

    <Fact>
    Public Sub StatisticsAndLogAreWrittenAndCleared()
        StartProgram()
        Bootstrap.Settings.EnableLogFile = True
        ' Each statistic is written to Stats.dat as tab-separated fields: name, value and extra
        ' text.
        Bootstrap.LogStat("TestStat", 1.5, "x")
        Bootstrap.WriteLog("test line")
        Dim stats = Path.Combine(Bootstrap.Settings.UserLocalAppData, "Stats.dat")
        Assert.Contains(vbTab & "TestStat" & vbTab & "1.5" & vbTab & "x", ReadShared(stats))
        Assert.Contains("test line", ReadShared(Bootstrap.LogFilePath))
        ' Cleared as Settings clears them: with the log and statistics off.
        Bootstrap.Settings.EnableLogFile = False
        Try
            Bootstrap.ClearStats()
            Bootstrap.ClearLog()
            Assert.False(File.Exists(stats))
            Assert.False(File.Exists(Bootstrap.LogFilePath))
        Finally
            ' Logging is switched back on even if clearing fails, so later tests still write the
            ' log.
            Bootstrap.Settings.EnableLogFile = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens with FileShare.ReadWrite so a file another handle still holds open for writing can be
    ''' read. File.ReadAllText shares only Read and would fail to open such a file.
    ''' </summary>
    Private Shared Function ReadShared(file As String) As String
        Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub FinishedDownloadJoinsRecentItemsAndTheJumpList()
        StartProgram()
        Dim song = Path.Combine(Path.GetTempPath(), "Recent Song.mp3")
        File.WriteAllText(song, "x")
        ' The jump list updates asynchronously, so the loop waits up to 20 seconds for an entry
        ' titled with the file name minus its extension.
        Bootstrap.AddRecentItem(song)
        Dim deadline = Now.AddSeconds(20)
        Do Until (JumpList.Current IsNot Nothing AndAlso JumpList.Current.CustomCategories.SelectMany(Function(c) c.JumpListItems).Any(Function(i) DirectCast(i, JumpListLink).Title = "Recent Song")) OrElse Now > deadline
            Threading.Thread.Sleep(100)
        Loop
        ' The new path must come first in the RecentItems setting.
        Assert.StartsWith(song, CStr(Bootstrap.Settings("RecentItems")))
        ' The jump list must also offer a user task that starts the program with /AutomaticMode.
        Assert.Contains(JumpList.Current.UserTasks, Function(t) DirectCast(t, JumpListLink).Arguments = "/AutomaticMode")
        Assert.Contains(JumpList.Current.CustomCategories.SelectMany(Function(c) c.JumpListItems), Function(i) DirectCast(i, JumpListLink).Title = "Recent Song")
    End Sub
End Class
