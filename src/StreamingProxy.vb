Imports System.Net
Imports System.Net.Sockets

Public Class StreamingProxy

    Private Shared listener As TcpListener
    Public Shared ReadOnly Port As Integer = 8083
    ''' <summary>
    ''' Maps each request's path-and-query key to its shared StreamCache. It is read and changed
    ''' only under startStopLock.
    ''' </summary>
    Private Shared downloadCache As Dictionary(Of String, StreamCache)
    ''' <summary>
    ''' Started whenever no download is cached and stopped by each incoming connection. When it
    ''' elapses, the process exits.
    ''' </summary>
    Private Shared idleExitTimer As System.Timers.Timer
    Private Shared startStopLock As Object
    ''' <summary>
    ''' Holds the IsProxyResponding result. LaunchProxy calls Invalidate to force a fresh probe.
    ''' </summary>
    Friend Shared ReadOnly ProxyAliveCache As New TimedCache(Of Boolean)(AddressOf IsProxyResponding, 30000)
    Public Shared UnexpectedSizeMessage As String

    Private Shared Sub IdleExitTimerCallback(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' One or more active downloads will prevent the timer from removing themselves from the cache
        ' To solve this issue, when there are no more active connections to the cache, the app is just closed
        Environment.Exit(0)
    End Sub

    Public Shared Function IsLocalRequest(ByVal fileUrl As String) As Boolean
        Return fileUrl.StartsWith("http://127.0.0.1")
    End Function

    Public Shared Function ResolveStreamUrl(ByVal title As String, ByVal fileUrl As String) As String
        If IsLocalRequest(fileUrl) Then

            Dim type = HtmlSlicer.GetBetween(fileUrl, "type=", "&", True)
            If type Is Nothing Then Return fileUrl
            If type = "grooveshark" Then type = "TinySong"
            If type = "null3d" Then type = "Null3d.com"
            LaunchProxy(type)
            Return fileUrl
        End If
        If Bootstrap.Settings.AlwaysUseStreamingProxy Then
            LaunchProxy()

            Return BuildProxyUrl(title, "?type=generic&url=" & Uri.EscapeDataString(fileUrl))
        Else
            Return fileUrl
        End If
    End Function

    Public Shared Function BuildProxyUrl(ByVal title As String, ByVal query As String) As String
        If title Is Nothing Then title = "audio"
        If Not title.EndsWith(".mp3") Then title = title & ".mp3"
        Return "http://127.0.0.1:" & Port.ToString() & "/" & Math.Abs(query.GetHashCode()).ToString() & "/" & Uri.EscapeDataString(title) & query

    End Function

    ''' <summary>
    ''' Does nothing if a proxy already answers. Otherwise it starts the executable in proxy mode,
    ''' passing requiredBy after /RequiredBy, and polls every 200 ms for up to 20 tries (about 4
    ''' seconds). It returns whether or not the proxy came up.
    ''' </summary>
    Public Shared Sub LaunchProxy(Optional ByVal requiredBy As String = Nothing)

        If ProxyAliveCache.GetValue() Then Return

        Diagnostics.Process.Start(IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Garbefen.exe", If(requiredBy Is Nothing, "/Proxy", "/Proxy /RequiredBy """ & requiredBy & """"))

        For i = 1 To 20
            Threading.Thread.Sleep(200)

            ' Invalidating first forces a new probe instead of reusing the cached False from the
            ' check above.
            ProxyAliveCache.Invalidate()
            If ProxyAliveCache.GetValue() Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' True only when the test path returns the exact marker text. Any exception, including a
    ''' 10-second timeout, gives False.
    ''' </summary>
    Public Shared Function IsProxyResponding() As Boolean
        Dim req = Http.CreateRequest("http://127.0.0.1:" & Port.ToString() & "/garbefen-proxy-test", False)
        req.Timeout = 10000
        req.ReadWriteTimeout = 10000
        Try
            If Http.GetResponseText(req, Nothing) = "garbefen-streaming-proxy-ok" Then Return True
        Catch ex As Exception
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Clears the stored error, starts a silent-test proxy and waits 8 seconds before probing. The
    ''' result becomes AlwaysUseStreamingProxy. On failure it is logged along with the error text
    ''' that StartListening stores in silent-test mode.
    ''' </summary>
    Public Shared Sub TestStreamingProxy()
        Bootstrap.Settings("StreamingProxyTestErrorMessage") = Nothing

        Diagnostics.Process.Start(IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Garbefen.exe", "/Proxy /SilentTest")

        Threading.Thread.Sleep(8000)

        Dim connected = ProxyAliveCache.GetValue()
        Bootstrap.Settings.AlwaysUseStreamingProxy = connected

        Bootstrap.Settings.IsStreamingProxyTested = True
        Bootstrap.Settings.SaveSettings(False)

        Bootstrap.LogStat("StreamingProxyTest", New Object() {connected, If(connected, Nothing, Bootstrap.Settings("StreamingProxyTestErrorMessage")), SecurityProductLister.ListSecurityProducts()})
    End Sub

    Public Shared Sub StartListening()

        Dim silentTest = My.Application.CommandLineArgs.Contains("/SilentTest")

        Try
            ' The cache, the idle timer and the lock are created before the port opens, because
            ' ConnectionHandler and ReleaseStream use them.
            downloadCache = New Dictionary(Of String, StreamCache)
            idleExitTimer = New System.Timers.Timer
            startStopLock = New Object
            idleExitTimer.Interval = 900000 '15 minuti
            AddHandler idleExitTimer.Elapsed, AddressOf IdleExitTimerCallback
            idleExitTimer.Start()

            UnexpectedSizeMessage = Messages.GetDownloadUnexpectedSize()
            ' Binds to the loopback address, so only connections from this machine reach the
            ' proxy.
            listener = New TcpListener(IPAddress.Loopback, Port)

            Try
                listener.Start()
            Catch listenException As SocketException
                ' If the port is in use and another proxy answers, this process exits with code 0.
                ' Otherwise it exits with 1, first showing a message when /RequiredBy names the
                ' requester and the run is not a silent test.
                If listenException.SocketErrorCode = SocketError.AddressAlreadyInUse Then
                    If IsProxyResponding() Then
                        Environment.Exit(0)
                    Else
                        Dim index = My.Application.CommandLineArgs.IndexOf("/RequiredBy")
                        If index <> -1 AndAlso index + 1 < My.Application.CommandLineArgs.Count Then
                            Dim requiredBy = My.Application.CommandLineArgs(index + 1)
                            If Not silentTest Then MessageBox.Show(String.Format(StringResources.StreamingProxyPortAlreadyUsed(), requiredBy, Port), "Garbefen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Environment.Exit(1)
                    End If
                Else
                    Throw New Exception("Streaming proxy error (" & listenException.SocketErrorCode.ToString() & ", " & listenException.NativeErrorCode.ToString() & ")", listenException)
                End If

            End Try
            ' Accepts connections forever, handing each one to a thread pool thread.
            Do
                Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionHandler, listener.AcceptTcpClient())
            Loop

        Catch ex As Exception When silentTest
            ' The failure is caught only in silent-test mode, where its message is stored for
            ' TestStreamingProxy; otherwise the exception propagates.
            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\dranotia\Garbefen", "StreamingProxyTestErrorMessage", ex.Message)
        End Try

    End Sub


    Private Shared Sub ConnectionHandler(ByVal objTcpClient As Object)
        ' Any connection postpones the idle exit. The timer restarts only when no download is
        ' cached.
        SyncLock startStopLock
            idleExitTimer.Stop()
        End SyncLock

        Dim client = CType(objTcpClient, TcpClient)
        Dim entry As ClientConnection = Nothing

        Try

            Dim stream = client.GetStream()
            Dim reader = New IO.StreamReader(stream, System.Text.Encoding.ASCII)
            Dim requestFirstLine = reader.ReadLine()

            ' Skips the request headers up to the blank line. VB compares Nothing as equal to "",
            ' so end of stream also ends the loop.
            While reader.ReadLine() <> "" : End While

            ' This path-and-query text is used as the cache key and becomes the StreamCache
            ' SourceUrl.
            Dim hash = HtmlSlicer.GetBetween(requestFirstLine, "/", " ", False)

            ' The probe path, or a request with an empty path, gets the fixed marker that
            ' IsProxyResponding checks for.
            If hash = "garbefen-proxy-test" OrElse hash = String.Empty Then
                Dim writer = New IO.StreamWriter(stream, System.Text.Encoding.ASCII)
                writer.WriteLine("HTTP/1.1 200 OK")
                writer.WriteLine("Content-Length: " & "garbefen-streaming-proxy-ok".Length)
                writer.WriteLine("Content-Type: text/plain")
                writer.WriteLine("Connection: close")
                writer.WriteLine()
                writer.Write("garbefen-streaming-proxy-ok")
                writer.Close()
                client.Close()
                SyncLock startStopLock
                    If Not downloadCache.Any Then idleExitTimer.Start()
                End SyncLock
                Return
            End If

            Dim downloadEntry As StreamCache = Nothing
            ' Lookup, insert and AddClient share startStopLock with ReleaseStream. Concurrent
            ' requests for one key therefore share a single download, and a stream cannot be
            ' released between lookup and attach.
            SyncLock startStopLock
                If Not downloadCache.TryGetValue(hash, downloadEntry) Then
                    downloadEntry = New StreamCache(hash)
                    downloadCache.Add(hash, downloadEntry)
                End If
                entry = downloadEntry.AddClient(client)
            End SyncLock


            entry.ServeUntilComplete()
            entry.Dispose()
            entry = Nothing

        Catch ex As Exception

            ' Each close has its own Try, so a failure in the first still lets the second run.
            Try
                client.GetStream().Close()
            Catch ex2 As Exception

            End Try
            Try
                client.Close()
            Catch ex2 As Exception

            End Try

            If entry IsNot Nothing Then entry.Dispose()


        End Try
    End Sub

    ''' <summary>
    ''' Called from a StreamCache's release timer. SourceUrl equals the key stored in
    ''' ConnectionHandler, so exactly that entry is removed before it is disposed.
    ''' </summary>
    Public Shared Sub ReleaseStream(ByVal entry As StreamCache)
        SyncLock startStopLock
            downloadCache.Remove(entry.SourceUrl)
            entry.Dispose()

            If Not downloadCache.Any Then idleExitTimer.Start()
        End SyncLock
    End Sub

End Class
