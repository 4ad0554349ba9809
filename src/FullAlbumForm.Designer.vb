<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FullAlbumForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FullAlbumForm))
        Me.CoverPicture = New System.Windows.Forms.PictureBox()
        Me.InfoBox = New System.Windows.Forms.TextBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.MirrorGroup = New System.Windows.Forms.GroupBox()
        Me.LinkFlow = New System.Windows.Forms.FlowLayoutPanel()
        Me.AlbumLabel = New System.Windows.Forms.Label()
        Me.ArtistLabel = New System.Windows.Forms.Label()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.ProviderLink = New ClickableLink()
        CType(Me.CoverPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MirrorGroup.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'picImage
        '
        resources.ApplyResources(Me.CoverPicture, "picImage")
        Me.CoverPicture.Name = "picImage"
        Me.CoverPicture.TabStop = False
        '
        'edtNFO
        '
        resources.ApplyResources(Me.InfoBox, "edtNFO")
        Me.InfoBox.BackColor = System.Drawing.SystemColors.Window
        Me.InfoBox.Name = "edtNFO"
        Me.InfoBox.ReadOnly = True
        Me.InfoBox.TabStop = False
        '
        'btnClose
        '
        resources.ApplyResources(Me.CloseButton, "btnClose")
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Name = "btnClose"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'grpChooseMirror
        '
        resources.ApplyResources(Me.MirrorGroup, "grpChooseMirror")
        Me.MirrorGroup.Controls.Add(Me.LinkFlow)
        Me.MirrorGroup.Name = "grpChooseMirror"
        Me.MirrorGroup.TabStop = False
        '
        'flowLinks
        '
        resources.ApplyResources(Me.LinkFlow, "flowLinks")
        Me.LinkFlow.Name = "flowLinks"
        '
        'lblAlbum
        '
        resources.ApplyResources(Me.AlbumLabel, "lblAlbum")
        Me.AlbumLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.AlbumLabel.Name = "lblAlbum"
        '
        'lblArtist
        '
        resources.ApplyResources(Me.ArtistLabel, "lblArtist")
        Me.ArtistLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.ArtistLabel.Name = "lblArtist"
        '
        'Panel1
        '
        resources.ApplyResources(Me.FooterPanel, "Panel1")
        Me.FooterPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FooterPanel.Controls.Add(Me.ProviderLink)
        Me.FooterPanel.Controls.Add(Me.CloseButton)
        Me.FooterPanel.Name = "Panel1"
        '
        'lnkProvider
        '
        resources.ApplyResources(Me.ProviderLink, "lnkProvider")
        Me.ProviderLink.AutoEllipsis = False
        Me.ProviderLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ProviderLink.Name = "lnkProvider"
        Me.ProviderLink.TabStop = True
        '
        'frmFullAlbum
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CancelButton = Me.CloseButton
        Me.Controls.Add(Me.FooterPanel)
        Me.Controls.Add(Me.ArtistLabel)
        Me.Controls.Add(Me.AlbumLabel)
        Me.Controls.Add(Me.MirrorGroup)
        Me.Controls.Add(Me.InfoBox)
        Me.Controls.Add(Me.CoverPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFullAlbum"
        CType(Me.CoverPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MirrorGroup.ResumeLayout(False)
        Me.FooterPanel.ResumeLayout(False)
        Me.FooterPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CoverPicture As System.Windows.Forms.PictureBox
    Friend WithEvents InfoBox As System.Windows.Forms.TextBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents MirrorGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AlbumLabel As System.Windows.Forms.Label
    Friend WithEvents ArtistLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents LinkFlow As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ProviderLink As ClickableLink
End Class
