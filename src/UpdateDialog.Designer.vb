<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateDialog))
        Me.ShortTextLabel = New System.Windows.Forms.Label()
        Me.LongTextBox = New System.Windows.Forms.TextBox()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.InstallButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShortTextLabel
        '
        resources.ApplyResources(Me.ShortTextLabel, "ShortTextLabel")
        Me.ShortTextLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.ShortTextLabel.Name = "ShortTextLabel"
        '
        'LongTextBox
        '
        resources.ApplyResources(Me.LongTextBox, "LongTextBox")
        Me.LongTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.LongTextBox.Name = "LongTextBox"
        Me.LongTextBox.ReadOnly = True
        Me.LongTextBox.TabStop = False
        '
        'FooterPanel
        '
        resources.ApplyResources(Me.FooterPanel, "FooterPanel")
        Me.FooterPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FooterPanel.Controls.Add(Me.InstallButton)
        Me.FooterPanel.Controls.Add(Me.CloseButton)
        Me.FooterPanel.Name = "FooterPanel"
        '
        'InstallButton
        '
        resources.ApplyResources(Me.InstallButton, "InstallButton")
        Me.InstallButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.InstallButton.Name = "InstallButton"
        Me.InstallButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        resources.ApplyResources(Me.CloseButton, "CloseButton")
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'UpdateDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AcceptButton = Me.InstallButton
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.CloseButton
        Me.Controls.Add(Me.FooterPanel)
        Me.Controls.Add(Me.LongTextBox)
        Me.Controls.Add(Me.ShortTextLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateDialog"
        Me.ShowIcon = False
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ShortTextLabel As System.Windows.Forms.Label
    Friend WithEvents LongTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents InstallButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
End Class
