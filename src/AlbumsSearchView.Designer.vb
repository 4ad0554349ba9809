<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlbumsSearchView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AlbumsSearchView))
        Me.AlbumListView = New System.Windows.Forms.ListView()
        Me.AlbumNameColumn = New System.Windows.Forms.ColumnHeader()
        Me.AlbumContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenAlbumMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewPageMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlbumImages = New System.Windows.Forms.ImageList(Me.components)
        Me.SearchWaitLabel = New System.Windows.Forms.Label()
        Me.AlbumContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'AlbumListView
        '
        Me.AlbumListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.AlbumNameColumn})
        Me.AlbumListView.ContextMenuStrip = Me.AlbumContextMenu
        resources.ApplyResources(Me.AlbumListView, "lstAlbums")
        Me.AlbumListView.MultiSelect = False
        Me.AlbumListView.Name = "lstAlbums"
        Me.AlbumListView.SmallImageList = Me.AlbumImages
        Me.AlbumListView.UseCompatibleStateImageBehavior = False
        Me.AlbumListView.View = System.Windows.Forms.View.Details
        '
        'AlbumNameColumn
        '
        resources.ApplyResources(Me.AlbumNameColumn, "colAlbumName")
        '
        'AlbumContextMenu
        '
        Me.AlbumContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenAlbumMenuItem, Me.ViewPageMenuItem})
        Me.AlbumContextMenu.Name = "mnuAlbum"
        resources.ApplyResources(Me.AlbumContextMenu, "mnuAlbum")
        '
        'OpenAlbumMenuItem
        '
        resources.ApplyResources(Me.OpenAlbumMenuItem, "mnuAlbum_Open")
        Me.OpenAlbumMenuItem.Name = "mnuAlbum_Open"
        '
        'ViewPageMenuItem
        '
        Me.ViewPageMenuItem.Name = "mnuAlbum_ViewPage"
        resources.ApplyResources(Me.ViewPageMenuItem, "mnuAlbum_ViewPage")
        '
        'AlbumImages
        '
        Me.AlbumImages.ImageStream = CType(resources.GetObject("imgsAlbumsSearch.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.AlbumImages.TransparentColor = System.Drawing.Color.Transparent
        Me.AlbumImages.Images.SetKeyName(0, "album")
        '
        'SearchWaitLabel
        '
        resources.ApplyResources(Me.SearchWaitLabel, "lblSearchFilesPleaseWait")
        Me.SearchWaitLabel.BackColor = System.Drawing.SystemColors.Window
        Me.SearchWaitLabel.Name = "lblSearchFilesPleaseWait"
        '
        'AlbumsSearchView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SearchWaitLabel)
        Me.Controls.Add(Me.AlbumListView)
        Me.Name = "AlbumsSearchView"
        Me.AlbumContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AlbumListView As System.Windows.Forms.ListView
    Friend WithEvents AlbumNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents SearchWaitLabel As System.Windows.Forms.Label
    Friend WithEvents AlbumContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenAlbumMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewPageMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlbumImages As System.Windows.Forms.ImageList
End Class
