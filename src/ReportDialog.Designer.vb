<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportDialog))
        Me.ErrorPicture = New System.Windows.Forms.PictureBox()
        Me.ErrorTextLabel = New System.Windows.Forms.Label()
        Me.CommentLabel = New System.Windows.Forms.Label()
        Me.CommentBox = New System.Windows.Forms.TextBox()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.SendButton = New System.Windows.Forms.Button()
        Me.ContinueButton = New System.Windows.Forms.Button()
        CType(Me.ErrorPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorPicture
        '
        resources.ApplyResources(Me.ErrorPicture, "ErrorPicture")
        Me.ErrorPicture.Image = ApplicationServicesImages.ErrorImage
        Me.ErrorPicture.Name = "ErrorPicture"
        Me.ErrorPicture.TabStop = False
        '
        'ErrorTextLabel
        '
        resources.ApplyResources(Me.ErrorTextLabel, "ErrorTextLabel")
        Me.ErrorTextLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.ErrorTextLabel.Name = "ErrorTextLabel"
        '
        'CommentLabel
        '
        resources.ApplyResources(Me.CommentLabel, "CommentLabel")
        Me.CommentLabel.Name = "CommentLabel"
        '
        'CommentBox
        '
        resources.ApplyResources(Me.CommentBox, "CommentBox")
        Me.CommentBox.Name = "CommentBox"
        '
        'FooterPanel
        '
        resources.ApplyResources(Me.FooterPanel, "FooterPanel")
        Me.FooterPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FooterPanel.Controls.Add(Me.SendButton)
        Me.FooterPanel.Controls.Add(Me.ContinueButton)
        Me.FooterPanel.Name = "FooterPanel"
        '
        'SendButton
        '
        resources.ApplyResources(Me.SendButton, "SendButton")
        Me.SendButton.Name = "SendButton"
        Me.SendButton.UseVisualStyleBackColor = True
        '
        'ContinueButton
        '
        resources.ApplyResources(Me.ContinueButton, "ContinueButton")
        Me.ContinueButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ContinueButton.Name = "ContinueButton"
        Me.ContinueButton.UseVisualStyleBackColor = True
        '
        'ReportDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.ContinueButton
        Me.Controls.Add(Me.FooterPanel)
        Me.Controls.Add(Me.CommentBox)
        Me.Controls.Add(Me.CommentLabel)
        Me.Controls.Add(Me.ErrorTextLabel)
        Me.Controls.Add(Me.ErrorPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportDialog"
        Me.ShowIcon = False
        CType(Me.ErrorPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ErrorPicture As System.Windows.Forms.PictureBox
    Friend WithEvents ErrorTextLabel As System.Windows.Forms.Label
    Friend WithEvents CommentLabel As System.Windows.Forms.Label
    Friend WithEvents CommentBox As System.Windows.Forms.TextBox
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents SendButton As System.Windows.Forms.Button
    Friend WithEvents ContinueButton As System.Windows.Forms.Button
End Class
