''' <summary>
''' User control that lists albums and lets the user open one or view its page. SelectedAlbum reads
''' the Tag of the first selected item, so callers of AddListItem must put an Album in each item's
''' Tag. The context menu only opens when something is selected, so its click handlers can use
''' SelectedAlbum without a null check.
''' </summary>
Public Class AlbumsSearchView

#Region "Properties"
    Private Sub AlbumContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AlbumContextMenu.Opening
        ' Cancelling the opening keeps the menu handlers below from getting Nothing from
        ' SelectedAlbum.
        If AlbumListView.SelectedIndices.Count = 0 Then e.Cancel = True
    End Sub

    WriteOnly Property SetSearchWaitVisible As Boolean
        Set(value As Boolean)
            SearchWaitLabel.Visible = value
            ' Brings the label above the list view so it is not hidden behind it.
            If value Then SearchWaitLabel.BringToFront()
        End Set
    End Property

    Event AlbumActivated As EventHandler

    ReadOnly Property SelectedAlbum As Album
        Get
            ' DirectCast throws if the Tag holds something other than an Album.
            Return If(AlbumListView.SelectedItems.Count = 0, Nothing, DirectCast(AlbumListView.SelectedItems(0).Tag, Album))
        End Get
    End Property

#End Region

#Region "Methods"
    Public Sub AddListItem(item As ListViewItem)
        AlbumListView.Items.Add(item)
    End Sub

    Public Sub FocusAlbumList()
        AlbumListView.Focus()
    End Sub

#End Region

#Region "Event Handling"

    Private Sub OpenAlbumMenuItem_Click(sender As Object, e As EventArgs) Handles OpenAlbumMenuItem.Click
        SelectedAlbum.Open(ParentForm)
    End Sub

    Private Sub ViewPageMenuItem_Click(sender As Object, e As EventArgs) Handles ViewPageMenuItem.Click
        SelectedAlbum.ViewPage()
    End Sub

    Private Sub AlbumListView_ItemActivate(sender As Object, e As EventArgs) Handles AlbumListView.ItemActivate
        ' Guards against activation with no selected item.
        If SelectedAlbum Is Nothing Then Return
        SelectedAlbum.Open(ParentForm)
    End Sub

    Private Sub AlbumListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AlbumListView.SelectedIndexChanged
        ' Raised on every selection change, including when the selection is cleared.
        RaiseEvent AlbumActivated(sender, e)
    End Sub

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SearchWaitLabel.Text = StringResources.PleaseWaitLabel()

    End Sub
End Class
