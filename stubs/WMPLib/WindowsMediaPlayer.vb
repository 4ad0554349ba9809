' STAND-IN for the Windows Media Player COM interop (WMPLib): WindowsMediaPlayer and WMPPlayState.
' It is not the real player and plays no sound. Setting URL fetches the media over HTTP (WebRequest with
' the default proxy) on a background thread and raises the play states a real player raises:
' wmppsTransitioning, wmppsBuffering (response received), wmppsPlaying (first bytes read and the MP3
' header probed), wmppsMediaEnded (the stream was read to its end), or MediaError when the fetch fails
' (no response, an HTTP error, no data, or fewer bytes than Content-Length).
' The stream is read no slower than real time. With a known MP3 bitrate it is paced to real time, so a
' 5 second MP3 ends about 5 seconds after it starts; GARBEFEN_WMP_SPEED (a number, default 1) plays
' that many times faster, and 0 reads as fast as the data comes.
' Only the members the program uses are here.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Threading

Namespace Global.WMPLib

    Public Enum WMPPlayState
        wmppsUndefined = 0
        wmppsStopped = 1
        wmppsPaused = 2
        wmppsPlaying = 3
        wmppsScanForward = 4
        wmppsScanReverse = 5
        wmppsBuffering = 6
        wmppsWaiting = 7
        wmppsMediaEnded = 8
        wmppsTransitioning = 9
        wmppsReady = 10
        wmppsReconnecting = 11
    End Enum

    ''' <summary>Handler of WindowsMediaPlayer.PlayStateChange; NewState is a WMPPlayState value.</summary>
    Public Delegate Sub PlayStateChangeEventHandler(ByVal NewState As Integer)

    ''' <summary>Handler of WindowsMediaPlayer.MediaError; pMediaObject is the URL that failed.</summary>
    Public Delegate Sub MediaErrorEventHandler(ByVal pMediaObject As Object)

    ''' <summary>
    ''' Stand-in player. Events are raised on the SynchronizationContext captured when the player was
    ''' created (or when URL was first set, if there was none then); with no context at all they are
    ''' raised on the thread that caused them. Events caused by a call (URL, play, pause, stop) are raised
    ''' during that call, as the real control does.
    ''' </summary>
    Public Class WindowsMediaPlayer

        Public Event PlayStateChange As PlayStateChangeEventHandler
        Public Event MediaError As MediaErrorEventHandler

        Private ReadOnly _sync As New Object()
        Private _context As SynchronizationContext = SynchronizationContext.Current
        Private _url As String = String.Empty
        Private _state As WMPPlayState = WMPPlayState.wmppsUndefined
        Private _session As Session
        Private _bitRate As Integer
        Private _volume As Integer = 50
        Private ReadOnly _controls As WMPControls
        Private ReadOnly _settings As WMPSettings
        Private ReadOnly _network As WMPNetwork
        Private ReadOnly _error As WMPError

        Public Sub New()
            _controls = New WMPControls(Me)
            _settings = New WMPSettings(Me)
            _network = New WMPNetwork(Me)
            _error = New WMPError()
        End Sub

        ''' <summary>The media to play. Setting it drops the current media and starts the new one.</summary>
        Public Property URL As String
            Get
                Return _url
            End Get
            Set(ByVal value As String)
                Dim started As Boolean
                SyncLock _sync
                    If _context Is Nothing Then _context = SynchronizationContext.Current
                    DropSession()
                    _url = If(value, String.Empty)
                    If _url.Length = 0 Then
                        _bitRate = 0
                        _state = WMPPlayState.wmppsUndefined
                    Else
                        StartSession()
                        started = True
                    End If
                End SyncLock
                If started Then RaiseState(WMPPlayState.wmppsTransitioning)
            End Set
        End Property

        Public ReadOnly Property controls As WMPControls
            Get
                Return _controls
            End Get
        End Property

        Public ReadOnly Property settings As WMPSettings
            Get
                Return _settings
            End Get
        End Property

        Public ReadOnly Property network As WMPNetwork
            Get
                Return _network
            End Get
        End Property

        Public ReadOnly Property [Error] As WMPError
            Get
                Return _error
            End Get
        End Property

        Public ReadOnly Property playState As WMPPlayState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>Drops the media and cancels the fetch, raising no event. URL becomes empty.</summary>
        Public Sub close()
            SyncLock _sync
                DropSession()
                _url = String.Empty
                _state = WMPPlayState.wmppsUndefined
            End SyncLock
        End Sub

        Friend Property Volume As Integer
            Get
                Return _volume
            End Get
            Set(ByVal value As Integer)
                _volume = Math.Max(0, Math.Min(100, value))
            End Set
        End Property

        Friend ReadOnly Property BitRate As Integer
            Get
                Return _bitRate
            End Get
        End Property

        Friend Sub Play()
            Dim raise As WMPPlayState = WMPPlayState.wmppsUndefined
            SyncLock _sync
                If _session Is Nothing Then
                    ' Stopped, ended or failed: play starts the media again from the beginning.
                    If _url.Length = 0 Then Return
                    StartSession()
                    raise = WMPPlayState.wmppsTransitioning
                ElseIf _session.Paused Then
                    _session.Paused = False
                    _session.Gate.Set()
                    If _session.Ended Then
                        _session = Nothing
                        raise = WMPPlayState.wmppsMediaEnded
                    Else
                        raise = _session.Reached
                    End If
                    _state = raise
                End If
            End SyncLock
            If raise <> WMPPlayState.wmppsUndefined Then RaiseState(raise)
        End Sub

        Friend Sub Pause()
            SyncLock _sync
                If _session Is Nothing OrElse _session.Paused Then Return
                _session.Paused = True
                _session.Gate.Reset()
                _state = WMPPlayState.wmppsPaused
            End SyncLock
            RaiseState(WMPPlayState.wmppsPaused)
        End Sub

        Friend Sub [Stop]()
            SyncLock _sync
                DropSession()
                If _state = WMPPlayState.wmppsUndefined OrElse _state = WMPPlayState.wmppsStopped Then Return
                _state = WMPPlayState.wmppsStopped
            End SyncLock
            RaiseState(WMPPlayState.wmppsStopped)
        End Sub

        ' Called with _sync held.
        Private Sub StartSession()
            Dim s As New Session(_url)
            _session = s
            _bitRate = 0
            _state = WMPPlayState.wmppsTransitioning
            Dim worker As New Thread(Sub() Fetch(s)) With {.IsBackground = True, .Name = "WMPLib stand-in fetch"}
            worker.Start()
        End Sub

        ' Called with _sync held.
        Private Sub DropSession()
            If _session IsNot Nothing Then
                _session.Cancel()
                _session = Nothing
            End If
        End Sub

        Private Sub RaiseState(ByVal state As WMPPlayState)
            RaiseEvent PlayStateChange(CInt(state))
        End Sub

#Region "Background fetch"

        Private Enum Notice
            Buffering
            Playing
            Ended
            Failed
        End Enum

        Private NotInheritable Class Session
            Public ReadOnly Url As String
            Public ReadOnly Cancelled As New ManualResetEvent(False)
            Public ReadOnly Gate As New ManualResetEvent(True)  ' reset while paused
            ' The fields below are used with the player's _sync held.
            Public Paused As Boolean
            Public Reached As WMPPlayState = WMPPlayState.wmppsTransitioning
            Public Ended As Boolean
            Private _request As WebRequest

            Public Sub New(ByVal url As String)
                Me.Url = url
            End Sub

            Public ReadOnly Property IsCancelled As Boolean
                Get
                    Return Cancelled.WaitOne(0)
                End Get
            End Property

            Public Sub SetRequest(ByVal request As WebRequest)
                _request = request
                If IsCancelled Then Abort()
            End Sub

            Public Sub Cancel()
                Cancelled.Set()
                Abort()
            End Sub

            Private Sub Abort()
                Try
                    Dim r = _request
                    If r IsNot Nothing Then r.Abort()
                Catch
                End Try
            End Sub
        End Class

        Private Shared Function ReadSpeed() As Double
            Dim text = Environment.GetEnvironmentVariable("GARBEFEN_WMP_SPEED")
            Dim speed As Double
            If Not String.IsNullOrEmpty(text) AndAlso Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, speed) Then
                Return Math.Max(0, speed)
            End If
            Return 1
        End Function

        Private Sub Fetch(ByVal s As Session)
            Dim response As WebResponse = Nothing
            Try
                Dim request = WebRequest.Create(New Uri(s.Url))
                s.SetRequest(request)
                response = request.GetResponse()
                If s.IsCancelled Then Return
                Notify(s, Notice.Buffering, Nothing)
                Dim speed = ReadSpeed()
                Dim clock As New Diagnostics.Stopwatch()
                Dim probe As New Mp3Probe()
                Dim buffer(16383) As Byte
                Dim total As Long
                Dim bitsPerSecond As Integer
                Dim announced As Boolean
                Using stream = response.GetResponseStream()
                    Do
                        If Not WaitWhilePaused(s, clock) Then Return
                        Dim n = stream.Read(buffer, 0, buffer.Length)
                        If s.IsCancelled Then Return
                        If n <= 0 Then Exit Do
                        total += n
                        If Not probe.Settled Then
                            probe.Feed(buffer, n)
                            If probe.Kbps > 0 Then
                                bitsPerSecond = probe.Kbps * 1000
                                SetBitRate(s, bitsPerSecond)
                            End If
                        End If
                        If Not announced AndAlso probe.Settled Then
                            announced = True
                            clock.Start()
                            Notify(s, Notice.Playing, Nothing)
                        End If
                        ' Keeps at most 2 seconds ahead of the playing position.
                        If announced AndAlso speed > 0 AndAlso bitsPerSecond > 0 Then
                            If Not WaitForClock(s, clock, total * 8.0 / bitsPerSecond / speed - 2) Then Return
                        End If
                    Loop
                End Using
                If total = 0 Then Throw New IO.InvalidDataException("The media has no data.")
                If response.ContentLength > 0 AndAlso total < response.ContentLength Then
                    Throw New IO.EndOfStreamException("The connection closed after " & total & " of " & response.ContentLength & " bytes.")
                End If
                If Not announced Then
                    announced = True
                    clock.Start()
                    Notify(s, Notice.Playing, Nothing)
                End If
                ' The media ends when its last byte has been played.
                If speed > 0 AndAlso bitsPerSecond > 0 Then
                    If Not WaitForClock(s, clock, total * 8.0 / bitsPerSecond / speed) Then Return
                End If
                Notify(s, Notice.Ended, Nothing)
            Catch ex As Exception
                If Not s.IsCancelled Then Notify(s, Notice.Failed, ex)
            Finally
                If response IsNot Nothing Then
                    Try
                        response.Close()
                    Catch
                    End Try
                End If
            End Try
        End Sub

        ' Blocks while the session is paused, with the clock stopped. False when cancelled.
        Private Shared Function WaitWhilePaused(ByVal s As Session, ByVal clock As Diagnostics.Stopwatch) As Boolean
            If s.Gate.WaitOne(0) Then Return Not s.IsCancelled
            clock.Stop()
            WaitHandle.WaitAny(New WaitHandle() {s.Cancelled, s.Gate})
            clock.Start()
            Return Not s.IsCancelled
        End Function

        ' Waits until the clock reaches the given seconds. False when cancelled.
        Private Shared Function WaitForClock(ByVal s As Session, ByVal clock As Diagnostics.Stopwatch, ByVal seconds As Double) As Boolean
            Do
                Dim ahead = seconds - clock.Elapsed.TotalSeconds
                If ahead <= 0 Then Return Not s.IsCancelled
                If s.Cancelled.WaitOne(TimeSpan.FromSeconds(Math.Min(ahead, 0.25))) Then Return False
                If Not WaitWhilePaused(s, clock) Then Return False
            Loop
        End Function

        Private Sub SetBitRate(ByVal s As Session, ByVal bitsPerSecond As Integer)
            SyncLock _sync
                If s Is _session Then _bitRate = bitsPerSecond
            End SyncLock
        End Sub

        ' Hands a notice from the fetch thread to the captured context (or runs it here without one).
        Private Sub Notify(ByVal s As Session, ByVal notice As Notice, ByVal ex As Exception)
            Dim context = _context
            If context Is Nothing Then
                Deliver(s, notice, ex)
                Return
            End If
            Try
                context.Post(Sub(state) Deliver(s, notice, ex), Nothing)
            Catch
                ' The context is gone (its window was closed): nobody is listening.
            End Try
        End Sub

        ' Turns a notice into the event, unless the session was dropped or is paused meanwhile. A paused
        ' session keeps the notice, and play() raises it.
        Private Sub Deliver(ByVal s As Session, ByVal notice As Notice, ByVal ex As Exception)
            Dim state As WMPPlayState
            SyncLock _sync
                If s IsNot _session OrElse s.IsCancelled Then Return
                Select Case notice
                    Case Notice.Buffering
                        s.Reached = WMPPlayState.wmppsBuffering
                        If s.Paused Then Return
                        state = WMPPlayState.wmppsBuffering
                    Case Notice.Playing
                        s.Reached = WMPPlayState.wmppsPlaying
                        If s.Paused Then Return
                        state = WMPPlayState.wmppsPlaying
                    Case Notice.Ended
                        s.Ended = True
                        If s.Paused Then Return
                        _session = Nothing
                        state = WMPPlayState.wmppsMediaEnded
                    Case Else
                        _session = Nothing
                        _state = WMPPlayState.wmppsUndefined
                        _error.Add(ex)
                End Select
                If notice <> Notice.Failed Then _state = state
            End SyncLock
            If notice = Notice.Failed Then
                RaiseEvent MediaError(s.Url)
            Else
                RaiseState(state)
            End If
        End Sub

#End Region

    End Class

    ''' <summary>WindowsMediaPlayer.controls.</summary>
    Public NotInheritable Class WMPControls
        Private ReadOnly _player As WindowsMediaPlayer

        Friend Sub New(ByVal player As WindowsMediaPlayer)
            _player = player
        End Sub

        ''' <summary>Resumes after pause, or starts the media again after stop, its end or an error.</summary>
        Public Sub play()
            _player.Play()
        End Sub

        ''' <summary>Raises wmppsPaused and suspends the fetch.</summary>
        Public Sub pause()
            _player.Pause()
        End Sub

        ''' <summary>Cancels the fetch and raises wmppsStopped.</summary>
        Public Sub [stop]()
            _player.Stop()
        End Sub
    End Class

    ''' <summary>WindowsMediaPlayer.settings.</summary>
    Public NotInheritable Class WMPSettings
        Private ReadOnly _player As WindowsMediaPlayer

        Friend Sub New(ByVal player As WindowsMediaPlayer)
            _player = player
        End Sub

        ''' <summary>0 to 100; 50 at first. Values outside are clamped.</summary>
        Public Property volume As Integer
            Get
                Return _player.Volume
            End Get
            Set(ByVal value As Integer)
                _player.Volume = value
            End Set
        End Property
    End Class

    ''' <summary>WindowsMediaPlayer.network.</summary>
    Public NotInheritable Class WMPNetwork
        Private ReadOnly _player As WindowsMediaPlayer

        Friend Sub New(ByVal player As WindowsMediaPlayer)
            _player = player
        End Sub

        ''' <summary>Bits per second of the current media: the bitrate of its first MP3 frame header
        ''' times 1000, or 0 while unknown (or when the media is not MP3).</summary>
        Public ReadOnly Property bitRate As Integer
            Get
                Return _player.BitRate
            End Get
        End Property
    End Class

    ''' <summary>WindowsMediaPlayer.Error: the queue of media errors.</summary>
    Public NotInheritable Class WMPError
        Private ReadOnly _queue As New List(Of Exception)

        Friend Sub New()
        End Sub

        Friend Sub Add(ByVal ex As Exception)
            SyncLock _queue
                _queue.Add(ex)
            End SyncLock
        End Sub

        ''' <summary>How many errors are queued.</summary>
        Public ReadOnly Property errorCount As Integer
            Get
                SyncLock _queue
                    Return _queue.Count
                End SyncLock
            End Get
        End Property

        Public Sub clearErrorQueue()
            SyncLock _queue
                _queue.Clear()
            End SyncLock
        End Sub
    End Class

End Namespace
