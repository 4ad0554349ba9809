Imports System.IO

''' <summary>
''' A download manager the program can hand a song's address to: here a command-line downloader,
''' run in the downloads folder.
''' </summary>
Public Class DownloadItem
    Implements IDisposable

    Public Name As String
    ''' <summary>True when the manager's command is found on PATH.</summary>
    Public Exists As Boolean
    Private ReadOnly _command As String
    ''' <summary>Arguments with {0} for the address and {1} for the file name.</summary>
    Private ReadOnly _arguments As String

    Private Sub New(name As String, command As String, arguments As String)
        Me.Name = name
        _command = command
        _arguments = arguments
        Exists = Environment.GetEnvironmentVariable("PATH").Split(Path.PathSeparator).Any(Function(folder) File.Exists(Path.Combine(folder, command)))
    End Sub

    Public Shared Function GetDownloadManagers() As List(Of DownloadItem)
        Return New List(Of DownloadItem) From {
            New DownloadItem("Wget", "wget", "-q -O ""{1}"" ""{0}"""),
            New DownloadItem("curl", "curl", "-s -L -o ""{1}"" ""{0}"""),
            New DownloadItem("aria2", "aria2c", "-q -o ""{1}"" ""{0}""")}
    End Function

    ''' <summary>Starts the download into the downloads folder as name.mp3 and returns at once.</summary>
    Public Sub Download(url As String, name As String)
        Bootstrap.Settings.EnsureDownloadsFolder()
        Dim start As New ProcessStartInfo(_command, String.Format(_arguments, url, SaveDialogHelper.SanitizeFileName(name & ".mp3")))
        start.UseShellExecute = False
        start.WorkingDirectory = Bootstrap.Settings.DownloadsFolder
        Process.Start(start).Dispose()
    End Sub

    ''' <summary>Nothing is held: each download runs as its own process.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
