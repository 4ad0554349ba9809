''' <summary>
''' Drives one song download and its ListView row. Start either begins at once or first resolves the
''' song URL on a FunctionOperation. OnUrlResolved then rejects unsupported hosts and known URLs, or
''' calls BeginDownload, which writes to a temporary file. BufferData gathers the opening bytes to
''' parse MP3 details and raises Completed through the SynchronizationContext captured at
''' construction. OnDownloadFinished marks the item Ready and moves the file into the downloads
''' folder through the Deleted setter. Start needs Pending status, Deleted needs Ready, and every
''' failure or cancel status removes the row.
''' </summary>
Public Class AutoDownloadItem

    Private filePath As String
    Public ReadOnly Property ActualPath() As String
        Get
            Return filePath
        End Get
    End Property

    Public Sub New(ByVal source As UrlSource, ByVal knownUrls As List(Of String))
        sourceSong = source
        songName = sourceSong.Name
        listItem = New System.Windows.Forms.ListViewItem
        listItem.Text = String.Format(StringResources.AutoDownloadFileNameDownloading, songName)
        listItem.Tag = Me
        listItem.ImageKey = "mp3"
        listItem.Selected = True
        ' Captured so that BufferData, running as data arrives, can raise Completed with Send on
        ' the creating thread's context.
        syncContext = System.Threading.SynchronizationContext.Current
        mp3Data = New Mp3Info
        existingUrls = knownUrls
    End Sub

    Private sourceSong As UrlSource
    Public ReadOnly Property Song() As UrlSource
        Get
            Return sourceSong
        End Get
    End Property

    Private songName As String
    Public ReadOnly Property Name() As String
        Get
            Return sourceSong.Name
        End Get
    End Property

    Private mp3Data As Mp3Info
    Public ReadOnly Property Mp3Info() As Mp3Info
        Get
            Return mp3Data
        End Get
    End Property

    Public Function IsLowBitrate() As Boolean
        ' Anything below 95 counts as low, so 64 gives True and 128 gives False. A missing Mp3Info
        ' counts as not low.
        If mp3Data Is Nothing OrElse mp3Data.Bitrate >= 95 Then Return False
        Return True
    End Function

    Private isDeleted As Boolean
    Public Property Deleted() As Boolean
        Get
            Return isDeleted
        End Get
        Set(ByVal value As Boolean)
            ' Only a Ready item can be hidden or restored, and setting the same value does
            ' nothing. Hiding renames the file to a hidden temporary path beside it. Restoring
            ' moves it to a unique song-named .mp3 in the downloads folder and adds it to recent
            ' items.
            If Me.Status <> DownloadStatus.Ready Then Throw New InvalidOperationException
            If value = isDeleted Then Exit Property
            If value Then
                Dim hiddenPath As String = FileHelpers.CreateTempPathBeside(filePath)
                IO.File.Move(filePath, hiddenPath)
                FileHelpers.SetHidden(hiddenPath, True)
                filePath = hiddenPath
                Bootstrap.RefreshJumpList()
            Else
                Dim targetPath As String = SaveDialogHelper.GetUniqueFilePath(Bootstrap.Settings.DownloadsFolder, songName, ".mp3")
                IO.File.Move(filePath, targetPath)
                FileHelpers.SetHidden(targetPath, False)
                filePath = targetPath
                Bootstrap.AddRecentItem(filePath)
            End If
            isDeleted = value
            listItem.ForeColor = If(isDeleted, System.Drawing.Color.Gray, System.Drawing.Color.Black)
        End Set
    End Property

    Public ReadOnly Property SerializedInfo() As String
        Get
            Const separator As String = "|"
            ' Nine pipe-joined fields in this order. Without a downloader, the URL field is empty
            ' and the speed and length are 0.
            Return String.Join(separator, CStr(Deleted), CStr(Status), CStr(Mp3Info.Bitrate), CStr(Mp3Info.Duration), Name, Song.SearchEngine.InternalName, _
                If(downloader Is Nothing, Nothing, downloader.GetUrl()), _
                CStr(If(downloader Is Nothing, 0.0F, downloader.GetSpeed())), _
                CStr(If(downloader Is Nothing, 0L, downloader.GetTotalLength())))
        End Get
    End Property

    Private listItem As System.Windows.Forms.ListViewItem
    Public ReadOnly Property Item() As System.Windows.Forms.ListViewItem
        Get
            Return listItem
        End Get
    End Property

    Public Enum DownloadStatus
        Pending = 0
        ResolvingUrl = 1
        Downloading = 2
        Ready = 3
        Cancelled = 4
        AlreadyExists = 5
        Duplicate = 6
        UrlFailed = 7
        Failed = 8
    End Enum

    Private currentStatus As DownloadStatus = DownloadStatus.Pending
    Public Property Status() As DownloadStatus
        Get
            Return currentStatus
        End Get
        Private Set(ByVal value As DownloadStatus)
            currentStatus = value
            Select Case currentStatus
                ' Every terminal outcome except Ready drops the row from its list view.
                Case DownloadStatus.Cancelled, DownloadStatus.AlreadyExists, DownloadStatus.Duplicate, DownloadStatus.Failed, DownloadStatus.UrlFailed
                    Item.Remove()
            End Select
        End Set
    End Property

    Private Sub BeginDownload()
        Me.Status = DownloadStatus.Downloading
        Bootstrap.Settings.EnsureDownloadsFolder()

        ' ResolveUrl is called again here, even after Start resolved it. The result goes through
        ' StreamingProxy with the song name, and data lands in a temporary file until
        ' OnDownloadFinished moves it.
        downloader = New FileDownloader(StreamingProxy.ResolveStreamUrl(Me.Song.Name, Me.Song.ResolveUrl()), FileHelpers.CreateTempPath(Bootstrap.Settings.DownloadsFolder))
        downloader.SetTotalLength(Me.Song.FileSize)
        downloader.SetExpectedSize(100000)
        AddHandler downloader.DataReceived, AddressOf BufferData

        downloader.AddCompleted(AddressOf OnDownloadFinished)

        If TypeOf Me.Song Is StreamingUrlEntry Then downloader.StartAfter = CType(Me.Song, StreamingUrlEntry).StartAfter

        RaiseEvent Started()
        downloader.StartOnCurrentContext()
    End Sub

    Private Sub BufferData(ByVal data() As Byte, ByVal count As Integer)
        ' Once the header is parsed, further data is ignored here, and the handler is removed at
        ' that point as well.
        If mp3Data.IsParsed Then Exit Sub
        Dim freeSpace As Integer = headerBuffer.Length - bufferLength
        Dim copied As Integer = System.Math.Min(freeSpace, count)
        Buffer.BlockCopy(data, 0, headerBuffer, bufferLength, copied)
        bufferLength += copied
        ' When the 16640-byte window fills and the total length is known, Mp3Info parses it, and
        ' any parse exception just leaves IsParsed false. The chunk's leftover bytes then start a
        ' fresh window. For example, with 16000 bytes buffered and a 1000-byte chunk, 640 bytes
        ' complete the window and the other 360 begin the next one.
        If bufferLength = headerBuffer.Length Then
            If downloader.GetTotalLength() <> -1 Then
                Try
                    mp3Data.Parse(headerBuffer, 16384, CInt(downloader.GetTotalLength()))
                Catch ex As Exception
                End Try
                If mp3Data.IsParsed Then
                    RemoveHandler downloader.DataReceived, AddressOf BufferData
                    ' Send blocks the download callback until the Completed handlers have run on
                    ' the captured context.
                    syncContext.Send(Sub() RaiseEvent Completed(), Nothing)
                End If
            End If
            Dim remaining As Integer = count - copied
            If remaining > 0 Then Buffer.BlockCopy(data, copied, headerBuffer, 0, remaining)
            bufferLength = remaining
        End If
    End Sub
    Private headerBuffer(16639) As Byte, bufferLength As Integer

    Private syncContext As System.Threading.SynchronizationContext

    Public Sub Cancel()
        If downloader IsNot Nothing Then downloader.Cancel()
        If urlOperation IsNot Nothing Then urlOperation.Cancel()

        ' Status becomes Cancelled, which removes the row, only while resolving or downloading. A
        ' Ready or failed item keeps its status.
        If Me.Status = DownloadStatus.Downloading OrElse Me.Status = DownloadStatus.ResolvingUrl Then Me.Status = DownloadStatus.Cancelled
    End Sub

    Public Event Started As StartedHandler

    Public Event StatusChanged As StatusChangedHandler

    Public Event Completed As CompletedHandler

    Private downloader As FileDownloader
    Public ReadOnly Property DownloadOperation() As FileDownloader
        Get
            Return downloader
        End Get
    End Property

    Public Sub Start()
        If Me.Status <> DownloadStatus.Pending Then Throw New InvalidOperationException
        ' Songs without a resolver download at once. Others resolve on a separate operation, and
        ' OnUrlResolved continues from there.
        If Me.Song.HasNoResolver() Then
            Call BeginDownload()
        Else
            Status = DownloadStatus.ResolvingUrl
            urlOperation = New FunctionOperation(Of String)(Function() Song.ResolveUrl())
            urlOperation.AddCompleted(AddressOf OnUrlResolved)
            urlOperation.StartOnCurrentContext()
        End If
    End Sub

    Private urlOperation As FunctionOperation(Of String)

    Private Sub OnUrlResolved(ByVal operation As FunctionOperation(Of String))
        ' A failed operation leaves the status untouched. An error sets UrlFailed, which removes
        ' the row.
        If operation.IsFailed() Then Exit Sub
        If operation.HasError() Then
            Status = DownloadStatus.UrlFailed
            RaiseEvent StatusChanged()
        End If
        If operation.IsSucceeded() Then
            Dim resolvedUrl As String = operation.GetResult()
            ' The resolved URL's host is stored on the song before IsUnsupportedHost checks it,
            ' and an unsupported host is reported as AlreadyExists. The existingUrls check is an
            ' exact string match.
            Me.Song.Host = New Uri(resolvedUrl).Host
            If Me.Song.IsUnsupportedHost() Then
                Status = DownloadStatus.AlreadyExists
                RaiseEvent StatusChanged()
            ElseIf existingUrls.Contains(operation.GetResult()) Then
                Status = DownloadStatus.Duplicate
                RaiseEvent StatusChanged()
            Else
                Me.BeginDownload()
            End If
        End If
    End Sub

    Private existingUrls As List(Of String)

    Public ReadOnly Property Size() As Long
        Get
            ' The parsed MP3 size comes first, then -1 before any download exists, then the
            ' downloader's total length.
            If mp3Data.IsParsed Then Return mp3Data.Size
            If downloader Is Nothing Then Return -1
            Return downloader.GetTotalLength()
        End Get
    End Property

    Public Sub Play(ByVal owner As System.Windows.Forms.IWin32Window)
        ' A Ready file opens from disk, and anything else plays from the song source.
        If Status = DownloadStatus.Ready Then
            ShellLauncher.OpenWithMediaPlayer(ActualPath)
        Else
            Me.Song.PlayInPreferredPlayer(Nothing)
        End If
    End Sub

    Private Sub OnDownloadFinished(ByVal operation As FileDownloader)

        ' As in OnUrlResolved, IsFailed exits quietly, while an error turns the row red and sets
        ' Failed.
        If operation.IsFailed() Then Exit Sub

        If operation.HasError() Then
            Item.ForeColor = System.Drawing.Color.Red
            Status = DownloadStatus.Failed
            RaiseEvent StatusChanged()
        End If

        If operation.IsSucceeded() Then
            Item.Text = Name
            filePath = operation.GetFilePath()
            Status = DownloadStatus.Ready
            ' isDeleted is forced to True so that setting Deleted to False isn't skipped as
            ' unchanged. The setter then moves the temporary file into the downloads folder and
            ' records it. Status must already be Ready, or the setter throws.
            isDeleted = True
            Deleted = False
            RaiseEvent StatusChanged()
        End If
    End Sub

    Public Delegate Sub StartedHandler()
    Public Delegate Sub StatusChangedHandler()
    Public Delegate Sub CompletedHandler()

End Class
