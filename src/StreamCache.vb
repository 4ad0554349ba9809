Imports System.Net
Imports System.Net.Sockets

Public Class StreamCache
    Implements IDisposable

    Private isDisposed As Boolean
    Friend ReadOnly SourceUrl As String
    ''' <summary>
    ''' Guarded by clientsLock. AddClient, RemoveClient and InvokeClients all lock it, so the list
    ''' is never changed while it is being enumerated.
    ''' </summary>
    Private ReadOnly clients As List(Of ClientConnection)

    ''' <summary>
    ''' Keyed by session ID, so later requests with the same sessionId reuse one client instead of
    ''' creating another.
    ''' </summary>
    Private Shared groovesharkClients As New Dictionary(Of String, GroovesharkClient)
    ''' <summary>
    ''' Shared by every instance, so the cookies from one LoginNull3d call serve all requests built
    ''' by GetNull3dRequest.
    ''' </summary>
    Private Shared null3dCookies As New TimedCache(Of CookieContainer)(AddressOf LoginNull3d, 600000)

    ''' <summary>
    ''' SourceUrl is a path plus query, so a placeholder host is prepended only to let Uri parse it.
    ''' That host is never contacted. Every pair must contain '=' and each key may appear once,
    ''' since Substring and Dictionary.Add throw otherwise. Only values are unescaped. The result is
    ''' either an HttpWebRequest that StartDownload still sends (and can resume with a Range) or an
    ''' HttpWebResponse already obtained. An unknown type throws NotSupportedException, which
    ''' StartDownload reports as a failed download.
    ''' </summary>
    Private Shared Function GetWebResponseOrGrooveshark(ByVal url As String) As Object
        Dim parsedUri As New Uri("http://0.0.0.0" & url)
        Dim query = parsedUri.Query.Replace("?", "")
        Dim pairs = query.Split("&"c)
        Dim parameters As New Dictionary(Of String, String)
        For Each pair In pairs
            Dim index = pair.IndexOf("="c)
            Dim key = pair.Substring(0, index)
            Dim value = pair.Substring(index + 1)
            parameters.Add(key, Uri.UnescapeDataString(value))
        Next
        If parameters("type") = "grooveshark" Then Return GetGroovesharkResponse(parameters)
        If parameters("type") = "null3d" Then Return GetNull3dRequest(parameters)
        If parameters("type") = "generic" Then Return GetGenericRequest(parameters)
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' A new client is stored under its own SessionID while lookup uses the sessionId parameter, so
    ''' reuse happens when the two match. Only the lookup and insert are locked; GetMusicStream runs
    ''' outside the lock.
    ''' </summary>
    Private Shared Function GetGroovesharkResponse(ByVal parameters As Dictionary(Of String, String)) As HttpWebResponse
        Dim client As GroovesharkClient
        Dim sessionId = parameters("sessionId")
        SyncLock groovesharkClients
            If groovesharkClients.ContainsKey(sessionId) Then
                client = groovesharkClients(sessionId)
            Else
                client = New GroovesharkClient(parameters)
                groovesharkClients.Add(client.SessionID, client)
            End If
        End SyncLock
        Return client.GetMusicStream(CInt(parameters("songId")), CInt(parameters("artistId"))).Response
    End Function

    ''' <summary>
    ''' Posts the login form without following redirects and returns the container that receives the
    ''' cookies the response sets. The response stream is closed to release the connection.
    ''' </summary>
    Private Shared Function LoginNull3d() As CookieContainer
        Dim cookies As CookieContainer
        Dim requestStream As IO.Stream
        Dim data As Byte()
        Dim req = Http.CreateRequest("http://null3d.com/login/", True)
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        req.AllowAutoRedirect = False
        cookies = New CookieContainer()
        req.CookieContainer = cookies
        requestStream = req.GetRequestStream()
        data = System.Text.Encoding.ASCII.GetBytes("action=login&loki_login=USERNAME&loki_password=PASSWORD")
        requestStream.Write(data, 0, data.Length)
        requestStream.Close()
        Dim response = req.GetResponse()
        response.GetResponseStream().Close()
        response.Close()
        Return cookies
    End Function

    ''' <summary>
    ''' The request is built but not sent, so StartDownload can still add a Range header before
    ''' sending it.
    ''' </summary>
    Private Shared Function GetNull3dRequest(ByVal parameters As Dictionary(Of String, String)) As HttpWebRequest
        Dim req = Http.CreateRequest(parameters("url").Replace("null3d.com", "www.null3d.com"), False)
        req.CookieContainer = null3dCookies.GetValue()
        req.Referer = "http://null3d.com/"
        Return req
    End Function

    Private Shared Function GetGenericRequest(ByVal parameters As Dictionary(Of String, String)) As HttpWebRequest
        Return Http.CreateRequest(parameters("url"), False)
    End Function

    ''' <summary>
    ''' clientsLock must exist before the download is queued, because StartDownload calls
    ''' InvokeClients, which locks it.
    ''' </summary>
    Public Sub New(ByVal url As String)
        Me.SourceUrl = url
        clients = New List(Of ClientConnection)
        clientsLock = New Object
        Threading.ThreadPool.QueueUserWorkItem(AddressOf StartDownload)
    End Sub

    ''' <summary>
    ''' Runs on the download thread after each chunk and on header, completion and failure events.
    ''' While it holds clientsLock, AddClient and RemoveClient wait.
    ''' </summary>
    Private Sub InvokeClients()
        SyncLock clientsLock
            For Each i In clients
                i.Invoke()
            Next
        End SyncLock
    End Sub


    Private clientsLock As Object
    Private Sub StartDownload(ByVal x As Object)
        Dim resp As HttpWebResponse = Nothing
        Dim req As HttpWebRequest = Nothing
        Dim retryCount As Integer
        Dim canRetry As Boolean = True
        Dim bytesThisTime As Integer
        ' VB array sizes are upper bounds, so the first buffer holds 7340033 bytes, and
        ' maxCacheLenInclusive is 7340032 * 32 = 234881024.
        Dim initialCacheLength As Integer = 1024 * 1024 * 7
        Dim maxCacheLenInclusive As Integer = initialCacheLength * 32
        DownloadedBuffer = New Byte(initialCacheLength) {}
        BytesInCache = 0
        StartDate = Date.UtcNow


        ' Runs once unless the Catch resumes it with Continue Do. The Exit Do at the bottom leaves
        ' after success or final failure.
        Do

            Try
                Dim requestOrResponse = GetWebResponseOrGrooveshark(Me.SourceUrl)
                If TypeOf requestOrResponse Is HttpWebRequest Then
                    req = CType(requestOrResponse, HttpWebRequest)
                    ' On a retry only the missing tail is requested. For example, after 3000000
                    ' cached bytes the range starts at 3000000.
                    If BytesInCache <> 0 Then req.AddRange(BytesInCache)
                    resp = CType(req.GetResponse(), HttpWebResponse)
                Else
                    resp = CType(requestOrResponse, HttpWebResponse)


                End If
                bytesThisTime = 0
                ' Only the first attempt checks size and publishes headers. A known length under
                ' 100000 or above the cap fails with no retry. A length of -1 (unknown) passes and
                ' is kept as TotalLength.
                If retryCount = 0 Then
                    Dim len = resp.ContentLength
                    If len <> -1 AndAlso len < 100000 Then
                        canRetry = False
                        Throw New WebException(StreamingProxy.UnexpectedSizeMessage)
                    End If
                    If len > maxCacheLenInclusive Then
                        canRetry = False
                        Throw New Exception("File is too large")
                    End If
                    TotalLength = CInt(len)

                    ContentType = resp.ContentType
                    If ContentType Is Nothing OrElse Not ContentType.StartsWith("audio/") Then ContentType = "audio/mpeg"
                    StatusCode = resp.StatusCode
                    StatusDescription = resp.StatusDescription
                    ' Clients write their headers only once this is True, so calling InvokeClients
                    ' here lets them send headers before any body bytes.
                    IsHeadersValid = True
                    InvokeClients()
                End If
                ' A resumed response must carry Content-Range. Its first number becomes
                ' BytesInCache, so "bytes 3000000-5999999/6000000" gives 3000000 and new data
                ' lands where the server restarted. Without that header the download ends with no
                ' further retry.
                If retryCount > 0 Then
                    Dim cr = resp.Headers(HttpResponseHeader.ContentRange)
                    If cr Is Nothing Then
                        canRetry = False
                        Throw New WebException("Download can't be resumed: the server does not support Content-Range")
                    Else
                        Dim actualPosition = Integer.Parse(Bootstrap.MatchGroupOrThrow(cr, "(?:bytes\s*)?(\d+)"))
                        BytesInCache = actualPosition
                    End If

                End If

                Dim responseStream = resp.GetResponseStream()
                Dim downloadedNow(16383) As Byte
                Do
                    Dim read = responseStream.Read(downloadedNow, 0, downloadedNow.Length)
                    If read = 0 Then Exit Do
                    ' Each growth makes Length * 2 + 1 bytes: 7340033, 14680067, 29360135,
                    ' 58720271, 117440543, 234881087. Once the buffer has reached 234881024 bytes,
                    ' the next overflow fails with no retry.
                    If BytesInCache + read > DownloadedBuffer.Length Then

                        If DownloadedBuffer.Length >= maxCacheLenInclusive Then
                            canRetry = False
                            Throw New Exception("File is too large")
                        End If


                        Dim newDownloadedBuffer(DownloadedBuffer.Length * 2) As Byte
                        Buffer.BlockCopy(DownloadedBuffer, 0, newDownloadedBuffer, 0, BytesInCache)
                        DownloadedBuffer = newDownloadedBuffer
                    End If
                    Array.Copy(downloadedNow, 0, DownloadedBuffer, BytesInCache, read)


                    BytesInCache += read


                    bytesThisTime += read


                    ' After Dispose the loop stops here. The length check below then throws if a
                    ' known length was not reached, and isDisposed blocks the retry.
                    If Me.isDisposed Then Exit Do
                    InvokeClients()
                    ' With no clients the download is throttled. A full 16384-byte chunk sleeps
                    ' CInt(16384 / 25) = 655 ms, about 25000 bytes per second.
                    If clients.Count = 0 Then
                        Threading.Thread.Sleep(CInt(read / 25))
                    End If
                Loop
                resp.Close()
                If TotalLength <> -1 AndAlso BytesInCache < TotalLength Then Throw New FileDownloader.ConnectionLostException()
                EndDate = Date.UtcNow
                IsCompleted = True
                InvokeClients()
            Catch ex As Exception
                ' Allows at most three retries (retryCount 0, 1 and 2), each after 20 seconds. A
                ' retry happens only when more than 100000 bytes are cached, the failed attempt
                ' itself read more than 50000, the error was not marked final and the cache is not
                ' disposed.
                If BytesInCache > 100000 AndAlso retryCount <= 2 AndAlso canRetry AndAlso bytesThisTime > 50000 AndAlso Not Me.isDisposed Then
                    retryCount += 1
                    If resp IsNot Nothing Then resp.Close()
                    Threading.Thread.Sleep(20000)
                    Continue Do
                End If
                ' Otherwise the failure is published as status 570 with the exception message,
                ' replaced by the server's status when a WebException carries a response.
                ' IsHeadersValid is set so clients still waiting for headers receive this status.
                StatusCode = CType(570, HttpStatusCode)
                StatusDescription = ex.Message
                Dim httpEx = TryCast(ex, WebException)
                If httpEx IsNot Nothing Then
                    Dim httpResponse = CType(httpEx.Response, HttpWebResponse)
                    If httpResponse IsNot Nothing Then
                        StatusCode = httpResponse.StatusCode
                        StatusDescription = httpResponse.StatusDescription
                        httpResponse.Close()
                    End If
                End If

                EndDate = Date.UtcNow
                IsCompleted = True
                IsHeadersValid = True
                InvokeClients()
                If resp IsNot Nothing Then resp.Close()
            End Try
            Exit Do
        Loop


    End Sub


    ''' <summary>
    ''' Cancels any release RemoveClient has scheduled, so a stream whose last client just left is
    ''' reused instead of dropped.
    ''' </summary>
    Public Function AddClient(ByVal client As TcpClient) As ClientConnection
        Dim connection As New ClientConnection(Me, client)
        SyncLock clientsLock
            If disposeTimer IsNot Nothing Then disposeTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            clients.Add(connection)

        End SyncLock
        Return connection
    End Function

    ''' <summary>
    ''' When the last client leaves, StreamingProxy.ReleaseStream is scheduled after 20 seconds, or
    ''' after 1 second when SourceUrl contains the host tested here. AddClient cancels it if a
    ''' client arrives first.
    ''' </summary>
    Public Sub RemoveClient(ByVal client As ClientConnection)
        Dim timerInterval = 20000
        SyncLock clientsLock
            clients.Remove(client)


            If clients.Any = False Then
                If disposeTimer Is Nothing Then disposeTimer = New Threading.Timer(AddressOf DisposeTimerCallback)
                If SourceUrl.Contains("skyrock.net") Then timerInterval = 1000
                disposeTimer.Change(timerInterval, Threading.Timeout.Infinite)
            End If
        End SyncLock
    End Sub

    Private disposeTimer As Threading.Timer
    Private Sub DisposeTimerCallback(ByVal sender As Object)
        StreamingProxy.ReleaseStream(Me)

    End Sub



    ''' <summary>
    ''' Meant to be called repeatedly for one client. Each call writes the headers once they are
    ''' known, then every cached byte not yet sent. Returns True only when the download is complete
    ''' and the client has all of BytesInCache.
    ''' </summary>
    Public Function ServeClient(ByVal client As ClientConnection) As Boolean


        If client.HeadersSent = False AndAlso IsHeadersValid Then

            Dim writer = New System.IO.StreamWriter(client.Stream, System.Text.Encoding.ASCII)
            writer.WriteLine("HTTP/1.1 " & CInt(StatusCode).ToString() & " " & StatusDescription)
            ' Content-Length comes from the server when known, else from BytesInCache once
            ' complete. An unfinished download of unknown length sends none.
            If TotalLength <> -1 Then writer.WriteLine("Content-Length: " & TotalLength.ToString())
            writer.WriteLine("X-Bytes-From-Cache: " & BytesInCache.ToString())
            writer.WriteLine("X-Download-Start-Date: " & StartDate.Ticks.ToString())
            If IsCompleted Then
                If TotalLength = -1 Then writer.WriteLine("Content-Length: " & BytesInCache.ToString())
                ' Average bytes per second of the finished download; for example, 6000000 bytes in
                ' 30 seconds prints 200000.
                writer.WriteLine("X-Original-Download-Speed: " & (BytesInCache / (EndDate - StartDate).TotalSeconds).ToString("0"))
            End If
            writer.WriteLine("Content-Type: " & ContentType)
            writer.WriteLine("Connection: close")

            writer.WriteLine()

            writer.Flush()

            client.HeadersSent = True
        End If

        If client.HeadersSent Then
            ' The count is read before the array reference. The downloader copies data in before
            ' raising BytesInCache, and copies old bytes into a grown array before swapping it in,
            ' so the captured array holds at least this many bytes.
            Dim newBytesInClientCache = BytesInCache
            Dim cache = DownloadedBuffer

            ' If a resume lowers BytesInCache below what this client already received, nothing is
            ' written until the cache passes that point again.
            If client.BytesSent < newBytesInClientCache Then
                Dim bytes = newBytesInClientCache - client.BytesSent
                client.Stream.Write(cache, client.BytesSent, bytes)
                client.BytesSent += bytes
            End If
        End If

        If IsCompleted AndAlso client.BytesSent = BytesInCache Then Return True

        Return False
    End Function

    ''' <summary>
    ''' The download loop stops after its current chunk and no retry follows. The pending release
    ''' timer is disposed too.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        isDisposed = True
        If disposeTimer IsNot Nothing Then disposeTimer.Dispose()
    End Sub

    ''' <summary>
    ''' The file is downloaded into this array before being delivered
    ''' </summary>
    Private DownloadedBuffer As Byte()
    Private IsHeadersValid As Boolean
    Private TotalLength As Integer
    Private ContentType As String
    Private IsCompleted As Boolean
    Private BytesInCache As Integer
    Private StatusCode As HttpStatusCode
    Private StatusDescription As String
    Private StartDate As Date
    Private EndDate As Date

End Class
