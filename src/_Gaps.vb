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

'== ItemChanges
Public Class ItemChanges
    Public Sub Enqueue(source As UrlSource)
    End Sub
    Public Sub StopPreview()
    End Sub
End Class

'== ResultsListView
Public Class ResultsListView
    Inherits ListView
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
