Imports System.IO

''' <summary>
''' Runs one download in a progress window. A finished file joins the recent items; a failure is
''' reported. FileDownloader itself removes the partial file when the download is cancelled.
''' </summary>
Public Class DownloadHandle
    Public Sub New(downloader As FileDownloader, owner As IWin32Window)
        Dim file = downloader.GetFilePath()
        ProgressDialog.ShowProgress(String.Format(StringResources.DownloadDownloadingFrom, Path.GetFileName(file), UrlSource.ExtractHost(downloader.GetUrl())), downloader, owner)
        If downloader.HasError() Then
            Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.DownloadError, downloader.GetError(), owner)
        ElseIf downloader.IsSucceeded() Then
            Bootstrap.AddRecentItem(file)
            If Not Bootstrap.Settings.AutoCloseDownloadWindow Then MessageBox.Show(owner, StringResources.DownloadFinished, Bootstrap.Context.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
