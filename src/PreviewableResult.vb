Imports System.IO

''' <summary>
''' A YouTube video. Its streams are listed on the watch page, which is read once, when a stream is
''' first needed. It can be saved as a video or converted to MP3, and played in the MP3 player, but
''' not previewed inside the program.
''' </summary>
Public Class PreviewableResult
    Inherits SearchResult

    Private ReadOnly _watchUrl As String
    Private _streams As List(Of StreamInfo)

    Public Sub New(watchUrl As String)
        _watchUrl = watchUrl
    End Sub

    Public Sub SetName(name As String)
        Me.Name = name
    End Sub

    ''' <summary>The address of the video stream the settings pick (Mp3ConversionTask downloads it).</summary>
    Public ReadOnly Property Host As String
        Get
            Return PickStream().Url
        End Get
    End Property

    ''' <summary>
    ''' Reads the watch page's "url_encoded_fmt_stream_map": entries separated by commas, each a
    ''' query string with (among others) itag and a percent-encoded url.
    ''' </summary>
    Private Function GetStreams() As List(Of StreamInfo)
        If _streams IsNot Nothing Then Return _streams
        Dim page = Http.GetString(_watchUrl, False, "UTF-8")
        Dim map = HtmlSlicer.GetBetween(page, """url_encoded_fmt_stream_map"": """, """", False)
        Dim streams As New List(Of StreamInfo)
        ' The page writes & inside the JSON string as \u0026.
        For Each entry In map.Replace("\u0026", "&").Split(","c)
            Dim fields As New Dictionary(Of String, String)
            For Each pair In entry.Split("&"c)
                Dim i = pair.IndexOf("="c)
                If i > 0 Then fields(pair.Substring(0, i)) = pair.Substring(i + 1)
            Next
            streams.Add(New StreamInfo(fields))
        Next
        _streams = streams
        Return _streams
    End Function

    ''' <summary>
    ''' Itag 22 (HD MP4) when the settings ask for HD, else itag 18 (MP4), else the first stream listed.
    ''' </summary>
    Private Function PickStream() As StreamInfo
        Dim streams = GetStreams()
        Dim wanted = If(Bootstrap.Settings.UseHDYouTubeVideosWhenAvailable, New Integer() {22, 18}, New Integer() {18})
        For Each itag In wanted
            Dim stream = streams.FirstOrDefault(Function(s) s.Itag = itag)
            If stream IsNot Nothing Then Return stream
        Next
        Return streams(0)
    End Function

    ''' <summary>Reads the watch page with a progress dialog; Nothing when it was cancelled or failed.</summary>
    Private Function PromptForStream(owner As IWin32Window) As StreamInfo
        Dim operation As New FunctionOperation(Of StreamInfo)(Function() PickStream())
        ProgressDialog.ShowProgress(StringResources.RetrievingFullUrl, operation, owner)
        If operation.HasError() Then Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.GetSongFullUrlError, operation.GetError(), owner)
        Return If(operation.IsSucceeded(), operation.GetResult(), Nothing)
    End Function

    Public Overrides ReadOnly Property CanPreview As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanPlay As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanCopyURL As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Saves the video, or converts it to MP3 when the settings say so or the audio type is chosen.
    ''' </summary>
    Public Overrides Sub Preview(owner As IWin32Window)
        If Bootstrap.Settings.AutomaticMp3Conversion Then
            DownloadMp3(owner)
            Return
        End If
        Dim stream = PromptForStream(owner)
        If stream Is Nothing Then Return
        Dim isMp4 = stream.Itag = 22 OrElse stream.Itag = 18
        Dim videoFilter = If(stream.Itag = 22, StringResources.SaveAsMpegHd, If(isMp4, StringResources.SaveAsMpeg, StringResources.SaveAsFlashVideo))
        Dim file As String = Nothing
        Select Case SaveDialogHelper.ShowSaveDialog(Name & If(isMp4, ".mp4", ".flv"), file, videoFilter & "|" & StringResources.SaveAsAudio, 1, owner)
            Case 1
                Dim handle As New DownloadHandle(New FileDownloader(stream.Url, file), owner)
            Case 2
                Dim handle As New DownloadHandle(New Mp3ConversionTask(Me, Path.ChangeExtension(file, ".mp3")), owner)
        End Select
    End Sub

    ''' <summary>The "Download MP3" command: asks for an .mp3 path and converts the video's audio.</summary>
    Public Sub DownloadMp3(owner As IWin32Window)
        Dim file As String = Nothing
        If SaveDialogHelper.ShowSaveDialog(Name & ".mp3", file, StringResources.SaveAsAudio, 1, owner) = 0 Then Return
        Bootstrap.WriteLog("Download MP3: " & Name & " from " & _watchUrl)
        Dim handle As New DownloadHandle(New Mp3ConversionTask(Me, file), owner)
    End Sub

    Public Overrides Sub Play(owner As IWin32Window)
        Dim stream = PromptForStream(owner)
        If stream Is Nothing Then Return
        ShellLauncher.OpenWithPreferredPlayer(StreamingProxy.ResolveStreamUrl(Name, stream.Url))
    End Sub

    ''' <summary>The preview player takes songs only; CanPreview keeps this from being offered.</summary>
    Public Overrides Sub Enqueue(changes As ItemChanges)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Function ResolveUrl(owner As IWin32Window) As String
        Return _watchUrl
    End Function

    Public Overrides ReadOnly Property RawURL As String
        Get
            Return _watchUrl
        End Get
    End Property

    Public Overrides Function GetToolTip() As String
        Return FormatLine(Name) & FormatField("YouTube", _watchUrl)
    End Function

    ''' <summary>Duration, bitrate and size are not known for a video: the cells stay empty.</summary>
    Protected Overrides Sub ConfigureListItem(item As ListViewItem)
        item.SubItems.Add(String.Empty)
        item.SubItems.Add(String.Empty)
        item.SubItems.Add(String.Empty)
    End Sub
End Class
