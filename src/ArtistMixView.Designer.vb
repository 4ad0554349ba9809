<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArtistMixView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArtistMixView))
        Me.HistoryButton = New System.Windows.Forms.CheckBox()
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.PauseButton = New System.Windows.Forms.Button()
        Me.ArtistDescriptionLabel = New System.Windows.Forms.Label()
        Me.DownloadButton = New System.Windows.Forms.Button()
        Me.ArtistPictureBox = New System.Windows.Forms.PictureBox()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.HistoryMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SimilarArtistsPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimilarArtistsContainer = New System.Windows.Forms.Panel()
        Me.OtherVersionLink = New ClickableLink()
        Me.InternalStatusLabel = New System.Windows.Forms.Label()
        Me.ResumeButton = New System.Windows.Forms.Button()
        Me.WmpStatusLabel = New System.Windows.Forms.Label()
        Me.ControlPanel = New System.Windows.Forms.Panel()
        Me.HostLabel = New System.Windows.Forms.Label()
        Me.UserStatusLabel = New System.Windows.Forms.Label()
        Me.VolumeTrackBar = New SeekTrackBar()
        Me.DebugInfoPanel = New System.Windows.Forms.Panel()
        Me.SearchEngineLabel = New System.Windows.Forms.Label()
        Me.BitrateLabel = New System.Windows.Forms.Label()
        Me.UrlLabel = New System.Windows.Forms.Label()
        Me.ArtistLink = New ClickableLink()
        Me.FeedbackLink = New ClickableLink()
        CType(Me.ArtistPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SimilarArtistsContainer.SuspendLayout()
        Me.ControlPanel.SuspendLayout()
        CType(Me.VolumeTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DebugInfoPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HistoryButton
        '
        resources.ApplyResources(Me.HistoryButton, "btnHistory")
        Me.HistoryButton.AutoCheck = False
        Me.HistoryButton.BackColor = System.Drawing.SystemColors.Control
        Me.HistoryButton.MinimumSize = New System.Drawing.Size(80, 25)
        Me.HistoryButton.Name = "btnHistory"
        Me.HistoryButton.UseVisualStyleBackColor = True
        '
        'FileNameLabel
        '
        resources.ApplyResources(Me.FileNameLabel, "lblFileName")
        Me.FileNameLabel.Name = "lblFileName"
        '
        'PauseButton
        '
        Me.PauseButton.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.PauseButton, "btnPause")
        Me.PauseButton.Name = "btnPause"
        Me.PauseButton.UseVisualStyleBackColor = True
        '
        'ArtistDescriptionLabel
        '
        resources.ApplyResources(Me.ArtistDescriptionLabel, "lblArtistDescription")
        Me.ArtistDescriptionLabel.Name = "lblArtistDescription"
        '
        'DownloadButton
        '
        Me.DownloadButton.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.DownloadButton, "btnDownload")
        Me.DownloadButton.Name = "btnDownload"
        Me.DownloadButton.UseVisualStyleBackColor = True
        '
        'ArtistPictureBox
        '
        resources.ApplyResources(Me.ArtistPictureBox, "picArtist")
        Me.ArtistPictureBox.Name = "picArtist"
        Me.ArtistPictureBox.TabStop = False
        '
        'NextButton
        '
        Me.NextButton.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.NextButton, "btnNext")
        Me.NextButton.Name = "btnNext"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'HistoryMenu
        '
        Me.HistoryMenu.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.HistoryMenu, "mnuHistory")
        '
        'SimilarArtistsPanel
        '
        resources.ApplyResources(Me.SimilarArtistsPanel, "pnlSimilarArtistsList")
        Me.SimilarArtistsPanel.Name = "pnlSimilarArtistsList"
        '
        'SimilarArtistsContainer
        '
        Me.SimilarArtistsContainer.Controls.Add(Me.SimilarArtistsPanel)
        Me.SimilarArtistsContainer.Controls.Add(Me.OtherVersionLink)
        resources.ApplyResources(Me.SimilarArtistsContainer, "pnlSimilarArtistsContainer")
        Me.SimilarArtistsContainer.Name = "pnlSimilarArtistsContainer"
        '
        'OtherVersionLink
        '
        resources.ApplyResources(Me.OtherVersionLink, "lnkOtherVersion")
        Me.OtherVersionLink.AutoSize = False
        Me.OtherVersionLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.OtherVersionLink.Name = "lnkOtherVersion"
        Me.OtherVersionLink.TabStop = True
        '
        'InternalStatusLabel
        '
        resources.ApplyResources(Me.InternalStatusLabel, "lblInternalStatus")
        Me.InternalStatusLabel.Name = "lblInternalStatus"
        '
        'ResumeButton
        '
        Me.ResumeButton.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.ResumeButton, "btnResume")
        Me.ResumeButton.Name = "btnResume"
        Me.ResumeButton.UseVisualStyleBackColor = True
        '
        'WmpStatusLabel
        '
        resources.ApplyResources(Me.WmpStatusLabel, "lblWmpStatus")
        Me.WmpStatusLabel.Name = "lblWmpStatus"
        '
        'ControlPanel
        '
        Me.ControlPanel.Controls.Add(Me.HostLabel)
        Me.ControlPanel.Controls.Add(Me.UserStatusLabel)
        Me.ControlPanel.Controls.Add(Me.FileNameLabel)
        Me.ControlPanel.Controls.Add(Me.NextButton)
        Me.ControlPanel.Controls.Add(Me.VolumeTrackBar)
        Me.ControlPanel.Controls.Add(Me.ResumeButton)
        Me.ControlPanel.Controls.Add(Me.PauseButton)
        Me.ControlPanel.Controls.Add(Me.HistoryButton)
        Me.ControlPanel.Controls.Add(Me.DownloadButton)
        resources.ApplyResources(Me.ControlPanel, "Panel2")
        Me.ControlPanel.Name = "Panel2"
        '
        'HostLabel
        '
        resources.ApplyResources(Me.HostLabel, "lblHost")
        Me.HostLabel.ForeColor = System.Drawing.Color.DarkGray
        Me.HostLabel.Name = "lblHost"
        '
        'UserStatusLabel
        '
        resources.ApplyResources(Me.UserStatusLabel, "lblUserStatus")
        Me.UserStatusLabel.Name = "lblUserStatus"
        '
        'VolumeTrackBar
        '
        resources.ApplyResources(Me.VolumeTrackBar, "tkbVolume")
        Me.VolumeTrackBar.LargeChange = 20
        Me.VolumeTrackBar.Maximum = 100
        Me.VolumeTrackBar.Name = "tkbVolume"
        Me.VolumeTrackBar.SmallChange = 5
        Me.VolumeTrackBar.TickStyle = System.Windows.Forms.TickStyle.None
        Me.VolumeTrackBar.Value = 50
        '
        'DebugInfoPanel
        '
        Me.DebugInfoPanel.BackColor = System.Drawing.Color.Gray
        Me.DebugInfoPanel.Controls.Add(Me.SearchEngineLabel)
        Me.DebugInfoPanel.Controls.Add(Me.BitrateLabel)
        Me.DebugInfoPanel.Controls.Add(Me.UrlLabel)
        Me.DebugInfoPanel.Controls.Add(Me.InternalStatusLabel)
        Me.DebugInfoPanel.Controls.Add(Me.WmpStatusLabel)
        resources.ApplyResources(Me.DebugInfoPanel, "pnlDebugInfo")
        Me.DebugInfoPanel.Name = "pnlDebugInfo"
        '
        'SearchEngineLabel
        '
        resources.ApplyResources(Me.SearchEngineLabel, "lblSearchEngine")
        Me.SearchEngineLabel.Name = "lblSearchEngine"
        '
        'BitrateLabel
        '
        resources.ApplyResources(Me.BitrateLabel, "lblBitrate")
        Me.BitrateLabel.Name = "lblBitrate"
        '
        'UrlLabel
        '
        resources.ApplyResources(Me.UrlLabel, "lblURL")
        Me.UrlLabel.Name = "lblURL"
        '
        'ArtistLink
        '
        resources.ApplyResources(Me.ArtistLink, "lnkArtist")
        Me.ArtistLink.AutoSize = True
        Me.ArtistLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.ArtistLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.ArtistLink.Name = "lnkArtist"
        Me.ArtistLink.TabStop = True
        '
        'FeedbackLink
        '
        resources.ApplyResources(Me.FeedbackLink, "lnkSendFeedback")
        Me.FeedbackLink.AutoSize = True
        Me.FeedbackLink.LinkColor = System.Drawing.Color.DarkRed
        Me.FeedbackLink.Name = "lnkSendFeedback"
        Me.FeedbackLink.TabStop = True
        '
        'ArtistMixView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DebugInfoPanel)
        Me.Controls.Add(Me.SimilarArtistsContainer)
        Me.Controls.Add(Me.ArtistLink)
        Me.Controls.Add(Me.FeedbackLink)
        Me.Controls.Add(Me.ArtistPictureBox)
        Me.Controls.Add(Me.ControlPanel)
        Me.Controls.Add(Me.ArtistDescriptionLabel)
        Me.MinimumSize = New System.Drawing.Size(0, 280)
        Me.Name = "ArtistMixView"
        CType(Me.ArtistPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SimilarArtistsContainer.ResumeLayout(False)
        Me.SimilarArtistsContainer.PerformLayout()
        Me.ControlPanel.ResumeLayout(False)
        Me.ControlPanel.PerformLayout()
        CType(Me.VolumeTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DebugInfoPanel.ResumeLayout(False)
        Me.DebugInfoPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents PauseButton As System.Windows.Forms.Button
    Friend WithEvents ArtistDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DownloadButton As System.Windows.Forms.Button
    Friend WithEvents ArtistPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents VolumeTrackBar As SeekTrackBar
    Friend WithEvents HistoryMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ArtistLink As ClickableLink
    Friend WithEvents SimilarArtistsPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimilarArtistsContainer As System.Windows.Forms.Panel
    Protected WithEvents HistoryButton As System.Windows.Forms.CheckBox
    Friend WithEvents InternalStatusLabel As System.Windows.Forms.Label
    Friend WithEvents ResumeButton As System.Windows.Forms.Button
    Friend WithEvents WmpStatusLabel As System.Windows.Forms.Label
    Friend WithEvents ControlPanel As System.Windows.Forms.Panel
    Friend WithEvents FeedbackLink As ClickableLink
    Friend WithEvents DebugInfoPanel As System.Windows.Forms.Panel
    Friend WithEvents BitrateLabel As System.Windows.Forms.Label
    Friend WithEvents UrlLabel As System.Windows.Forms.Label
    Friend WithEvents UserStatusLabel As System.Windows.Forms.Label
    Friend WithEvents SearchEngineLabel As System.Windows.Forms.Label
    Friend WithEvents HostLabel As System.Windows.Forms.Label
    Friend WithEvents OtherVersionLink As ClickableLink

End Class
