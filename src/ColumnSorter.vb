''' <summary>
''' Orders the song results by one column, comparing the rows' SearchResult (the item's Tag):
''' numbers by value, text alphabetically.
''' </summary>
Public Class ColumnSorter
    Implements IComparer

    ''' <summary>The result list's columns, in order, so a column index converts to a member.</summary>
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

    Public ReadOnly Column As SortColumn
    Public ReadOnly Descending As Boolean

    Public Sub New(column As SortColumn, Optional descending As Boolean = True)
        Me.Column = column
        Me.Descending = descending
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim order = Comparer.Default.Compare(GetKey(DirectCast(x, ListViewItem).Tag), GetKey(DirectCast(y, ListViewItem).Tag))
        Return If(Descending, -order, order)
    End Function

    Private Function GetKey(result As SearchResult) As Object
        ' Duration, bitrate and size are known only for UrlSource results; others count as 0.
        Dim source = TryCast(result, UrlSource)
        Select Case Column
            Case SortColumn.Duration : Return If(source Is Nothing, TimeSpan.Zero, source.Duration)
            Case SortColumn.Bitrate : Return If(source Is Nothing, 0, source.Bitrate)
            Case SortColumn.Size : Return If(source Is Nothing, 0L, source.FileSize)
            Case SortColumn.Relevance : Return result.Relevance
            Case SortColumn.Speed : Return result.DownloadSpeed
            Case SortColumn.Reliability : Return result.Reliability
            Case SortColumn.Engine : Return result.SearchEngine.DisplayName
            Case Else : Return result.Name
        End Select
    End Function
End Class
