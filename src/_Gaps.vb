' TEMPORARY compile placeholders: each block is replaced by a real file.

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
