<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrorDialog))
        Me.KindPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.CommentRadio = New System.Windows.Forms.RadioButton()
        Me.SuggestionRadio = New System.Windows.Forms.RadioButton()
        Me.BugReportRadio = New System.Windows.Forms.RadioButton()
        Me.QuestionRadio = New System.Windows.Forms.RadioButton()
        Me.UninstallRadio = New System.Windows.Forms.RadioButton()
        Me.BodyPanel = New System.Windows.Forms.Panel()
        Me.HelpLabel = New System.Windows.Forms.Label()
        Me.ReasonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.EmailLabel = New System.Windows.Forms.Label()
        Me.EmailBox = New System.Windows.Forms.TextBox()
        Me.FeedbackTextLabel = New System.Windows.Forms.Label()
        Me.FeedbackTextBox = New System.Windows.Forms.TextBox()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.SendButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.KindPanel.SuspendLayout()
        Me.BodyPanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'KindPanel
        '
        resources.ApplyResources(Me.KindPanel, "KindPanel")
        Me.KindPanel.Controls.Add(Me.CommentRadio)
        Me.KindPanel.Controls.Add(Me.SuggestionRadio)
        Me.KindPanel.Controls.Add(Me.BugReportRadio)
        Me.KindPanel.Controls.Add(Me.QuestionRadio)
        Me.KindPanel.Controls.Add(Me.UninstallRadio)
        Me.KindPanel.Name = "KindPanel"
        '
        'CommentRadio
        '
        resources.ApplyResources(Me.CommentRadio, "CommentRadio")
        Me.CommentRadio.Image = ApplicationServicesImages.FeedbackCommentImage
        Me.CommentRadio.Name = "CommentRadio"
        Me.CommentRadio.UseVisualStyleBackColor = True
        '
        'SuggestionRadio
        '
        resources.ApplyResources(Me.SuggestionRadio, "SuggestionRadio")
        Me.SuggestionRadio.Image = ApplicationServicesImages.FeedbackSuggestionImage
        Me.SuggestionRadio.Name = "SuggestionRadio"
        Me.SuggestionRadio.UseVisualStyleBackColor = True
        '
        'BugReportRadio
        '
        resources.ApplyResources(Me.BugReportRadio, "BugReportRadio")
        Me.BugReportRadio.Image = ApplicationServicesImages.FeedbackBugReportImage
        Me.BugReportRadio.Name = "BugReportRadio"
        Me.BugReportRadio.UseVisualStyleBackColor = True
        '
        'QuestionRadio
        '
        resources.ApplyResources(Me.QuestionRadio, "QuestionRadio")
        Me.QuestionRadio.Image = ApplicationServicesImages.FeedbackQuestionImage
        Me.QuestionRadio.Name = "QuestionRadio"
        Me.QuestionRadio.UseVisualStyleBackColor = True
        '
        'UninstallRadio
        '
        resources.ApplyResources(Me.UninstallRadio, "UninstallRadio")
        Me.UninstallRadio.Image = ApplicationServicesImages.FeedbackUninstallImage
        Me.UninstallRadio.Name = "UninstallRadio"
        Me.UninstallRadio.UseVisualStyleBackColor = True
        '
        'BodyPanel
        '
        resources.ApplyResources(Me.BodyPanel, "BodyPanel")
        Me.BodyPanel.Controls.Add(Me.FeedbackTextBox)
        Me.BodyPanel.Controls.Add(Me.FeedbackTextLabel)
        Me.BodyPanel.Controls.Add(Me.EmailBox)
        Me.BodyPanel.Controls.Add(Me.EmailLabel)
        Me.BodyPanel.Controls.Add(Me.ReasonPanel)
        Me.BodyPanel.Controls.Add(Me.HelpLabel)
        Me.BodyPanel.Name = "BodyPanel"
        '
        'HelpLabel
        '
        resources.ApplyResources(Me.HelpLabel, "HelpLabel")
        Me.HelpLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.HelpLabel.Name = "HelpLabel"
        '
        'ReasonPanel
        '
        resources.ApplyResources(Me.ReasonPanel, "ReasonPanel")
        Me.ReasonPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReasonPanel.Name = "ReasonPanel"
        '
        'EmailLabel
        '
        resources.ApplyResources(Me.EmailLabel, "EmailLabel")
        Me.EmailLabel.Name = "EmailLabel"
        '
        'EmailBox
        '
        resources.ApplyResources(Me.EmailBox, "EmailBox")
        Me.EmailBox.Name = "EmailBox"
        '
        'FeedbackTextLabel
        '
        resources.ApplyResources(Me.FeedbackTextLabel, "FeedbackTextLabel")
        Me.FeedbackTextLabel.Name = "FeedbackTextLabel"
        '
        'FeedbackTextBox
        '
        resources.ApplyResources(Me.FeedbackTextBox, "FeedbackTextBox")
        Me.FeedbackTextBox.Name = "FeedbackTextBox"
        '
        'FooterPanel
        '
        resources.ApplyResources(Me.FooterPanel, "FooterPanel")
        Me.FooterPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FooterPanel.Controls.Add(Me.SendButton)
        Me.FooterPanel.Controls.Add(Me.CloseButton)
        Me.FooterPanel.Name = "FooterPanel"
        '
        'SendButton
        '
        resources.ApplyResources(Me.SendButton, "SendButton")
        Me.SendButton.Name = "SendButton"
        Me.SendButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        resources.ApplyResources(Me.CloseButton, "CloseButton")
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ErrorDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.CloseButton
        Me.Controls.Add(Me.BodyPanel)
        Me.Controls.Add(Me.KindPanel)
        Me.Controls.Add(Me.FooterPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ErrorDialog"
        Me.ShowIcon = False
        Me.KindPanel.ResumeLayout(False)
        Me.KindPanel.PerformLayout()
        Me.BodyPanel.ResumeLayout(False)
        Me.BodyPanel.PerformLayout()
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents KindPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents CommentRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SuggestionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents BugReportRadio As System.Windows.Forms.RadioButton
    Friend WithEvents QuestionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents UninstallRadio As System.Windows.Forms.RadioButton
    Friend WithEvents BodyPanel As System.Windows.Forms.Panel
    Friend WithEvents HelpLabel As System.Windows.Forms.Label
    Friend WithEvents ReasonPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents EmailLabel As System.Windows.Forms.Label
    Friend WithEvents EmailBox As System.Windows.Forms.TextBox
    Friend WithEvents FeedbackTextLabel As System.Windows.Forms.Label
    Friend WithEvents FeedbackTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents SendButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
End Class
