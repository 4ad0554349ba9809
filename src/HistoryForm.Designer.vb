<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoryForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HistoryForm))
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.ToolsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutomaticDownloadMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BuyMusicMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopMixMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SettingsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckUpdatesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FeedbackMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.SearchBox = New PlaceholderTextBox()
        Me.DidYouMeanPanel = New DidYouMeanControl()
        Me.SpellingLink = New System.Windows.Forms.LinkLabel()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.PreviewPanel = New System.Windows.Forms.Panel()
        Me.PreviewStatusLabel = New System.Windows.Forms.Label()
        Me.PreviewStopButton = New System.Windows.Forms.Button()
        Me.MainStatus = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.BusyProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu.SuspendLayout()
        Me.SearchPanel.SuspendLayout()
        Me.PreviewPanel.SuspendLayout()
        Me.MainStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolsMenu, Me.HelpMenu})
        resources.ApplyResources(Me.MainMenu, "mnuMain")
        Me.MainMenu.Name = "mnuMain"
        '
        'ToolsMenu
        '
        Me.ToolsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AutomaticDownloadMenuItem, Me.BuyMusicMenuItem, Me.StopMixMenuItem, Me.ToolsSeparator, Me.SettingsMenuItem})
        Me.ToolsMenu.Name = "mnuTools"
        resources.ApplyResources(Me.ToolsMenu, "mnuTools")
        '
        'AutomaticDownloadMenuItem
        '
        Me.AutomaticDownloadMenuItem.Name = "mnuTools_AutomaticDownload"
        resources.ApplyResources(Me.AutomaticDownloadMenuItem, "mnuTools_AutomaticDownload")
        '
        'BuyMusicMenuItem
        '
        Me.BuyMusicMenuItem.Image = GarbefenImages.AmazonImage
        Me.BuyMusicMenuItem.Name = "mnuTools_BuyMusic"
        resources.ApplyResources(Me.BuyMusicMenuItem, "mnuTools_BuyMusic")
        '
        'StopMixMenuItem
        '
        Me.StopMixMenuItem.Enabled = False
        Me.StopMixMenuItem.Name = "mnuTools_StopMix"
        resources.ApplyResources(Me.StopMixMenuItem, "mnuTools_StopMix")
        '
        'ToolsSeparator
        '
        Me.ToolsSeparator.Name = "mnuTools_Separator"
        resources.ApplyResources(Me.ToolsSeparator, "mnuTools_Separator")
        '
        'SettingsMenuItem
        '
        Me.SettingsMenuItem.Name = "mnuTools_Settings"
        resources.ApplyResources(Me.SettingsMenuItem, "mnuTools_Settings")
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckUpdatesMenuItem, Me.FeedbackMenuItem})
        Me.HelpMenu.Name = "mnuHelp"
        resources.ApplyResources(Me.HelpMenu, "mnuHelp")
        '
        'CheckUpdatesMenuItem
        '
        Me.CheckUpdatesMenuItem.Name = "mnuHelp_CheckUpdates"
        resources.ApplyResources(Me.CheckUpdatesMenuItem, "mnuHelp_CheckUpdates")
        '
        'FeedbackMenuItem
        '
        Me.FeedbackMenuItem.Name = "mnuHelp_Feedback"
        resources.ApplyResources(Me.FeedbackMenuItem, "mnuHelp_Feedback")
        '
        'SearchPanel
        '
        Me.SearchPanel.Controls.Add(Me.SearchButton)
        Me.SearchPanel.Controls.Add(Me.SearchBox)
        resources.ApplyResources(Me.SearchPanel, "pnlSearch")
        Me.SearchPanel.Name = "pnlSearch"
        '
        'SearchButton
        '
        resources.ApplyResources(Me.SearchButton, "btnSearch")
        Me.SearchButton.Image = GarbefenImages.SearchImage
        Me.SearchButton.Name = "btnSearch"
        Me.SearchButton.TabStop = False
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'SearchBox
        '
        resources.ApplyResources(Me.SearchBox, "edtSearch")
        Me.SearchBox.Name = "edtSearch"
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
        'SpellingLink
        '
        resources.ApplyResources(Me.SpellingLink, "lnkDidYouMean")
        Me.SpellingLink.Name = "lnkDidYouMean"
        Me.SpellingLink.TabStop = True
        '
        'ContentPanel
        '
        resources.ApplyResources(Me.ContentPanel, "pnlContent")
        Me.ContentPanel.Name = "pnlContent"
        '
        'PreviewPanel
        '
        Me.PreviewPanel.Controls.Add(Me.PreviewStatusLabel)
        Me.PreviewPanel.Controls.Add(Me.PreviewStopButton)
        resources.ApplyResources(Me.PreviewPanel, "pnlPreview")
        Me.PreviewPanel.Name = "pnlPreview"
        '
        'PreviewStatusLabel
        '
        resources.ApplyResources(Me.PreviewStatusLabel, "lblPreviewStatus")
        Me.PreviewStatusLabel.Name = "lblPreviewStatus"
        '
        'PreviewStopButton
        '
        resources.ApplyResources(Me.PreviewStopButton, "btnStopPreview")
        Me.PreviewStopButton.Image = GarbefenImages.StopPreviewImage
        Me.PreviewStopButton.Name = "btnStopPreview"
        Me.HintToolTip.SetToolTip(Me.PreviewStopButton, resources.GetString("btnStopPreview.ToolTip"))
        Me.PreviewStopButton.UseVisualStyleBackColor = True
        '
        'MainStatus
        '
        Me.MainStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.BusyProgressBar})
        resources.ApplyResources(Me.MainStatus, "stsMain")
        Me.MainStatus.Name = "stsMain"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "lblStatus"
        resources.ApplyResources(Me.StatusLabel, "lblStatus")
        Me.StatusLabel.Spring = True
        '
        'BusyProgressBar
        '
        Me.BusyProgressBar.Name = "prgBusy"
        resources.ApplyResources(Me.BusyProgressBar, "prgBusy")
        Me.BusyProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'HistoryForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DidYouMeanPanel)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.SpellingLink)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.MainStatus)
        Me.Controls.Add(Me.MainMenu)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "frmMain"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        Me.PreviewPanel.ResumeLayout(False)
        Me.MainStatus.ResumeLayout(False)
        Me.MainStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutomaticDownloadMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuyMusicMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StopMixMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckUpdatesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FeedbackMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents SearchBox As PlaceholderTextBox
    Friend WithEvents DidYouMeanPanel As DidYouMeanControl
    Friend WithEvents SpellingLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents PreviewPanel As System.Windows.Forms.Panel
    Friend WithEvents PreviewStatusLabel As System.Windows.Forms.Label
    Friend WithEvents PreviewStopButton As System.Windows.Forms.Button
    Friend WithEvents MainStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BusyProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
End Class
