''' <summary>
''' Wraps a URL whose resolved form ends in a "timeout=" query value. The first resolution turns
''' that value into an absolute UTC start time and strips the "?timeout" suffix from the returned
''' URL. Playing shows a progress dialog that resolves the URL and then waits until the start time
''' before handing the URL, through the streaming proxy, to the preferred player. Downloading
''' resolves without waiting, and URLs containing "preview.mp3" never get a start time.
''' </summary>
Public Class StreamingUrlEntry
    Inherits UrlSource

    ''' <summary>
    ''' Absolute UTC time, set at most once by FillCustomTimeoutIfMissing and never cleared in this
    ''' class.
    ''' </summary>
    Private customTimeout As Date?
    Private noDrm As Boolean

    Public ReadOnly Property StartAfter As Date?
        Get
            ' A direct preview URL yields Nothing, so WaitForExpiry returns at once for it.
            If Me.IsDirectUrl AndAlso Me.ResolveUrl().Contains("preview.mp3") Then
                Return Nothing
            End If
            Return Me.customTimeout
        End Get
    End Property

    Public Sub New(url As String, resolver As Func(Of String, String))
        MyBase.New(url, resolver)
        Me.noDrm = False
    End Sub

    Protected Overrides Function PromptForUrl(owner As System.Windows.Forms.IWin32Window) As String
        Return ResolveUrl(owner, False)
    End Function

    Public Shared Sub WaitForExpiry(operation As ProgressOperation, waitUntil As Date?)
        If waitUntil.HasValue = False Then Return
        Dim millis = (waitUntil.Value - Date.UtcNow).TotalMilliseconds
        ' A start time already past means no wait, and the dialog is left untouched.
        If millis < 0 Then Return
        operation.SetEnabled(True)
        operation.SetActive(True)
        Dim slept As Int32 = 0
        Do While slept < millis
            ' Sleeps in about 100 steps with progress rising each time, e.g. 5000 ms left gives 50
            ' ms sleeps and progress rising 0.01 per step.
            Dim todo = Math.Max(millis / 100, 1)
            System.Threading.Thread.Sleep(CInt(todo))
            slept += todo
            operation.SetProgress(CSng(Math.Min(slept / millis, 1)))
        Loop

    End Sub

    Private Sub FillCustomTimeoutIfMissing()
        Dim url = MyBase.ResolveUrl()
        If url.Contains("preview.mp3") Then Return
        If Me.customTimeout.HasValue = False Then
            ' Start time is now plus the parsed seconds after "timeout=", e.g. "timeout=30" gives
            ' 30 seconds from now.
            Me.customTimeout = Date.UtcNow.AddSeconds(Integer.Parse(HtmlSlicer.After(url, "timeout=", False).AsString))
        End If
    End Sub

    Public Overrides Function ResolveUrl() As String
        Dim url = MyBase.ResolveUrl()
        ' FillCustomTimeoutIfMissing calls MyBase.ResolveUrl, not this override, so it cannot
        ' recurse back here.
        FillCustomTimeoutIfMissing()
        ' Keeps the part before "?timeout", e.g. "a.mp3?timeout=30" becomes "a.mp3". With no match
        ' the URL is returned unchanged.
        Dim match As String = Bootstrap.MatchGroup(url, "^(.+)\?timeout")
        If match Is Nothing Then Return url
        Return match
    End Function

    Protected Overloads Function ResolveUrl(owner As System.Windows.Forms.IWin32Window, waitForTimeout As Boolean) As String
        ' A direct URL with no timeout, or a passed one, resolves without showing the progress
        ' dialog. A timeout still missing is fixed first, so a first play waits for it too.
        If Me.IsDirectUrl Then
            FillCustomTimeoutIfMissing()
            If Not Me.customTimeout.HasValue OrElse Me.customTimeout.Value < Date.UtcNow Then
                Return ResolveUrl()
            End If
        End If

        Dim operation As AsyncOperationBase
        ' Only the waiting path waits for the timeout. The plain path just resolves.
        If waitForTimeout Then
            operation = New ProgressFunctionOperation(Of String)(AddressOf ResolveUrlAfterTimeout)
        Else
            ' Calls the parameterless override, so the result is stripped and the start time gets
            ' filled.
            operation = New FunctionOperation(Of String)(Function() Me.ResolveUrl())
        End If

        ' The operation's outcome is read only after the dialog returns.
        ProgressDialog.ShowProgress(StringResources.RetrievingFullUrl, operation, owner)
        ' Every path other than operation.IsSucceeded() returns Nothing, and callers then stop.
        If operation.IsSucceeded() Then Return DirectCast(operation, IResultBox(Of String)).GetResult()
        If operation.HasError() Then
            ' Errors are both reported and logged with the raw URL and the search engine's name.
            Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.GetSongFullUrlError, operation.GetError(), Nothing)
            Bootstrap.LogStat("FullUrlErr", New Object() {Me.RawUrl, SearchEngine.InternalName, operation.GetError().Message})
            Return Nothing
        End If
        Return Nothing
    End Function


    Public Overrides Sub PlayInPreferredPlayer(owner As System.Windows.Forms.IWin32Window)
        ' Passes True, so the player gets the URL only after the start time has passed.
        Dim url = ResolveUrl(owner, True)
        If url Is Nothing Then Return
        ShellLauncher.OpenWithPreferredPlayer(StreamingProxy.ResolveStreamUrl(Me.Name, url))
    End Sub


    Public Overrides Sub Download(owner As System.Windows.Forms.IWin32Window)
        ' Resolves without waiting for the start time; a Nothing result means the dialog failed,
        ' so nothing is downloaded.
        Dim url = ResolveUrl(owner, False)
        If url Is Nothing Then Return
        FillCustomTimeoutIfMissing()
        MyBase.Download(owner)
    End Sub

    Public Overrides Sub Enqueue(changes As ItemChanges)
        Throw New NotSupportedException
    End Sub


    Private Function ResolveUrlAfterTimeout(operation As ProgressFunctionOperation(Of String)) As String
        operation.SetActive(True)
        ' The progress shows as active but disabled while resolving. WaitForExpiry enables it once
        ' there is a wait.
        operation.SetEnabled(False)
        Dim url = ResolveUrl()

        ' Runs after resolving, because resolving is what fills the start time that StartAfter
        ' reads.
        WaitForExpiry(operation, Me.StartAfter)


        Return url
    End Function


End Class
