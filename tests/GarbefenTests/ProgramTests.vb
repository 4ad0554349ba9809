Imports System.IO
Imports System.Net

''' <summary>
''' Jobs that download, run the proxy process or start the program, through the local web
''' replacement that test.sh starts behind http_proxy.
''' </summary>
Public Class ProgramTests
    ''' <summary>
    ''' The program under test lies beside the test assembly and is started under mono as its own
    ''' process.
    ''' </summary>
    Private Shared ReadOnly Program As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Garbefen.exe")

    ''' <summary>
    ''' Settings start once, then the engine's search runs synchronously through Invoke. The query
    ''' goes in as typed, without diacritics and split into words, and the last argument is the
    ''' strict flag. The error text becomes the assert message, so a failed search shows its cause.
    ''' </summary>
    Private Shared Function FirstResult(engine As Type, query As String) As UrlSource
        StartProgram()
        Dim provider = SearchProvider.Create(engine, query, TextTokenizer.RemoveDiacritics(query), TextTokenizer.SplitWords(query), False)
        provider.Invoke()
        Assert.False(provider.HasError(), If(provider.GetError() Is Nothing, "", provider.GetError().ToString()))
        Return provider.Results.Items.OfType(Of UrlSource)().First()
    End Function

    ''' <summary>
    ''' The local web replacement writes its logs into the folder named by GARBEFEN_STUB_LOG. A
    ''' missing log reads as empty, so Contains checks fail instead of throwing.
    ''' </summary>
    Private Shared Function StubLog(file As String) As String
        Dim path = IO.Path.Combine(Environment.GetEnvironmentVariable("GARBEFEN_STUB_LOG"), file)
        Return If(IO.File.Exists(path), IO.File.ReadAllText(path), String.Empty)
    End Function

    <Fact>
    Public Sub DownloadOfAResultWithAResolverWaitsItsDelayAndSavesAPlayableMp3()
        ' The cast requires this engine's first result to be a StreamingUrlEntry, the kind that
        ' carries a resolver and a StartAfter delay.
        Dim entry = DirectCast(FirstResult(GetType(FourSharedEngine), "coldplay clocks"), StreamingUrlEntry)
        Dim url = entry.ResolveUrl()
        Dim target = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mp3")
        ' A failed download leaves a file already there as it was; a finished one replaces it.
        File.WriteAllText(target, "kept")
        ' A link that does not exist must fail, and the file written just before must still read
        ' "kept".
        Dim failed As New FileDownloader("http://media.example.net/missing.mp3", target)
        failed.Invoke()
        Assert.True(failed.HasError())
        Assert.Equal("kept", File.ReadAllText(target))
        ' The resolved link goes through the streaming proxy's URL, and StartAfter carries the
        ' entry's delay into the download.
        Dim download As New FileDownloader(StreamingProxy.ResolveStreamUrl(entry.Name, url), target) With {.StartAfter = entry.StartAfter}
        download.Invoke()
        Assert.True(download.IsSucceeded(), If(download.GetError() Is Nothing, "", download.GetError().ToString()))
        Dim info As New Mp3Info()
        Dim bytes = File.ReadAllBytes(target)
        info.Parse(bytes, 16384, bytes.Length)
        Assert.True(info.IsParsed)
        Assert.Equal(128, info.Bitrate)
        Assert.Equal(307, info.Duration, 1)
    End Sub

    <Fact>
    Public Sub AutomaticDownloadSavesTheSongInTheDownloadsFolderAndReadsItsHeader()
        Dim song = FirstResult(GetType(DilanDauSearch), "shakira whenever wherever")
        ' The test thread has no context of its own, so a plain one is set before the item is
        ' made.
        Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext())
        Dim item As New AutoDownloadItem(song, New List(Of String))
        Dim completed As New Threading.ManualResetEvent(False)
        AddHandler item.Completed, Sub() completed.Set()
        item.Start()
        Assert.True(completed.WaitOne(60000))
        ' Under the plain context, posted callbacks run on the pool in no order, so Status can lag
        ' behind Completed. It is polled until Ready for up to 60 seconds.
        Dim deadline = Now.AddSeconds(60)
        Do While item.Status <> AutoDownloadItem.DownloadStatus.Ready AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal(AutoDownloadItem.DownloadStatus.Ready, item.Status)
        Assert.Equal(192, item.Mp3Info.Bitrate)
        Assert.Equal(196, item.Mp3Info.Duration, 1)
        ' Comparing full paths keeps a relative DownloadsFolder setting from failing the check.
        Assert.Equal(Path.GetFullPath(Bootstrap.Settings.DownloadsFolder), Path.GetDirectoryName(item.ActualPath))
        Assert.True(File.Exists(item.ActualPath))
    End Sub

    <Fact>
    Public Sub AutomaticDownloadMovesToTheNextResultWhenTheBestOnesMediaFails()
        StartProgram()
        ' The catalogue's "Stromae - Papaoutai" ranks first for "stromae" and answers 503 on every site.
        Dim form As AutoDownloadForm = Nothing
        ' Open runs on the shared UI thread without the test waiting, so form stays Nothing until
        ' it has run. The loop below checks for that before reading it.
        RunOnUiThread(Sub()
                          AutoDownloadForm.Open("stromae", Nothing)
                          form = Windows.Forms.Application.OpenForms.OfType(Of AutoDownloadForm)().Single()
                      End Sub)
        ' The five fields are read through form.Invoke, since the controls belong to the UI
        ' thread. They are joined with "|" so one string can be both tested and split.
        Dim shown = Function() CStr(form.Invoke(Function() String.Join("|", form.StatusLabel.Text, form.FileInfoGroup.Text, form.BitrateEdit.Text, form.DurationEdit.Text, form.HostEdit.Text)))
        Dim deadline = Now.AddSeconds(90)
        ' The loop waits up to 90 seconds for the status to begin with the finished text. On a
        ' timeout it falls through to the asserts, which then fail.
        Do Until (form IsNot Nothing AndAlso form.IsHandleCreated AndAlso shown().StartsWith(StringResources.DownloadFinished)) OrElse Now > deadline
            Threading.Thread.Sleep(250)
        Loop
        Try
            ' The log must show the top result's media answering 503. That proves the download
            ' moved on after a failure rather than the ranking picking another song first.
            Assert.Contains("papaoutai.mp3 -> 503", StubLog("requests.log"))
            Dim fields = shown().Split("|"c)
            ' Only the first four fields are fixed. The host depends on which site served the
            ' file, so it only has to be non-empty.
            Assert.Equal({StringResources.DownloadFinished, "Stromae - Alors on danse", "128 kbps", "00:03:26"}, fields.Take(4))
            Assert.NotEmpty(fields(4))
            Dim download = DirectCast(form.Invoke(Function() form.DownloadList.Items(0).Tag), AutoDownloadItem)
            Assert.True(File.Exists(download.ActualPath))
        Finally
            ' Closing in Finally keeps the form from lingering on the UI thread the tests share.
            form.Invoke(Sub() form.Close())
        End Try
    End Sub

    <Fact>
    Public Sub DownloadWithNeverAskSavesIntoTheDownloadsFolderUnderAFreeName()
        Dim song = FirstResult(GetType(DilanDauSearch), "coldplay yellow")
        ' With never-ask set, no save dialog should appear. A dialog would block the UI thread, so
        ' done would not be set within 60 seconds.
        Bootstrap.Settings.NeverAskDownloadLocation = True
        Bootstrap.Settings.AutoCloseDownloadWindow = True
        Try
            Dim folder = Bootstrap.Settings.DownloadsFolder
            ' Files already in the folder are left out, so only this test's saves are counted.
            Dim before = If(Directory.Exists(folder), Directory.GetFiles(folder), New String() {})
            Dim done As New Threading.ManualResetEvent(False)
            RunOnUiThread(Sub()
                              ' The same song is downloaded twice, so the second save must take a
                              ' free name instead of overwriting the first. The folder is listed
                              ' as soon as both calls have returned.
                              song.Download(Nothing)
                              song.Download(Nothing)
                              done.Set()
                          End Sub)
            Assert.True(done.WaitOne(60000), "the downloads waited for a dialog")
            Dim saved = Directory.GetFiles(folder).Except(before).ToList()
            Assert.Equal(2, saved.Count)
            Assert.All(saved, Sub(f) Assert.StartsWith("Coldplay - Yellow", Path.GetFileName(f)))
            Assert.All(saved, Sub(f) Assert.True(New FileInfo(f).Length > 100000))
        Finally
            ' The never-ask setting is set back to False for the tests that follow.
            Bootstrap.Settings.NeverAskDownloadLocation = False
        End Try
    End Sub

    <Fact>
    Public Sub YouTubeLinkConvertsToMp3WithFFmpeg()
        StartProgram()
        Dim query = "stromae alors on danse"
        Dim provider = SearchProvider.Create(GetType(YouTubeSearch), query, query, TextTokenizer.SplitWords(query), False)
        provider.Invoke()
        ' The first result's raw link is wrapped as a PreviewableResult, whose host must be an
        ' http URL.
        Dim video As New PreviewableResult(provider.Results.Items.First().RawURL)
        Assert.StartsWith("http://", video.Host)
        ' Where an installation keeps ffmpeg: the program's data folder.
        Dim ffmpeg = Path.Combine(Bootstrap.Settings.UserLocalAppData.Replace("\", "/"), "ffmpeg.exe")
        ' Without an ffmpeg.exe there, ln makes a symbolic link to the system's ffmpeg, so the
        ' conversion finds it under the name it expects.
        If Not File.Exists(ffmpeg) Then Process.Start("ln", "-s /usr/bin/ffmpeg """ & ffmpeg & """").WaitForExit()
        Dim target = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mp3")
        Dim conversion As New Mp3ConversionTask(video, target)
        conversion.Invoke()
        Assert.True(conversion.IsSucceeded(), If(conversion.GetError() Is Nothing, "", conversion.GetError().ToString()))
        Dim bytes = File.ReadAllBytes(target)
        Dim info As New Mp3Info()
        info.Parse(bytes, 16384, bytes.Length)
        Assert.True(info.IsParsed)
        Assert.Equal(192, info.Bitrate)
    End Sub

    <Fact>
    Public Sub StreamingProxyServesOneStreamToTwoClientsAndASecondStartLeaves()
        StartProgram()
        ' A second instance is started in /Proxy mode as its own mono process.
        Using proxy = Process.Start(New ProcessStartInfo("mono", """" & Program & """ /Proxy") With {.UseShellExecute = False})
            Try
                Dim deadline = Now.AddSeconds(30)
                ' The loop waits up to 30 seconds for the proxy to answer before checking it.
                Do Until StreamingProxy.IsProxyResponding() OrElse Now > deadline
                    Threading.Thread.Sleep(200)
                Loop
                ' 2000 checks in a row must all succeed, so a proxy that fails only now and then
                ' is caught.
                Assert.True(Enumerable.Range(1, 2000).All(Function(i) StreamingProxy.IsProxyResponding()), "a check in a row failed")
                Dim song = FirstResult(GetType(DilanDauSearch), "radiohead creep")
                ' The resolved media link is escaped into the url query parameter, with the song's
                ' name as the proxy path.
                Dim url = StreamingProxy.BuildProxyUrl(song.Name, "?type=generic&url=" & Uri.EscapeDataString(song.ResolveUrl()))
                Dim fetch = Function() New WebClient().DownloadData(url)
                ' The two clients fetch at the same time, and both must receive the same bytes,
                ' more than 100,000 of them.
                Dim first = Threading.Tasks.Task.Run(fetch)
                Dim second = Threading.Tasks.Task.Run(fetch)
                Assert.True(first.Result.Length > 100000)
                Assert.Equal(first.Result, second.Result)
                ' A second /Proxy start while one already answers must exit on its own with code 0
                ' within 30 seconds.
                Using again = Process.Start(New ProcessStartInfo("mono", """" & Program & """ /Proxy") With {.UseShellExecute = False})
                    Assert.True(again.WaitForExit(30000))
                    Assert.Equal(0, again.ExitCode)
                End Using
            Finally
                ' A proxy that another test's start left running answers instead; this one then leaves.
                If Not proxy.HasExited Then proxy.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ErrorReportReachesTheService()
        StartProgram()
        Dim ex = New InvalidOperationException("report me " & Guid.NewGuid().ToString())
        ' The exception goes as XML under the key Report. The Guid in its message makes the saved
        ' report findable only from this run.
        Bootstrap.Context.SendReport("Error", New Specialized.NameValueCollection From {{"Report", ExceptionFormatter.ToXmlString(ex)}})
        ' The stub's log line for a report ends in "-> " and the saved file's path. The last such
        ' line is taken, and a relative path is resolved against the log folder.
        Dim file = StubLog("service.log").Split(ChrW(10)).Last(Function(l) l.Contains("report=Error")).Split({"-> "}, StringSplitOptions.None).Last().Trim()
        Assert.Contains(ex.Message, IO.File.ReadAllText(If(Path.IsPathRooted(file), file, Path.Combine(Environment.GetEnvironmentVariable("GARBEFEN_STUB_LOG"), file))))
    End Sub

    <Fact>
    Public Sub StartOpensTheMainWindowAndDoesTheStartupWork()
        ' A fresh HOME keeps this start's data apart from every other run, and Stats.dat lands
        ' under .local/share/Garbefen there.
        Dim home = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(home)
        Dim start As New ProcessStartInfo("mono", """" & Program & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = home
        Using program = Process.Start(start)
            Try
                Dim stats = Path.Combine(home, ".local/share/Garbefen/Stats.dat")
                Dim deadline = Now.AddSeconds(60)
                ' The loop ends once Stats.dat exists and is non-empty and the service log shows
                ' the automatic update check, or after 60 seconds, or when the program exits. The
                ' program must still be running afterwards.
                Do Until (File.Exists(stats) AndAlso New FileInfo(stats).Length > 0 AndAlso StubLog("service.log").Contains("UpdatesData=AutomaticUpdate")) OrElse Now > deadline OrElse program.HasExited
                    Threading.Thread.Sleep(250)
                Loop
                Assert.False(program.HasExited)
                ' The stats must hold a tab-delimited "Started" field.
                Assert.Contains(vbTab & "Started" & vbTab, File.ReadAllText(stats))
                Assert.Contains("UpdatesData=AutomaticUpdate", StubLog("service.log"))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub
End Class
