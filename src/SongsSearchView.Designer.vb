<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SongsSearchView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SongsSearchView))
        Me.ResultsList = New ResultsListView()
        Me.ColumnName = New System.Windows.Forms.ColumnHeader()
        Me.ColumnDuration = New System.Windows.Forms.ColumnHeader()
        Me.ColumnBitrate = New System.Windows.Forms.ColumnHeader()
        Me.ColumnSize = New System.Windows.Forms.ColumnHeader()
        Me.ColumnScore = New System.Windows.Forms.ColumnHeader()
        Me.ColumnSpeed = New System.Windows.Forms.ColumnHeader()
        Me.ColumnReliability = New System.Windows.Forms.ColumnHeader()
        Me.ColumnSearchEngine = New System.Windows.Forms.ColumnHeader()
        Me.FileMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PrimaryMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadMp3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreviewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecondaryMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyUrlMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThumbnailImages = New System.Windows.Forms.ImageList(Me.components)
        Me.PleaseWaitLabel = New System.Windows.Forms.Label()
        Me.FileMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstFiles
        '
        Me.ResultsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnName, Me.ColumnDuration, Me.ColumnBitrate, Me.ColumnSize, Me.ColumnScore, Me.ColumnSpeed, Me.ColumnReliability, Me.ColumnSearchEngine})
        Me.ResultsList.ContextMenuStrip = Me.FileMenu
        resources.ApplyResources(Me.ResultsList, "lstFiles")
        Me.ResultsList.FullRowSelect = True
        Me.ResultsList.HideSelection = False
        Me.ResultsList.MultiSelect = False
        Me.ResultsList.Name = "lstFiles"
        Me.ResultsList.ShowItemToolTips = True
        Me.ResultsList.SmallImageList = Me.ThumbnailImages
        Me.ResultsList.UseCompatibleStateImageBehavior = False
        Me.ResultsList.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        resources.ApplyResources(Me.ColumnName, "colName")
        '
        'colDuration
        '
        resources.ApplyResources(Me.ColumnDuration, "colDuration")
        '
        'colBitrate
        '
        resources.ApplyResources(Me.ColumnBitrate, "colBitrate")
        '
        'colSize
        '
        resources.ApplyResources(Me.ColumnSize, "colSize")
        '
        'colScore
        '
        resources.ApplyResources(Me.ColumnScore, "colScore")
        '
        'colSpeed
        '
        resources.ApplyResources(Me.ColumnSpeed, "colSpeed")
        '
        'colReliability
        '
        resources.ApplyResources(Me.ColumnReliability, "colReliability")
        '
        'colSearchEngine
        '
        resources.ApplyResources(Me.ColumnSearchEngine, "colSearchEngine")
        '
        'mnuFile
        '
        resources.ApplyResources(Me.FileMenu, "mnuFile")
        Me.FileMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrimaryMenuItem, Me.DownloadMp3MenuItem, Me.PreviewMenuItem, Me.SecondaryMenuItem, Me.SeparatorMenuItem, Me.CopyUrlMenuItem})
        Me.FileMenu.Name = "ContextMenuStrip2"
        '
        'mnuFile_Primary
        '
        resources.ApplyResources(Me.PrimaryMenuItem, "mnuFile_Primary")
        Me.PrimaryMenuItem.Name = "mnuFile_Primary"
        '
        'mnuFile_DownloadMp3
        '
        Me.DownloadMp3MenuItem.Name = "mnuFile_DownloadMp3"
        resources.ApplyResources(Me.DownloadMp3MenuItem, "mnuFile_DownloadMp3")
        '
        'mnuFile_Preview
        '
        Me.PreviewMenuItem.Name = "mnuFile_Preview"
        resources.ApplyResources(Me.PreviewMenuItem, "mnuFile_Preview")
        '
        'mnuFile_Secondary
        '
        Me.SecondaryMenuItem.Name = "mnuFile_Secondary"
        resources.ApplyResources(Me.SecondaryMenuItem, "mnuFile_Secondary")
        '
        'mnuFile_Separator
        '
        Me.SeparatorMenuItem.Name = "mnuFile_Separator"
        resources.ApplyResources(Me.SeparatorMenuItem, "mnuFile_Separator")
        '
        'mnuFile_CopyURL
        '
        Me.CopyUrlMenuItem.Name = "mnuFile_CopyURL"
        resources.ApplyResources(Me.CopyUrlMenuItem, "mnuFile_CopyURL")
        '
        'imgsSongsSearch
        '
        Me.ThumbnailImages.ImageStream = CType(resources.GetObject("imgsSongsSearch.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ThumbnailImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ThumbnailImages.Images.SetKeyName(0, "mp3")
        Me.ThumbnailImages.Images.SetKeyName(1, "video")
        Me.ThumbnailImages.Images.SetKeyName(2, "emule")
        '
        'lblSearchFilesPleaseWait
        '
        resources.ApplyResources(Me.PleaseWaitLabel, "lblSearchFilesPleaseWait")
        Me.PleaseWaitLabel.BackColor = System.Drawing.SystemColors.Window
        Me.PleaseWaitLabel.Name = "lblSearchFilesPleaseWait"
        '
        'SongsSearchView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PleaseWaitLabel)
        Me.Controls.Add(Me.ResultsList)
        Me.Name = "SongsSearchView"
        Me.FileMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ResultsList As ResultsListView
    Friend WithEvents ColumnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnDuration As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnBitrate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnScore As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnSpeed As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnReliability As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnSearchEngine As System.Windows.Forms.ColumnHeader
    Friend WithEvents PleaseWaitLabel As System.Windows.Forms.Label
    Friend WithEvents FileMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PrimaryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadMp3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreviewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SecondaryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SeparatorMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyUrlMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThumbnailImages As System.Windows.Forms.ImageList

End Class
