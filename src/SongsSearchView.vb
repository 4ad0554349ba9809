''' <summary>
''' Shows search results in a list view and routes user actions on the selected result. LoadResults
''' fills the list, and each selection change is re-raised as ItemChosen. Double-click activation
''' and the context menu pick play or download from the global DefaultActionDownload setting and the
''' result's CanPlay. Each action first bumps a counter on the optional SearchSession, then hands
''' off to the result itself. Column clicks replace the list's ColumnSorter.
''' </summary>
Public Class SongsSearchView
    Dim Session As SearchSession
    Dim Changes As ItemChanges

    Public Event ItemChosen As System.EventHandler
    Public WriteOnly Property WaitVisible As Boolean
        Set(show As Boolean)
            ' Bringing the label to the front makes it cover the results list while shown; hiding
            ' needs no z-order change.
            PleaseWaitLabel.Visible = show
            If show Then
                PleaseWaitLabel.BringToFront()
            End If
        End Set
    End Property
    Public ReadOnly Property SelectedResult As SearchResult
        Get
            ' With no selection this returns Nothing, so callers that dereference it directly
            ' assume an item is selected.
            If ResultsList.SelectedItems.Count = 0 Then
                Return Nothing
            End If

            Dim item As ListViewItem = ResultsList.SelectedItems(0)
            ' Each row's Tag holds the SearchResult that built it, and only the first selected row
            ' counts.
            Return item.Tag
        End Get
    End Property

    Public Sub LoadResults(results As LibraryCollection)
        Dim haveresults As Boolean = False
        ResultsList.BeginUpdate()
        ' The active sorter is detached while rows are added, so the list does not re-sort after
        ' every Add, then put back so the batch is sorted once.
        Dim tmp As System.Collections.IComparer = ResultsList.ListViewItemSorter
        ResultsList.ListViewItemSorter = Nothing
        For Each mp3 As SearchResult In results.Items
            haveresults = True
            Dim item As New ListViewItem(mp3.Name)
            mp3.PopulateListItem(item)
            ResultsList.Items.Add(item)
        Next
        ResultsList.ListViewItemSorter = tmp
        ResultsList.EndUpdate()
        ' The wait label stays up when the batch is empty, so an empty load does not hide it.
        If haveresults Then
            WaitVisible = False
        End If
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Results start sorted by relevance; OnColumnClick relies on the sorter always being a
        ' ColumnSorter.
        ResultsList.ListViewItemSorter = New ColumnSorter(ColumnSorter.SortColumn.Relevance)
        ' Add any initialization after the InitializeComponent() call.
        PleaseWaitLabel.Text = StringResources.PleaseWaitLabel()
    End Sub
    Public Sub New(session As SearchSession, changes As ItemChanges)
        ' Runs the designer setup first; Session may stay Nothing, which is why the counters are
        ' guarded, but Changes is used unguarded.
        Me.New()
        Me.Session = session
        Me.Changes = changes
    End Sub

    Public Sub FocusResultsList()
        ResultsList.Focus()
    End Sub
    Public Sub DownloadSelected()
        If Me.Session IsNot Nothing Then
            Me.Session._downloadCount += 1
        End If
        SelectedResult.Preview(Me)
    End Sub
    Private Sub PlaySelected()
        If Me.Session IsNot Nothing Then
            Me.Session._playCount += 1
        End If
        Me.Changes.StopPreview()
        SelectedResult.Play(Me)
    End Sub
    Private Sub PreviewSelected()
        If Me.Session IsNot Nothing Then
            Me.Session._previewCount += 1
        End If
        SelectedResult.Enqueue(Me.Changes)
    End Sub

    Private Sub mnuFile_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles FileMenu.Opening
        Dim file As SearchResult = SelectedResult
        ' Cancelling stops the context menu from opening at all when nothing is selected.
        If file Is Nothing Then
            e.Cancel = True
            Return
        End If
        ' Download becomes the primary item when the setting asks for it or the result cannot
        ' play, matching SelectPrimaryCommand.
        If Bootstrap.Settings.DefaultActionDownload OrElse (Not file.CanPlay) Then
            PrimaryMenuItem.Text = StringResources.ContextDownload()
            SecondaryMenuItem.Text = StringResources.ContextPlay()
        Else
            PrimaryMenuItem.Text = StringResources.ContextPlay()
            SecondaryMenuItem.Text = StringResources.ContextDownload()
        End If
        SecondaryMenuItem.Visible = file.CanPlay
        PreviewMenuItem.Visible = file.CanPreview
        DownloadMp3MenuItem.Visible = TypeOf file Is PreviewableResult
        CopyUrlMenuItem.Visible = file.CanCopyURL
        ' The separator only appears alongside the copy URL item it sets apart.
        SeparatorMenuItem.Visible = file.CanCopyURL
    End Sub

    Private Sub SecondaryMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondaryMenuItem.Click
        ' Mirrors the labels set when the menu opens: if download is primary, the secondary item
        ' plays, otherwise it downloads.
        If Bootstrap.Settings.DefaultActionDownload Then
            Me.PlaySelected()
        Else
            Me.DownloadSelected()
        End If
    End Sub

    Private Sub DownloadMp3MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadMp3MenuItem.Click
        Dim video As PreviewableResult = CType(Me.SelectedResult, PreviewableResult)
        video.DownloadMp3(Me)
    End Sub

    Private Sub PreviewMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewMenuItem.Click
        Me.PreviewSelected()
    End Sub
    Private Sub mnuFileCopyUrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyUrlMenuItem.Click
        Dim url As String = SelectedResult.ResolveUrl(Me)
        ' Clipboard access can fail while another process holds it, so SetText is tried up to
        ' three times, sleeping 700 ms after each failure. The third failure rethrows, so the
        ' worst case waits about 2.1 seconds before the error surfaces.
        Dim count As Integer = 0
        If url IsNot Nothing Then
            While True
                Try
                    count = count + 1
                    System.Windows.Forms.Clipboard.SetText(url)
                    Exit While
                Catch ex As Exception
                    System.Threading.Thread.Sleep(700)
                    If count >= 3 Then
                        Throw ex
                    End If
                End Try
            End While
        End If
    End Sub

    Private Sub SelectPrimaryCommand() Handles ResultsList.ItemActivate
        If Me.SelectedResult Is Nothing Then
            Return
        End If
        ' Same rule as the primary menu item: a result that cannot play is always downloaded.
        If Not Me.SelectedResult.CanPlay OrElse Bootstrap.Settings.DefaultActionDownload Then
            Me.DownloadSelected()
        Else
            Me.PlaySelected()
        End If
    End Sub
    Private Sub lstFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultsList.SelectedIndexChanged
        RaiseEvent ItemChosen(sender, e)
    End Sub

    Private Sub OnColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ResultsList.ColumnClick
        Dim sorter As ColumnSorter = CType(ResultsList.ListViewItemSorter, ColumnSorter)
        ' The column index is cast straight to SortColumn, so column order must match the enum
        ' values.
        Dim column As ColumnSorter.SortColumn = e.Column
        ' Clicking the current column again flips the direction, e.g. relevance descending becomes
        ' ascending. A different column starts from the constructor's default direction.
        If column = sorter.Column Then
            ResultsList.ListViewItemSorter = New ColumnSorter(column, Not sorter.Descending)
        Else
            ResultsList.ListViewItemSorter = New ColumnSorter(column)
        End If
    End Sub

    Private Sub mnuFile_Primary_Click(sender As Object, e As EventArgs) Handles PrimaryMenuItem.Click
        SelectPrimaryCommand()
    End Sub
End Class
