' TEMPORARY compile placeholders: each block is replaced by a real file.

'== Album
Public Class Album
    Public Sub New(link As String, words As String())
    End Sub
    Public Url, Title, Artist, FullName, ImageUrl, Nfo, Id As String
    Public IsTrusted As Boolean
    Public DownloadLocations As New List(Of DownloadLocation)
    Public Sub Open(owner As IWin32Window)
    End Sub
    Public Sub ViewPage()
    End Sub
    Public Sub OpenProviderPage()
    End Sub
End Class
Public Class DownloadLocation
    Public DisplayName, Id, Password As String
    Public PartCount As Integer
    Public Shared Function ResolveDownloadUrl(url As String) As String
        Return url
    End Function
End Class

'== ClickableLink
Public Class ClickableLink
    Inherits LinkLabel
    Public Property UnderlineOnHover As Boolean
    Public Sub New()
    End Sub
    Public Sub New(underlineOnHover As Boolean)
    End Sub
End Class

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

'== DidYouMeanControl
Public Class DidYouMeanControl
    Inherits Control
    Public AttachedButton As Button
    Public AttachedTextBox As PlaceholderTextBox
    Public SelectedIndex As Integer
    Public HeaderText As String
    Public Items As New List(Of String)
    Public Event ItemSelected(index As Integer, keepControlStyle As Boolean)
    Public Sub ShowItems()
    End Sub
    Public Sub CloseItems()
    End Sub
    Public Sub OnParentMouseDown(lParam As Integer)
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

'== ShellLauncher
Partial Public Class ShellLauncher
    Private Shared Sub OpenFileWithWMP(url As String)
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

'== ResultsListView
Public Class ResultsListView
    Inherits ListView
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

'== ColumnSorter
Public Class ColumnSorter
    Implements IComparer
    Public Enum SortColumn
        Name
        Duration
        Bitrate
        Size
        Relevance
        Speed
        Reliability
        Engine
    End Enum
    Public Column As SortColumn
    Public Descending As Boolean
    Public Sub New(column As SortColumn, Optional descending As Boolean = True)
    End Sub
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Return 0
    End Function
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
