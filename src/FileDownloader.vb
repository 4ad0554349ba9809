' Downloads a URL over HTTP into a hidden temporary file beside the target and moves it into place
' when the download succeeds. Run, installed as the work action, calls DownloadFile. DownloadFile
' may first wait until StartAfter, then streams 16 KB chunks into the temp file, reporting
' progress and speed through the inherited setters and DataReceived. A broken or short transfer
' can be resumed with a Range request after a pause. Speed changes reach SpeedChanged through the
' RaiseChangedEvent override, and the Finally block closes the streams and then either moves or
' deletes the temp file.
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class FileDownloader
    Inherits ProgressOperation

    ''' <summary>
    ''' -1 means no minimum; a finished download shorter than this fails, and any value of zero or
    ''' less never triggers that failure.
    ''' </summary>
    Private _expectedSize As Integer = -1
    Private _tempPath As String
    Private _filePath As String
    Private _url As String
    ''' <summary>
    ''' -1 while the server has sent no Content-Length, which turns off progress reporting; after
    ''' success it holds the byte count actually received.
    ''' </summary>
    Private _totalLength As Long = -1
    ''' <summary>
    ''' Compared with Date.UtcNow, so it is read as a UTC time.
    ''' </summary>
    Public StartAfter As Date?
    Private _elapsed As TimeSpan
    Public Event DataReceived As DataReceivedHandler
    Public Event Attempt As AttemptHandler
    Private _speed As Single
    Public Event SpeedChanged As DownloadSpeedHandler

    Public Sub New(url As String, filePath As String)
        DoWorkAction = AddressOf Run
        _url = url
        _filePath = filePath
    End Sub

    Public Function GetExpectedSize() As Integer
        Return _expectedSize
    End Function

    Public Sub SetExpectedSize(value As Integer)
        _expectedSize = value
    End Sub

    Public Function GetTotalLength() As Long
        Return _totalLength
    End Function

    Public Sub SetTotalLength(value As Long)
        _totalLength = value
    End Sub

    Public Function GetFilePath() As String
        Return _filePath
    End Function

    Public Function GetUrl() As String
        Return _url
    End Function

    Private Sub Run()
        DownloadFile()
    End Sub

    Private Sub DownloadFile()
        ' Enabled stays false until the first response shows whether the length is known; Active
        ' is set at once, so the waiting period also shows as busy.
        SetEnabled(False)
        SetActive(True)
        Dim speedFromCache As Boolean
        Dim buffer As Byte()
        Dim canRetry As Boolean
        Dim totalRead As Long
        ' A hidden placeholder holds a free target name during the download. It is deleted on
        ' close. A file already there stays as it is until a finished download replaces it.
        Dim lockFile As FileStream = If(File.Exists(_filePath), Nothing, File.Create(_filePath, 1024, FileOptions.DeleteOnClose))
        ' Placing the temp file in the target's folder keeps the final move within one volume.
        _tempPath = FileHelpers.CreateTempPathBeside(_filePath)
        Dim readError As Exception
        Dim readThisAttempt As Integer
        Dim response As WebResponse
        Dim responseStream As Stream
        Dim startTime As Date
        Dim succeeded As Boolean
        Dim tempFile As FileStream = File.Create(_tempPath)
        FileHelpers.SetHidden(_tempPath, True)
        If lockFile IsNot Nothing Then File.SetAttributes(_filePath, FileAttributes.Hidden)
        Dim retries As Integer

        If StartAfter.HasValue Then
            ' The wait is computed once, then slept in slices of at most 1000 ms while a countdown
            ' is shown: 2500 ms left gives sleeps of 1000, 1000 and 500 with texts (3), (2) and
            ' (1).
            Dim waitMilliseconds As Double = (StartAfter.Value - Date.UtcNow).TotalMilliseconds
            If waitMilliseconds > 0 Then
                Dim waited As Integer = 0
                Do While waited < waitMilliseconds
                    Dim interval As Double = Math.Min(1000, waitMilliseconds - waited)
                    ' The 1 ms floor keeps the loop moving: with a 0.4 ms remainder, waited would
                    ' otherwise round back to the same value on each pass.
                    interval = Math.Max(interval, 1)
                    SetText("(" & Math.Ceiling((waitMilliseconds - waited) / 1000).ToString() & ")")
                    Thread.Sleep(CInt(interval))
                    waited = CInt(waited + interval)
                Loop
                SetText(String.Empty)
            End If
        End If

        succeeded = False
        speedFromCache = False
        ' VB gives the upper bound, so this is 16384 bytes.
        buffer = New Byte(16383) {}
        totalRead = 0
        responseStream = Nothing
        startTime = Date.UtcNow
        response = Nothing
        retries = 0
        canRetry = True
        readThisAttempt = 0
        ' Any URL containing this address never resumes; its first failed read is rethrown.
        If GetUrl().Contains("127.0.0.1") Then
            canRetry = False
        End If

        Dim bytesRead As Integer
        Try
            Do
                ' Per-attempt counters reset, while totalRead carries over and becomes the Range
                ' offset.
                readThisAttempt = 0
                readError = Nothing
                Dim request As HttpWebRequest = CType(WebRequest.Create(GetUrl()), HttpWebRequest)
                If GetUrl().Contains("m0.li.ru") Then
                    request.UserAgent = "Mozilla/5.0 (Windows NT 6.1; rv:2.0b8pre) Gecko/20101111 Firefox/4.0b8pre"
                Else
                    request.UserAgent = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0)"
                End If
                request.Accept = "image/jpeg, application/x-ms-application, image/gif, image/pjpeg, application/x-shockwave-flash, */*"
                request.Headers(HttpRequestHeader.AcceptLanguage) = "en-US"
                request.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
                ' Timeout limits GetResponse to 23 s; ReadWriteTimeout limits each Read to 63 s,
                ' and a stalled Read lands in readError, where it can be resumed.
                request.Timeout = 23000
                request.ReadWriteTimeout = 63000
                If totalRead <> 0 Then
                    ' The offset stays a Long, so a download past 2 GB resumes too.
                    request.AddRange(totalRead)
                End If
                ' An HTTP error status throws here, outside the read catch, so it ends the
                ' download without a retry.
                response = CType(request.GetResponse(), HttpWebResponse)
                Dim bytesFromCache As String = response.Headers("X-Bytes-From-Cache")
                Dim downloadStartDate As String = response.Headers("X-Download-Start-Date")
                ' When both headers are present, the start time comes from the tick count; if an
                ' original speed is also given, that speed is fixed and the per-chunk speed and
                ' progress updates below are skipped.
                If downloadStartDate IsNot Nothing AndAlso bytesFromCache IsNot Nothing Then
                    startTime = New Date(Long.Parse(downloadStartDate))
                    Dim originalSpeed As String = response.Headers("X-Original-Download-Speed")
                    If originalSpeed IsNot Nothing Then
                        speedFromCache = True
                        SetSpeed(CSng(Double.Parse(originalSpeed)))
                    End If
                End If

                If retries = 0 Then
                    Dim contentLength As Long = response.ContentLength
                    If contentLength <> -1 Then
                        _totalLength = contentLength
                    End If
                    If contentLength = 0 Then
                        canRetry = False
                        Throw New WebException("Zero-length file")
                    End If
                    SetEnabled(Not (_totalLength = -1))
                End If

                ' A resumed response must carry a Content-Range starting exactly at totalRead:
                ' after 150000 bytes, "bytes 150000-..." passes, while a response with no
                ' Content-Range header fails without a further retry.
                If retries > 0 Then
                    Dim contentRange As String = response.Headers(HttpResponseHeader.ContentRange)
                    If contentRange Is Nothing Then
                        canRetry = False
                        Throw New WebException("Download can't be resumed: the server does not support Content-Range")
                    End If
                    Dim rangeStart As Long = Long.Parse(MatchFirstGroup(contentRange, "(?:bytes\s*)?(\d+)"))
                    If rangeStart <> totalRead Then
                        canRetry = False
                        Throw New WebException("Download can't be resumed: bad range returned")
                    End If
                End If

                responseStream = response.GetResponseStream()
                SetActive(True)
                Do
                    ' Checked once per chunk, so a cancel takes effect after at most one more
                    ' Read; the Finally block then deletes the partial file.
                    If IsCancellationRequested() Then
                        Throw CancellationErrors.CanceledError
                    End If
                    ' The error is kept rather than thrown so that the resume rule below can weigh
                    ' how much was read.
                    Try
                        bytesRead = responseStream.Read(buffer, 0, buffer.Length)
                    Catch ex As Exception
                        readError = ex
                        Exit Do
                    End Try
                    If bytesRead = 0 Then
                        Exit Do
                    End If
                    totalRead += bytesRead
                    readThisAttempt += bytesRead
                    tempFile.Write(buffer, 0, bytesRead)
                    RaiseEvent DataReceived(buffer, bytesRead)
                    If Not speedFromCache Then
                        If _totalLength <> -1 Then
                            ' For example, 8192 of 32768 bytes gives 0.25; speed is bytes per
                            ' second since startTime, so pauses between attempts lower it.
                            SetProgress(CSng(totalRead / _totalLength))
                        End If
                        _elapsed = Date.UtcNow - startTime
                        SetSpeed(CSng(totalRead / (_elapsed.TotalMilliseconds / 1000)))
                    End If
                Loop

                ' A clean end short of the first response's length counts as a dropped connection,
                ' so it goes through the same resume rule.
                If readError Is Nothing AndAlso _totalLength <> -1 AndAlso totalRead < _totalLength Then
                    readError = New ConnectionLostException()
                End If
                If readError Is Nothing Then
                    Exit Do
                End If
                ' Resuming needs all of these: more than 100000 bytes in total, more than 50000 in
                ' this attempt, retry allowed, and at most 2 earlier retries. This allows up to 3
                ' resumes, so 4 attempts in all.
                If totalRead <= 100000 OrElse retries > 2 OrElse Not canRetry OrElse readThisAttempt <= 50000 Then
                    Throw readError
                End If
                retries += 1
                If response IsNot Nothing Then
                    response.Close()
                End If
                Thread.Sleep(20000)
            Loop

            If totalRead < GetExpectedSize() Then
                Throw New Exception(Messages.GetDownloadUnexpectedSize())
            End If
            ' GetTotalLength now reports the bytes actually received.
            _totalLength = totalRead
            SetActive(False)
            SetProgress(1)
            SetProgress(1)
            succeeded = True
        Finally
            ' Closing the placeholder deletes it through DeleteOnClose; on success, any file
            ' already at the target is deleted so that File.Move, which refuses an existing
            ' destination, can succeed, while a failed download leaves such a file untouched.
            If response IsNot Nothing Then
                response.Close()
            End If
            tempFile.Close()
            If lockFile IsNot Nothing Then lockFile.Close()
            If succeeded OrElse lockFile IsNot Nothing Then File.Delete(_filePath)
            If succeeded Then
                FileHelpers.MoveFile(_tempPath, _filePath)
            Else
                File.Delete(_tempPath)
            End If
        End Try
    End Sub

    Public Function GetElapsed() As TimeSpan
        Return _elapsed
    End Function

    ''' <summary>
    ''' The base is called first so the four inherited events still fire, and SpeedChanged is added
    ''' on top of them.
    ''' </summary>
    Protected Overrides Sub RaiseChangedEvent(kind As Integer)
        MyBase.RaiseChangedEvent(kind)
        Select Case kind
            Case ChangeKind.SpeedChanged
                RaiseEvent SpeedChanged(GetSpeed())
        End Select
    End Sub

    Public Sub SetSpeed(value As Single)
        _speed = value
        RaiseChange(ChangeKind.SpeedChanged)
    End Sub

    Public Function GetSpeed() As Single
        Return _speed
    End Function

    ''' <summary>
    ''' A header that does not match throws InvalidDataException, which ends the download without a
    ''' retry.
    ''' </summary>
    Private Function MatchFirstGroup(input As String, pattern As String) As String
        Dim found As Match = Regex.Match(input, pattern)
        If Not found.Success Then
            Throw New InvalidDataException("Data does not match the pattern")
        End If
        Return found.Groups(1).Value
    End Function

    Public Class ConnectionLostException
        Inherits Exception

        Public Sub New()
            MyBase.New("Connection lost.")
        End Sub
    End Class

    Public Delegate Sub DownloadSpeedHandler(speed As Single)
    Public Delegate Sub DataReceivedHandler(data As Byte(), count As Integer)
    Public Delegate Sub AttemptHandler(attempt As Integer)
End Class
