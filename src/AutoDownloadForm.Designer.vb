<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AutoDownloadForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AutoDownloadForm))
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.ChangeFolderLink = New ClickableLink()
        Me.MainPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.InputPanel = New System.Windows.Forms.Panel()
        Me.MainInstructionsLabel = New System.Windows.Forms.Label()
        Me.DidYouMeanPanel = New DidYouMeanControl()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.SearchBox = New PlaceholderTextBox()
        Me.StatusDetailsLabel = New System.Windows.Forms.Label()
        Me.DownloadList = New System.Windows.Forms.ListView()
        Me.DownloadColumn = New System.Windows.Forms.ColumnHeader()
        Me.DownloadImages = New System.Windows.Forms.ImageList(Me.components)
        Me.FileInfoGroup = New System.Windows.Forms.GroupBox()
        Me.FileInfoPanel = New System.Windows.Forms.Panel()
        Me.BitrateEdit = New System.Windows.Forms.Label()
        Me.HostEdit = New System.Windows.Forms.Label()
        Me.PlayButton = New System.Windows.Forms.Button()
        Me.TransferRateEdit = New System.Windows.Forms.Label()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.HostLabel = New System.Windows.Forms.Label()
        Me.BitrateLabel = New System.Windows.Forms.Label()
        Me.SpeedLabel = New System.Windows.Forms.Label()
        Me.DurationLabel = New System.Windows.Forms.Label()
        Me.SizeEdit = New System.Windows.Forms.Label()
        Me.SizeLabel = New System.Windows.Forms.Label()
        Me.DurationEdit = New System.Windows.Forms.Label()
        Me.OpenFolderLink = New ClickableLink()
        Me.OtherVersionLink = New ClickableLink()
        Me.KeywordPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.RemoveKeywordsLabel = New System.Windows.Forms.Label()
        Me.FullSearchLink = New ClickableLink()
        Me.OtherSearchLink = New ClickableLink()
        Me.BottomPanel.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.InputPanel.SuspendLayout()
        Me.FileInfoGroup.SuspendLayout()
        Me.FileInfoPanel.SuspendLayout()
        Me.KeywordPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusLabel
        '
        resources.ApplyResources(Me.StatusLabel, "lblStatus")
        Me.StatusLabel.Name = "lblStatus"
        '
        'ProgressBar
        '
        resources.ApplyResources(Me.ProgressBar, "pgbProgressBar")
        Me.ProgressBar.Name = "pgbProgressBar"
        '
        'CancelButton
        '
        resources.ApplyResources(Me.CancelButton, "btnCancel")
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'BottomPanel
        '
        resources.ApplyResources(Me.BottomPanel, "Panel1")
        Me.BottomPanel.BackColor = System.Drawing.SystemColors.Control
        Me.BottomPanel.Controls.Add(Me.ChangeFolderLink)
        Me.BottomPanel.Controls.Add(Me.CancelButton)
        Me.BottomPanel.Name = "Panel1"
        '
        'ChangeFolderLink
        '
        resources.ApplyResources(Me.ChangeFolderLink, "lnkChangeFolder")
        Me.ChangeFolderLink.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ChangeFolderLink.UnderlineOnHover = False
        Me.ChangeFolderLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ChangeFolderLink.Name = "lnkChangeFolder"
        Me.ChangeFolderLink.TabStop = True
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "panelMain")
        Me.MainPanel.BackColor = System.Drawing.Color.White
        Me.MainPanel.Controls.Add(Me.InputPanel)
        Me.MainPanel.Controls.Add(Me.StatusLabel)
        Me.MainPanel.Controls.Add(Me.ProgressBar)
        Me.MainPanel.Controls.Add(Me.StatusDetailsLabel)
        Me.MainPanel.Controls.Add(Me.DownloadList)
        Me.MainPanel.Controls.Add(Me.FileInfoGroup)
        Me.MainPanel.Controls.Add(Me.OpenFolderLink)
        Me.MainPanel.Controls.Add(Me.OtherVersionLink)
        Me.MainPanel.Controls.Add(Me.KeywordPanel)
        Me.MainPanel.Controls.Add(Me.FullSearchLink)
        Me.MainPanel.Controls.Add(Me.OtherSearchLink)
        Me.MainPanel.Name = "panelMain"
        '
        'InputPanel
        '
        resources.ApplyResources(Me.InputPanel, "panelInput")
        Me.InputPanel.BackColor = System.Drawing.Color.Transparent
        Me.InputPanel.Controls.Add(Me.MainInstructionsLabel)
        Me.InputPanel.Controls.Add(Me.DidYouMeanPanel)
        Me.InputPanel.Controls.Add(Me.SearchButton)
        Me.InputPanel.Controls.Add(Me.SearchBox)
        Me.InputPanel.Name = "panelInput"
        '
        'MainInstructionsLabel
        '
        resources.ApplyResources(Me.MainInstructionsLabel, "lblMainInstructions")
        Me.MainInstructionsLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.MainInstructionsLabel.Name = "lblMainInstructions"
        '
        'DidYouMeanPanel
        '
        resources.ApplyResources(Me.DidYouMeanPanel, "panelDidYouMean")
        Me.DidYouMeanPanel.AttachedButton = Nothing
        Me.DidYouMeanPanel.SelectedIndex = 0
        Me.DidYouMeanPanel.HeaderText = Nothing
        Me.DidYouMeanPanel.Name = "panelDidYouMean"
        Me.DidYouMeanPanel.AttachedTextBox = Nothing
        '
        'SearchButton
        '
        resources.ApplyResources(Me.SearchButton, "btnSearchFiles")
        Me.SearchButton.BackColor = System.Drawing.Color.Transparent
        Me.SearchButton.FlatAppearance.BorderSize = 0
        Me.SearchButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.SearchButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SearchButton.ForeColor = System.Drawing.SystemColors.Window
        Me.SearchButton.Image = GarbefenImages.SearchImage
        Me.SearchButton.Name = "btnSearchFiles"
        Me.SearchButton.TabStop = False
        Me.SearchButton.UseVisualStyleBackColor = False
        '
        'SearchBox
        '
        resources.ApplyResources(Me.SearchBox, "edtAutoSearch")
        Me.SearchBox.ForeColor = System.Drawing.Color.Gray
        Me.SearchBox.Name = "edtAutoSearch"
        '
        'StatusDetailsLabel
        '
        resources.ApplyResources(Me.StatusDetailsLabel, "lblStatusDetails")
        Me.StatusDetailsLabel.Name = "lblStatusDetails"
        '
        'DownloadList
        '
        resources.ApplyResources(Me.DownloadList, "lstDownloads")
        Me.DownloadList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DownloadList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DownloadColumn})
        Me.DownloadList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.DownloadList.MultiSelect = False
        Me.DownloadList.Name = "lstDownloads"
        Me.DownloadList.SmallImageList = Me.DownloadImages
        Me.DownloadList.UseCompatibleStateImageBehavior = False
        Me.DownloadList.View = System.Windows.Forms.View.Details
        '
        'DownloadColumn
        '
        resources.ApplyResources(Me.DownloadColumn, "ColumnHeader1")
        '
        'DownloadImages
        '
        Me.DownloadImages.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.DownloadImages.TransparentColor = System.Drawing.Color.Transparent
        Me.DownloadImages.Images.SetKeyName(0, "mp3")
        '
        'FileInfoGroup
        '
        resources.ApplyResources(Me.FileInfoGroup, "grpFileInfo")
        Me.FileInfoGroup.Controls.Add(Me.FileInfoPanel)
        Me.FileInfoGroup.Name = "grpFileInfo"
        Me.FileInfoGroup.TabStop = False
        '
        'FileInfoPanel
        '
        resources.ApplyResources(Me.FileInfoPanel, "panelFileInfo")
        Me.FileInfoPanel.Controls.Add(Me.BitrateEdit)
        Me.FileInfoPanel.Controls.Add(Me.HostEdit)
        Me.FileInfoPanel.Controls.Add(Me.PlayButton)
        Me.FileInfoPanel.Controls.Add(Me.TransferRateEdit)
        Me.FileInfoPanel.Controls.Add(Me.RemoveButton)
        Me.FileInfoPanel.Controls.Add(Me.HostLabel)
        Me.FileInfoPanel.Controls.Add(Me.BitrateLabel)
        Me.FileInfoPanel.Controls.Add(Me.SpeedLabel)
        Me.FileInfoPanel.Controls.Add(Me.DurationLabel)
        Me.FileInfoPanel.Controls.Add(Me.SizeEdit)
        Me.FileInfoPanel.Controls.Add(Me.SizeLabel)
        Me.FileInfoPanel.Controls.Add(Me.DurationEdit)
        Me.FileInfoPanel.Name = "panelFileInfo"
        '
        'BitrateEdit
        '
        resources.ApplyResources(Me.BitrateEdit, "edtBitrate")
        Me.BitrateEdit.Name = "edtBitrate"
        '
        'HostEdit
        '
        resources.ApplyResources(Me.HostEdit, "edtHost")
        Me.HostEdit.AutoEllipsis = True
        Me.HostEdit.Name = "edtHost"
        '
        'PlayButton
        '
        resources.ApplyResources(Me.PlayButton, "btnPlay")
        Me.PlayButton.BackColor = System.Drawing.SystemColors.Control
        Me.PlayButton.Name = "btnPlay"
        Me.PlayButton.UseVisualStyleBackColor = True
        '
        'TransferRateEdit
        '
        resources.ApplyResources(Me.TransferRateEdit, "edtTransferRate")
        Me.TransferRateEdit.Name = "edtTransferRate"
        '
        'RemoveButton
        '
        resources.ApplyResources(Me.RemoveButton, "btnRemove")
        Me.RemoveButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'HostLabel
        '
        resources.ApplyResources(Me.HostLabel, "lblHost")
        Me.HostLabel.Name = "lblHost"
        '
        'BitrateLabel
        '
        resources.ApplyResources(Me.BitrateLabel, "lblBitrate")
        Me.BitrateLabel.Name = "lblBitrate"
        '
        'SpeedLabel
        '
        resources.ApplyResources(Me.SpeedLabel, "lblSpeed")
        Me.SpeedLabel.Name = "lblSpeed"
        '
        'DurationLabel
        '
        resources.ApplyResources(Me.DurationLabel, "lblDuration")
        Me.DurationLabel.Name = "lblDuration"
        '
        'SizeEdit
        '
        resources.ApplyResources(Me.SizeEdit, "edtSize")
        Me.SizeEdit.Name = "edtSize"
        '
        'SizeLabel
        '
        resources.ApplyResources(Me.SizeLabel, "lblSize")
        Me.SizeLabel.Name = "lblSize"
        '
        'DurationEdit
        '
        resources.ApplyResources(Me.DurationEdit, "edtDuration")
        Me.DurationEdit.Name = "edtDuration"
        '
        'OpenFolderLink
        '
        resources.ApplyResources(Me.OpenFolderLink, "lnkOpenFolder")
        Me.OpenFolderLink.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.OpenFolderLink.UnderlineOnHover = False
        Me.OpenFolderLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.OpenFolderLink.Name = "lnkOpenFolder"
        Me.OpenFolderLink.TabStop = True
        '
        'OtherVersionLink
        '
        resources.ApplyResources(Me.OtherVersionLink, "lnkOtherVersion")
        Me.OtherVersionLink.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.OtherVersionLink.UnderlineOnHover = False
        Me.OtherVersionLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.OtherVersionLink.Name = "lnkOtherVersion"
        Me.OtherVersionLink.TabStop = True
        '
        'KeywordPanel
        '
        resources.ApplyResources(Me.KeywordPanel, "panelRemoveKeywords")
        Me.KeywordPanel.Controls.Add(Me.RemoveKeywordsLabel)
        Me.KeywordPanel.Name = "panelRemoveKeywords"
        '
        'RemoveKeywordsLabel
        '
        resources.ApplyResources(Me.RemoveKeywordsLabel, "lblRemoveKeywords")
        Me.RemoveKeywordsLabel.Name = "lblRemoveKeywords"
        '
        'FullSearchLink
        '
        resources.ApplyResources(Me.FullSearchLink, "lnkFullSearch")
        Me.FullSearchLink.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FullSearchLink.UnderlineOnHover = False
        Me.FullSearchLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.FullSearchLink.Name = "lnkFullSearch"
        Me.FullSearchLink.TabStop = True
        '
        'OtherSearchLink
        '
        resources.ApplyResources(Me.OtherSearchLink, "lnkOtherSearch")
        Me.OtherSearchLink.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.OtherSearchLink.UnderlineOnHover = False
        Me.OtherSearchLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.OtherSearchLink.Name = "lnkOtherSearch"
        Me.OtherSearchLink.TabStop = True
        '
        'AutoDownloadForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.BottomPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmAutoDownload"
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.InputPanel.ResumeLayout(False)
        Me.InputPanel.PerformLayout()
        Me.FileInfoGroup.ResumeLayout(False)
        Me.FileInfoPanel.ResumeLayout(False)
        Me.FileInfoPanel.PerformLayout()
        Me.KeywordPanel.ResumeLayout(False)
        Me.KeywordPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents MainPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents KeywordPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DownloadList As System.Windows.Forms.ListView
    Friend WithEvents StatusDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveKeywordsLabel As System.Windows.Forms.Label
    Friend WithEvents DownloadImages As System.Windows.Forms.ImageList
    Friend WithEvents DownloadColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents FileInfoGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SizeEdit As System.Windows.Forms.Label
    Friend WithEvents DurationEdit As System.Windows.Forms.Label
    Friend WithEvents BitrateEdit As System.Windows.Forms.Label
    Friend WithEvents SizeLabel As System.Windows.Forms.Label
    Friend WithEvents DurationLabel As System.Windows.Forms.Label
    Friend WithEvents BitrateLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents HostLabel As System.Windows.Forms.Label
    Friend WithEvents SpeedLabel As System.Windows.Forms.Label
    Friend WithEvents HostEdit As System.Windows.Forms.Label
    Friend WithEvents TransferRateEdit As System.Windows.Forms.Label
    Friend WithEvents FileInfoPanel As System.Windows.Forms.Panel
    Friend WithEvents SearchBox As PlaceholderTextBox
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents InputPanel As System.Windows.Forms.Panel
    Friend WithEvents DidYouMeanPanel As DidYouMeanControl
    Friend WithEvents MainInstructionsLabel As System.Windows.Forms.Label
    Friend WithEvents FullSearchLink As ClickableLink
    Friend WithEvents OtherVersionLink As ClickableLink
    Friend WithEvents ChangeFolderLink As ClickableLink
    Friend WithEvents OpenFolderLink As ClickableLink
    Friend WithEvents OtherSearchLink As ClickableLink
End Class
