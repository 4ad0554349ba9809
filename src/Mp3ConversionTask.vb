Imports System.IO
Imports System.Threading

Friend Class Mp3ConversionTask
	Inherits FileDownloader
	
	''' <summary>
	''' _source supplies the URL handed to the base downloader and the address of the video that Run
	''' fetches.
	''' </summary>
	Private _source As PreviewableResult
	Private _destination As String
	''' <summary>
	''' These are kept in fields so ReleaseResources can stop the video download, the FFmpeg
	''' download and the converter process if the task is torn down mid-run.
	''' </summary>
	Private _videoDownload As FileDownloader
	Private _ffmpegDownload As FileDownloader
	Private _ffmpegProcess As Process
	
	Public Sub New(ByVal source As PreviewableResult, ByVal destination As String)
		MyBase.New(source.RawUrl, destination)
		Me._source = source
		Me._destination = destination
		' Replaces the base download work with the download-then-convert sequence in Run.
		Me.DoWorkAction = AddressOf Me.Run
	End Sub
	
	Private Sub Run()
		Me.SetActive(True)
		Me.SetEnabled(True)
		Dim output As FileStream
		Dim succeeded As Boolean
		Dim mp3Path As String
		' The video goes to a new GUID-named file in the temp folder, so no two conversions share
		' it. The MP3 is written to a temp path derived from the destination and is moved into
		' place only on success.
		Dim videoPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mpg")
		mp3Path = FileHelpers.CreateTempPathWithSuffix(Me._destination, ".mp3")
		' A file already there stays as it is until a finished conversion replaces it.
		output = If(File.Exists(Me._destination), Nothing, New FileStream(Me._destination, FileMode.Create, FileAccess.Write, FileShare.None))
		' The empty placeholder is hidden so it doesn't show as a finished file while the
		' conversion runs.
		If output IsNot Nothing Then FileHelpers.SetHidden(Me._destination, True)
		succeeded = False
		Try
			Dim videoUrl As String = Me._source.Host
			' FFmpeg's -ab option takes bits per second, so 192000 requests 192 kbit/s audio.
			Dim bitrate As Integer = 192000
			Me._videoDownload = New FileDownloader(videoUrl, videoPath)
			Me._videoDownload.SetExpectedSize(100000)
			AddHandler Me._videoDownload.ProgressChanged, AddressOf Me.OnDownloadProgress
			AddHandler Me._videoDownload.SpeedChanged, AddressOf Me.OnSpeedChanged
			Me._videoDownload.Invoke()
			' A failed video download is reported as cancellation, and any other recorded error is
			' rethrown as it is.
			If Me._videoDownload.IsFailed() Then
				Throw CancellationErrors.CanceledError
			End If
			If Me._videoDownload.HasError() Then
				Throw Me._videoDownload.GetError()
			End If
			Dim ffmpegPath As String = Me.GetFFmpegPath()
			Me.SetText(StringResources.DownloadExtractingAudio())
			Me.SetEnabled(False)
			' The arguments expand to -i "video" -ab 192000 "mp3". The format indices {0},{2},{1}
			' place the bitrate before the output path.
			Dim startInfo As New ProcessStartInfo(ffmpegPath, String.Format("-i ""{0}"" -ab {2} ""{1}""", videoPath, mp3Path, bitrate))
			startInfo.CreateNoWindow = True
			startInfo.WindowStyle = ProcessWindowStyle.Hidden
			Me._ffmpegProcess = Process.Start(startInfo)
			' Polls up to 31 times at 100 ms, about 3.1 s, so the MP3 can be hidden as soon as
			' FFmpeg creates it. If the file appears later, the loop just ends and the file stays
			' visible.
			For attempt As Integer = 0 To 30
				Thread.Sleep(100)
				If File.Exists(mp3Path) Then
					FileHelpers.SetHidden(mp3Path, True)
					Exit For
				End If
			Next
			Me._ffmpegProcess.WaitForExit()
			' Cancellation is checked only after FFmpeg exits, so a cancel during conversion still
			' waits for the process to finish.
			If Me.IsCancellationRequested() Then
				Throw CancellationErrors.CanceledError
			End If
			Me.SetEnabled(True)
			Me.SetProgress(1.0F)
			succeeded = True
		Finally
			If output IsNot Nothing Then output.Close()
			' The destination is deleted when a placeholder was created here, or on success so the
			' MP3 can be moved over it. A file that existed before a failed run survives.
			If succeeded OrElse output IsNot Nothing Then File.Delete(Me._destination)
			File.Delete(videoPath)
			If succeeded Then
				FileHelpers.MoveFile(mp3Path, Me._destination)
			Else
				File.Delete(mp3Path)
			End If
		End Try
		' This is reached only when no exception escaped the Try, because an exception propagates
		' past the Finally block.
		Me.SetText(StringResources.DownloadFinished())
	End Sub
	
	Private Sub OnDownloadProgress(ByVal progress As Single)
		Me.SetProgress(progress)
	End Sub
	
	Private Sub OnSpeedChanged(ByVal speed As Integer)
		Me.SetSpeed(speed)
	End Sub
	
	Public Overrides Sub ReleaseResources()
		MyBase.ReleaseResources()
		If Me._videoDownload IsNot Nothing Then
			Me._videoDownload.ReleaseResources()
		End If
		If Me._ffmpegDownload IsNot Nothing Then
			Me._ffmpegDownload.ReleaseResources()
		End If
		If Me._ffmpegProcess IsNot Nothing Then
			Me._ffmpegProcess.Close()
		End If
	End Sub
	
	Private Function GetFFmpegPath() As String
		' Looks beside the executable first, then in the user's local app data. It downloads into
		' local app data only when neither copy exists, so later runs find it there.
		Dim ffmpegPath As String = Path.GetDirectoryName(Application.ExecutablePath) & "\ffmpeg.exe"
		If File.Exists(ffmpegPath) Then
			Return ffmpegPath
		End If
		ffmpegPath = Bootstrap.Settings.UserLocalAppData & "\ffmpeg.exe"
		If File.Exists(ffmpegPath) Then
			Return ffmpegPath
		End If
		Me._ffmpegDownload = New FileDownloader(Bootstrap.Context.ServerUrl & "?GetFFmpeg=1", ffmpegPath)
		Me._ffmpegDownload.SetExpectedSize(200000)
		Me.SetText(StringResources.DownloadDownloadingFFmpeg())
		AddHandler Me._ffmpegDownload.ProgressChanged, AddressOf Me.OnDownloadProgress
		AddHandler Me._ffmpegDownload.SpeedChanged, AddressOf Me.OnSpeedChanged
		Me._ffmpegDownload.Invoke()
		' Failures are reported the same way as for the video download, but any other error
		' becomes a message that points to the full installer.
		If Me._ffmpegDownload.IsFailed() Then
			Throw CancellationErrors.CanceledError
		End If
		If Me._ffmpegDownload.HasError() Then
			Throw New Exception("Unable to download FFmpeg. Updated installations of Garbefen might not include FFmpeg. Download the full Garbefen installer from http://downloads.example/?page=garbefen.")
		End If
		Return ffmpegPath
	End Function
End Class
