' TEMPORARY compile placeholders: each block is replaced by a real file.

'== ClientConnection
Public Class ClientConnection
    Implements IDisposable
    Public IsConnectionBuffered As Boolean
    Public Stream As IO.Stream
    Public BytesInClientCache As Integer
    Public Sub New(cache As StreamCache, client As Net.Sockets.TcpClient)
    End Sub
    Public Sub Invoke()
    End Sub
    Public Sub EnterLoopAndDo()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

'== Grooveshark
Public MustInherit Class GroovesharkRequestBuilder(Of TParams, TResponse)
    Public Overridable Function AllowedMobile() As Boolean
        Return False
    End Function
    Protected MustOverride Function GetMethodName() As String
    Protected Overridable Function GetClientFix() As GrooveFix
        Return Nothing
    End Function
End Class
Public Class GrooveFix
End Class
Public Class GetStreamKeyFromSongIDEx
    Public Class GetStreamKeyFromSongIDExResult
    End Class
End Class
Public Class GroovesharkClient
    Public Shared JSQueue As GrooveFix
    Public SessionID As String
    Public Sub New(a As Boolean, b As Object, c As Boolean, d As Object)
    End Sub
    Public Sub New(parameters As Dictionary(Of String, String))
    End Sub
    Public Function SearchArtist(query As String) As SearchArtist.getSearchArtistResultsResponse
        Return Nothing
    End Function
    Public Function Ex_SerializeParameters() As String
        Return Nothing
    End Function
    Public Function GetMusicStream(songId As Integer, artistId As Integer) As MusicStream
        Return Nothing
    End Function
    Public Class MusicStream
        Public Response As Net.HttpWebResponse
    End Class
End Class

'== HistoryForm
Public Class HistoryForm
    Inherits Form
    Public StopMixCommand As ToolStripItem
    Public Sub New()
    End Sub
    Public Sub New(forYouTubeLink As Boolean)
    End Sub
    Public Sub PlaceAfter(previous As HistoryForm)
    End Sub
    Public Sub StartSearch(query As String, kind As SortOrder)
    End Sub
    Public Sub OnArtistSearchEnded()
    End Sub
End Class

'== ShellLauncher
Partial Public Class ShellLauncher
    Private Shared Sub OpenFileWithWMP(url As String)
    End Sub
End Class

'== ItemChanges
Public Class ItemChanges
    Public Sub Enqueue(source As UrlSource)
    End Sub
    Public Sub StopPreview()
    End Sub
End Class

'== PreviewableResult
Public Class PreviewableResult
    Inherits SearchResult
    Public Overrides ReadOnly Property CanPreview As Boolean = True
    Public Overrides ReadOnly Property CanPlay As Boolean = True
    Public Overrides ReadOnly Property CanCopyURL As Boolean = True
    Public Overrides Sub Preview(owner As IWin32Window)
    End Sub
    Public Overrides Sub Play(owner As IWin32Window)
    End Sub
    Public Overrides Sub Enqueue(changes As ItemChanges)
    End Sub
    Public Overrides Function ResolveUrl(owner As IWin32Window) As String
        Return Nothing
    End Function
    Public Overrides Function GetToolTip() As String
        Return Nothing
    End Function
    Public Overrides ReadOnly Property RawURL As String = Nothing
    Protected Overrides Sub ConfigureListItem(item As ListViewItem)
    End Sub
    Public Host As String

    Public Sub New(url As String)
    End Sub
    Public Sub SetName(name As String)
    End Sub
    Public Sub DownloadMp3(owner As IWin32Window)
    End Sub
End Class

'== UninstallReason
Public Class UninstallReason
    Public Sub New(id As String, text As String)
    End Sub
    Public Sub New(id As String, text As String, comments As String)
    End Sub
End Class

'== Mp3Info
Public Class Mp3Info
    Public IsParsed As Boolean
    Public Bitrate, Duration As Integer
    Public Size As Long
    Public Sub Parse(buffer As Byte(), length As Integer, totalLength As Integer)
    End Sub
End Class

'== Dialogs
Public Enum ErrorDialogKind
    Comment
    Suggestion
    BugReport
    Question
    Uninstall
End Enum
Public Class ErrorDialog
    Inherits Form
    Public Sub New(kind As ErrorDialogKind, app As ApplicationInfo, details As String)
    End Sub
End Class
Public Class ReportDialog
    Inherits Form
    Public Sub New(reporter As ErrorReporter, text As String, app As ApplicationInfo, ex As Exception, fatal As Boolean)
    End Sub
End Class
Public Class UpdateDialog
    Inherits Form
    Public Sub New(name As String, shortText As String, longText As String, hasUrl As Boolean)
    End Sub
End Class

'== Downloads
Public Class DownloadHandle
    Public Sub New(downloader As FileDownloader, owner As IWin32Window)
    End Sub
End Class
Public Class DownloadItem
    Implements IDisposable
    Public Name As String
    Public Exists As Boolean
    Public Shared Function GetDownloadManagers() As List(Of DownloadItem)
        Return New List(Of DownloadItem)
    End Function
    Public Sub Download(url As String, name As String)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
