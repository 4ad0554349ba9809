<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm))
        Me.SearchUpdatesCheckBox = New System.Windows.Forms.CheckBox
        Me.HdRadioButton = New System.Windows.Forms.RadioButton
        Me.HqRadioButton = New System.Windows.Forms.RadioButton
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelDialogButton = New System.Windows.Forms.Button
        Me.SettingsTabControl = New System.Windows.Forms.TabControl
        Me.SearchEnginesTab = New System.Windows.Forms.TabPage
        Me.DisableAllButton = New System.Windows.Forms.Button
        Me.EnableAllButton = New System.Windows.Forms.Button
        Me.SearchEnginesLabel = New System.Windows.Forms.Label
        Me.SearchEnginesListView = New System.Windows.Forms.ListView
        Me.SearchTab = New System.Windows.Forms.TabPage
        Me.Mp3QualityComboBox = New System.Windows.Forms.ComboBox
        Me.DefaultActionComboBox = New System.Windows.Forms.ComboBox
        Me.Mp3QualityLabel = New System.Windows.Forms.Label
        Me.DefaultActionLabel = New System.Windows.Forms.Label
        Me.SpellCheckCheckBox = New System.Windows.Forms.CheckBox
        Me.ShowColorsCheckBox = New System.Windows.Forms.CheckBox
        Me.InstallFirefoxAddonLinkLabel = New ClickableLink
        Me.DownloadsTab = New System.Windows.Forms.TabPage
        Me.NeverAskDownloadLocationCheckBox = New System.Windows.Forms.CheckBox
        Me.DownloadManagerComboBox = New System.Windows.Forms.ComboBox
        Me.DownloadManagerLabel = New System.Windows.Forms.Label
        Me.AutomaticMp3ConversionCheckBox = New System.Windows.Forms.CheckBox
        Me.AutoCloseAutoDownloadCheckBox = New System.Windows.Forms.CheckBox
        Me.AutoDownloadPathLabel = New System.Windows.Forms.Label
        Me.DownloadLocationAutoModeLabel = New System.Windows.Forms.Label
        Me.ChangeFolderButton = New System.Windows.Forms.Button
        Me.YoutubeQualityLabel = New System.Windows.Forms.Label
        Me.AutoCloseDownloadWindowCheckBox = New System.Windows.Forms.CheckBox
        Me.OptionsTab = New System.Windows.Forms.TabPage
        Me.LogFileCheckBox = New System.Windows.Forms.CheckBox
        Me.AudioPlayerWarningLabel = New System.Windows.Forms.Label
        Me.WindowsMediaPlayerRadioButton = New System.Windows.Forms.RadioButton
        Me.DefaultMediaPlayerRadioButton = New System.Windows.Forms.RadioButton
        Me.LanguageTab = New System.Windows.Forms.TabPage
        Me.LanguagePanel = New System.Windows.Forms.FlowLayoutPanel
        Me.LanguageLabel = New System.Windows.Forms.Label
        Me.LanguagesComboBox = New System.Windows.Forms.ComboBox
        Me.RatingGroupBox = New System.Windows.Forms.GroupBox
        Me.TranslatorsTextBox = New System.Windows.Forms.RichTextBox
        Me.ImproveTranslationLinkLabel = New ClickableLink
        Me.RatingComboBox = New ArrowKeyComboBox
        Me.TranslateLinkLabel = New ClickableLink
        Me.RateLabel = New System.Windows.Forms.Label
        Me.HelpImproveTab = New System.Windows.Forms.TabPage
        Me.HelpImproveDescriptionLabel = New System.Windows.Forms.Label
        Me.HelpImproveCheckBox = New System.Windows.Forms.CheckBox
        Me.SettingsTabControl.SuspendLayout()
        Me.SearchEnginesTab.SuspendLayout()
        Me.SearchTab.SuspendLayout()
        Me.DownloadsTab.SuspendLayout()
        Me.OptionsTab.SuspendLayout()
        Me.LanguageTab.SuspendLayout()
        Me.LanguagePanel.SuspendLayout()
        Me.RatingGroupBox.SuspendLayout()
        Me.HelpImproveTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'SearchUpdatesCheckBox
        '
        resources.ApplyResources(Me.SearchUpdatesCheckBox, "chkSearchUpdates")
        Me.SearchUpdatesCheckBox.Name = "chkSearchUpdates"
        Me.SearchUpdatesCheckBox.UseVisualStyleBackColor = True
        '
        'HdRadioButton
        '
        resources.ApplyResources(Me.HdRadioButton, "radHD")
        Me.HdRadioButton.Checked = True
        Me.HdRadioButton.Name = "radHD"
        Me.HdRadioButton.TabStop = True
        Me.HdRadioButton.UseVisualStyleBackColor = True
        '
        'HqRadioButton
        '
        resources.ApplyResources(Me.HqRadioButton, "radHQ")
        Me.HqRadioButton.Name = "radHQ"
        Me.HqRadioButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        resources.ApplyResources(Me.OkButton, "btnOK")
        Me.OkButton.Name = "btnOK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelDialogButton
        '
        resources.ApplyResources(Me.CancelDialogButton, "btnCancel")
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.Name = "btnCancel"
        Me.CancelDialogButton.UseVisualStyleBackColor = True
        '
        'SettingsTabControl
        '
        resources.ApplyResources(Me.SettingsTabControl, "SettingsTabs")
        Me.SettingsTabControl.Controls.Add(Me.SearchEnginesTab)
        Me.SettingsTabControl.Controls.Add(Me.SearchTab)
        Me.SettingsTabControl.Controls.Add(Me.DownloadsTab)
        Me.SettingsTabControl.Controls.Add(Me.OptionsTab)
        Me.SettingsTabControl.Controls.Add(Me.LanguageTab)
        Me.SettingsTabControl.Controls.Add(Me.HelpImproveTab)
        Me.SettingsTabControl.Name = "SettingsTabs"
        Me.SettingsTabControl.SelectedIndex = 0
        '
        'SearchEnginesTab
        '
        resources.ApplyResources(Me.SearchEnginesTab, "tabSearchEngines")
        Me.SearchEnginesTab.Controls.Add(Me.DisableAllButton)
        Me.SearchEnginesTab.Controls.Add(Me.EnableAllButton)
        Me.SearchEnginesTab.Controls.Add(Me.SearchEnginesLabel)
        Me.SearchEnginesTab.Controls.Add(Me.SearchEnginesListView)
        Me.SearchEnginesTab.Name = "tabSearchEngines"
        Me.SearchEnginesTab.UseVisualStyleBackColor = True
        '
        'DisableAllButton
        '
        resources.ApplyResources(Me.DisableAllButton, "btnDisableAll")
        Me.DisableAllButton.Name = "btnDisableAll"
        Me.DisableAllButton.UseVisualStyleBackColor = True
        '
        'EnableAllButton
        '
        resources.ApplyResources(Me.EnableAllButton, "btnEnableAll")
        Me.EnableAllButton.Name = "btnEnableAll"
        Me.EnableAllButton.UseVisualStyleBackColor = True
        '
        'SearchEnginesLabel
        '
        resources.ApplyResources(Me.SearchEnginesLabel, "lblSearchEngines")
        Me.SearchEnginesLabel.Name = "lblSearchEngines"
        '
        'SearchEnginesListView
        '
        resources.ApplyResources(Me.SearchEnginesListView, "ListView1")
        Me.SearchEnginesListView.CheckBoxes = True
        Me.SearchEnginesListView.Name = "ListView1"
        Me.SearchEnginesListView.UseCompatibleStateImageBehavior = False
        Me.SearchEnginesListView.View = System.Windows.Forms.View.List
        '
        'SearchTab
        '
        resources.ApplyResources(Me.SearchTab, "tabSearch")
        Me.SearchTab.Controls.Add(Me.Mp3QualityComboBox)
        Me.SearchTab.Controls.Add(Me.DefaultActionComboBox)
        Me.SearchTab.Controls.Add(Me.Mp3QualityLabel)
        Me.SearchTab.Controls.Add(Me.DefaultActionLabel)
        Me.SearchTab.Controls.Add(Me.SpellCheckCheckBox)
        Me.SearchTab.Controls.Add(Me.ShowColorsCheckBox)
        Me.SearchTab.Controls.Add(Me.InstallFirefoxAddonLinkLabel)
        Me.SearchTab.Name = "tabSearch"
        Me.SearchTab.UseVisualStyleBackColor = True
        '
        'Mp3QualityComboBox
        '
        resources.ApplyResources(Me.Mp3QualityComboBox, "cmbMp3Quality")
        Me.Mp3QualityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Mp3QualityComboBox.FormattingEnabled = True
        Me.Mp3QualityComboBox.Items.AddRange(New System.Object() {resources.GetString("cmbMp3Quality.Items"), resources.GetString("cmbMp3Quality.Items1"), resources.GetString("cmbMp3Quality.Items2")})
        Me.Mp3QualityComboBox.Name = "cmbMp3Quality"
        '
        'DefaultActionComboBox
        '
        resources.ApplyResources(Me.DefaultActionComboBox, "cmbDefaultAction")
        Me.DefaultActionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefaultActionComboBox.FormattingEnabled = True
        Me.DefaultActionComboBox.Items.AddRange(New System.Object() {resources.GetString("cmbDefaultAction.Items"), resources.GetString("cmbDefaultAction.Items1")})
        Me.DefaultActionComboBox.Name = "cmbDefaultAction"
        '
        'Mp3QualityLabel
        '
        resources.ApplyResources(Me.Mp3QualityLabel, "lblMp3Quality")
        Me.Mp3QualityLabel.Name = "lblMp3Quality"
        '
        'DefaultActionLabel
        '
        resources.ApplyResources(Me.DefaultActionLabel, "lblDefaultAction")
        Me.DefaultActionLabel.Name = "lblDefaultAction"
        '
        'SpellCheckCheckBox
        '
        resources.ApplyResources(Me.SpellCheckCheckBox, "chkGoogleSpellCheck")
        Me.SpellCheckCheckBox.Name = "chkGoogleSpellCheck"
        Me.SpellCheckCheckBox.UseVisualStyleBackColor = True
        '
        'ShowColorsCheckBox
        '
        resources.ApplyResources(Me.ShowColorsCheckBox, "chkShowColors")
        Me.ShowColorsCheckBox.Name = "chkShowColors"
        Me.ShowColorsCheckBox.UseVisualStyleBackColor = True
        '
        'InstallFirefoxAddonLinkLabel
        '
        resources.ApplyResources(Me.InstallFirefoxAddonLinkLabel, "lnkInstallFirefoxAddon")
        Me.InstallFirefoxAddonLinkLabel.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.InstallFirefoxAddonLinkLabel.UnderlineOnHover = False
        Me.InstallFirefoxAddonLinkLabel.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.InstallFirefoxAddonLinkLabel.Name = "lnkInstallFirefoxAddon"
        Me.InstallFirefoxAddonLinkLabel.TabStop = True
        '
        'DownloadsTab
        '
        resources.ApplyResources(Me.DownloadsTab, "tabDownloads")
        Me.DownloadsTab.Controls.Add(Me.NeverAskDownloadLocationCheckBox)
        Me.DownloadsTab.Controls.Add(Me.DownloadManagerComboBox)
        Me.DownloadsTab.Controls.Add(Me.DownloadManagerLabel)
        Me.DownloadsTab.Controls.Add(Me.AutomaticMp3ConversionCheckBox)
        Me.DownloadsTab.Controls.Add(Me.AutoCloseAutoDownloadCheckBox)
        Me.DownloadsTab.Controls.Add(Me.AutoDownloadPathLabel)
        Me.DownloadsTab.Controls.Add(Me.DownloadLocationAutoModeLabel)
        Me.DownloadsTab.Controls.Add(Me.ChangeFolderButton)
        Me.DownloadsTab.Controls.Add(Me.YoutubeQualityLabel)
        Me.DownloadsTab.Controls.Add(Me.HqRadioButton)
        Me.DownloadsTab.Controls.Add(Me.AutoCloseDownloadWindowCheckBox)
        Me.DownloadsTab.Controls.Add(Me.HdRadioButton)
        Me.DownloadsTab.Name = "tabDownloads"
        Me.DownloadsTab.UseVisualStyleBackColor = True
        '
        'NeverAskDownloadLocationCheckBox
        '
        resources.ApplyResources(Me.NeverAskDownloadLocationCheckBox, "chkNeverAskDownloadLocation")
        Me.NeverAskDownloadLocationCheckBox.Name = "chkNeverAskDownloadLocation"
        Me.NeverAskDownloadLocationCheckBox.UseVisualStyleBackColor = True
        '
        'DownloadManagerComboBox
        '
        resources.ApplyResources(Me.DownloadManagerComboBox, "lstDownloadManager")
        Me.DownloadManagerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DownloadManagerComboBox.FormattingEnabled = True
        Me.DownloadManagerComboBox.Name = "lstDownloadManager"
        '
        'DownloadManagerLabel
        '
        resources.ApplyResources(Me.DownloadManagerLabel, "lblDownloadManager")
        Me.DownloadManagerLabel.Name = "lblDownloadManager"
        '
        'AutomaticMp3ConversionCheckBox
        '
        resources.ApplyResources(Me.AutomaticMp3ConversionCheckBox, "chkAutomaticMp3Conversion")
        Me.AutomaticMp3ConversionCheckBox.Name = "chkAutomaticMp3Conversion"
        Me.AutomaticMp3ConversionCheckBox.UseVisualStyleBackColor = True
        '
        'AutoCloseAutoDownloadCheckBox
        '
        resources.ApplyResources(Me.AutoCloseAutoDownloadCheckBox, "chkAutoCloseAutoDownload")
        Me.AutoCloseAutoDownloadCheckBox.Name = "chkAutoCloseAutoDownload"
        Me.AutoCloseAutoDownloadCheckBox.UseVisualStyleBackColor = True
        '
        'AutoDownloadPathLabel
        '
        resources.ApplyResources(Me.AutoDownloadPathLabel, "edtAutoDownloadPath")
        Me.AutoDownloadPathLabel.AutoEllipsis = True
        Me.AutoDownloadPathLabel.Name = "edtAutoDownloadPath"
        '
        'DownloadLocationAutoModeLabel
        '
        resources.ApplyResources(Me.DownloadLocationAutoModeLabel, "lblDownloadLocationAutoMode")
        Me.DownloadLocationAutoModeLabel.Name = "lblDownloadLocationAutoMode"
        '
        'ChangeFolderButton
        '
        resources.ApplyResources(Me.ChangeFolderButton, "btnDownloadLocationChangeFolder")
        Me.ChangeFolderButton.Name = "btnDownloadLocationChangeFolder"
        Me.ChangeFolderButton.UseVisualStyleBackColor = True
        '
        'YoutubeQualityLabel
        '
        resources.ApplyResources(Me.YoutubeQualityLabel, "lblYoutubeQuality")
        Me.YoutubeQualityLabel.Name = "lblYoutubeQuality"
        '
        'AutoCloseDownloadWindowCheckBox
        '
        resources.ApplyResources(Me.AutoCloseDownloadWindowCheckBox, "chkAutoCloseDownloadWindow")
        Me.AutoCloseDownloadWindowCheckBox.Name = "chkAutoCloseDownloadWindow"
        Me.AutoCloseDownloadWindowCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsTab
        '
        resources.ApplyResources(Me.OptionsTab, "tabOptions")
        Me.OptionsTab.Controls.Add(Me.LogFileCheckBox)
        Me.OptionsTab.Controls.Add(Me.AudioPlayerWarningLabel)
        Me.OptionsTab.Controls.Add(Me.WindowsMediaPlayerRadioButton)
        Me.OptionsTab.Controls.Add(Me.DefaultMediaPlayerRadioButton)
        Me.OptionsTab.Controls.Add(Me.SearchUpdatesCheckBox)
        Me.OptionsTab.Name = "tabOptions"
        Me.OptionsTab.UseVisualStyleBackColor = True
        '
        'LogFileCheckBox
        '
        resources.ApplyResources(Me.LogFileCheckBox, "chkLogFile")
        Me.LogFileCheckBox.Name = "chkLogFile"
        Me.LogFileCheckBox.UseVisualStyleBackColor = True
        '
        'AudioPlayerWarningLabel
        '
        resources.ApplyResources(Me.AudioPlayerWarningLabel, "lblAudioPlayersStreamingWarning")
        Me.AudioPlayerWarningLabel.Name = "lblAudioPlayersStreamingWarning"
        '
        'WindowsMediaPlayerRadioButton
        '
        resources.ApplyResources(Me.WindowsMediaPlayerRadioButton, "radAlwaysUseWindowsMediaPlayer")
        Me.WindowsMediaPlayerRadioButton.Name = "radAlwaysUseWindowsMediaPlayer"
        Me.WindowsMediaPlayerRadioButton.TabStop = True
        Me.WindowsMediaPlayerRadioButton.UseVisualStyleBackColor = True
        '
        'DefaultMediaPlayerRadioButton
        '
        resources.ApplyResources(Me.DefaultMediaPlayerRadioButton, "radUseDefaultMediaPlayer")
        Me.DefaultMediaPlayerRadioButton.Name = "radUseDefaultMediaPlayer"
        Me.DefaultMediaPlayerRadioButton.TabStop = True
        Me.DefaultMediaPlayerRadioButton.UseVisualStyleBackColor = True
        '
        'LanguageTab
        '
        resources.ApplyResources(Me.LanguageTab, "tabLanguage")
        Me.LanguageTab.Controls.Add(Me.LanguagePanel)
        Me.LanguageTab.Controls.Add(Me.RatingGroupBox)
        Me.LanguageTab.Name = "tabLanguage"
        Me.LanguageTab.UseVisualStyleBackColor = True
        '
        'LanguagePanel
        '
        resources.ApplyResources(Me.LanguagePanel, "FlowLayoutPanel1")
        Me.LanguagePanel.Controls.Add(Me.LanguageLabel)
        Me.LanguagePanel.Controls.Add(Me.LanguagesComboBox)
        Me.LanguagePanel.Name = "FlowLayoutPanel1"
        '
        'LanguageLabel
        '
        resources.ApplyResources(Me.LanguageLabel, "lblLanguage")
        Me.LanguageLabel.Name = "lblLanguage"
        '
        'LanguagesComboBox
        '
        resources.ApplyResources(Me.LanguagesComboBox, "lstLanguages")
        Me.LanguagesComboBox.DisplayMember = "EnglishName"
        Me.LanguagesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguagesComboBox.FormattingEnabled = True
        Me.LanguagesComboBox.Name = "lstLanguages"
        Me.LanguagesComboBox.ValueMember = "EnglishName"
        '
        'RatingGroupBox
        '
        resources.ApplyResources(Me.RatingGroupBox, "GroupBox3")
        Me.RatingGroupBox.Controls.Add(Me.TranslatorsTextBox)
        Me.RatingGroupBox.Controls.Add(Me.ImproveTranslationLinkLabel)
        Me.RatingGroupBox.Controls.Add(Me.RatingComboBox)
        Me.RatingGroupBox.Controls.Add(Me.TranslateLinkLabel)
        Me.RatingGroupBox.Controls.Add(Me.RateLabel)
        Me.RatingGroupBox.Name = "GroupBox3"
        Me.RatingGroupBox.TabStop = False
        '
        'TranslatorsTextBox
        '
        resources.ApplyResources(Me.TranslatorsTextBox, "RichTextBox1")
        Me.TranslatorsTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.TranslatorsTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TranslatorsTextBox.Name = "RichTextBox1"
        Me.TranslatorsTextBox.ReadOnly = True
        '
        'ImproveTranslationLinkLabel
        '
        resources.ApplyResources(Me.ImproveTranslationLinkLabel, "linkImproveTranslation")
        Me.ImproveTranslationLinkLabel.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ImproveTranslationLinkLabel.UnderlineOnHover = False
        Me.ImproveTranslationLinkLabel.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ImproveTranslationLinkLabel.Name = "linkImproveTranslation"
        Me.ImproveTranslationLinkLabel.TabStop = True
        '
        'RatingComboBox
        '
        resources.ApplyResources(Me.RatingComboBox, "lstRate")
        Me.RatingComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RatingComboBox.FormattingEnabled = True
        Me.RatingComboBox.Items.AddRange(New System.Object() {resources.GetString("lstRate.Items"), resources.GetString("lstRate.Items1"), resources.GetString("lstRate.Items2"), resources.GetString("lstRate.Items3"), resources.GetString("lstRate.Items4")})
        Me.RatingComboBox.Name = "lstRate"
        '
        'TranslateLinkLabel
        '
        resources.ApplyResources(Me.TranslateLinkLabel, "linkTranslate")
        Me.TranslateLinkLabel.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TranslateLinkLabel.UnderlineOnHover = False
        Me.TranslateLinkLabel.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.TranslateLinkLabel.Name = "linkTranslate"
        Me.TranslateLinkLabel.TabStop = True
        '
        'RateLabel
        '
        resources.ApplyResources(Me.RateLabel, "lblRate")
        Me.RateLabel.Name = "lblRate"
        '
        'HelpImproveTab
        '
        resources.ApplyResources(Me.HelpImproveTab, "tabHelpImprove")
        Me.HelpImproveTab.Controls.Add(Me.HelpImproveDescriptionLabel)
        Me.HelpImproveTab.Controls.Add(Me.HelpImproveCheckBox)
        Me.HelpImproveTab.Name = "tabHelpImprove"
        Me.HelpImproveTab.UseVisualStyleBackColor = True
        '
        'HelpImproveDescriptionLabel
        '
        resources.ApplyResources(Me.HelpImproveDescriptionLabel, "lblHelpImproveDescription")
        Me.HelpImproveDescriptionLabel.Name = "lblHelpImproveDescription"
        '
        'HelpImproveCheckBox
        '
        resources.ApplyResources(Me.HelpImproveCheckBox, "chkHelpImprove")
        Me.HelpImproveCheckBox.Name = "chkHelpImprove"
        Me.HelpImproveCheckBox.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelDialogButton
        Me.Controls.Add(Me.SettingsTabControl)
        Me.Controls.Add(Me.CancelDialogButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SettingsTabControl.ResumeLayout(False)
        Me.SearchEnginesTab.ResumeLayout(False)
        Me.SearchEnginesTab.PerformLayout()
        Me.SearchTab.ResumeLayout(False)
        Me.SearchTab.PerformLayout()
        Me.DownloadsTab.ResumeLayout(False)
        Me.DownloadsTab.PerformLayout()
        Me.OptionsTab.ResumeLayout(False)
        Me.OptionsTab.PerformLayout()
        Me.LanguageTab.ResumeLayout(False)
        Me.LanguageTab.PerformLayout()
        Me.LanguagePanel.ResumeLayout(False)
        Me.LanguagePanel.PerformLayout()
        Me.RatingGroupBox.ResumeLayout(False)
        Me.RatingGroupBox.PerformLayout()
        Me.HelpImproveTab.ResumeLayout(False)
        Me.HelpImproveTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SearchUpdatesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HdRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents HqRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelDialogButton As System.Windows.Forms.Button
    Friend WithEvents SettingsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents SearchEnginesTab As System.Windows.Forms.TabPage
    Friend WithEvents OptionsTab As System.Windows.Forms.TabPage
    Friend WithEvents DownloadsTab As System.Windows.Forms.TabPage
    Friend WithEvents SearchEnginesListView As System.Windows.Forms.ListView
    Friend WithEvents SearchEnginesLabel As System.Windows.Forms.Label
    Friend WithEvents YoutubeQualityLabel As System.Windows.Forms.Label
    Friend WithEvents DisableAllButton As System.Windows.Forms.Button
    Friend WithEvents EnableAllButton As System.Windows.Forms.Button
    Friend WithEvents AudioPlayerWarningLabel As System.Windows.Forms.Label
    Friend WithEvents WindowsMediaPlayerRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultMediaPlayerRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents LanguageTab As System.Windows.Forms.TabPage
    Friend WithEvents RateLabel As System.Windows.Forms.Label
    Friend WithEvents LanguageLabel As System.Windows.Forms.Label
    Friend WithEvents LanguagesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RatingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RatingComboBox As ArrowKeyComboBox
    Friend WithEvents TranslatorsTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents LogFileCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HelpImproveTab As System.Windows.Forms.TabPage
    Friend WithEvents HelpImproveDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HelpImproveCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ChangeFolderButton As System.Windows.Forms.Button
    Friend WithEvents AutoCloseDownloadWindowCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SearchTab As System.Windows.Forms.TabPage
    Friend WithEvents DefaultActionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Mp3QualityLabel As System.Windows.Forms.Label
    Friend WithEvents DefaultActionLabel As System.Windows.Forms.Label
    Friend WithEvents SpellCheckCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ShowColorsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Mp3QualityComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DownloadLocationAutoModeLabel As System.Windows.Forms.Label
    Friend WithEvents LanguagePanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents AutoDownloadPathLabel As System.Windows.Forms.Label
    Friend WithEvents AutoCloseAutoDownloadCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TranslateLinkLabel As ClickableLink
    Friend WithEvents ImproveTranslationLinkLabel As ClickableLink
    Friend WithEvents InstallFirefoxAddonLinkLabel As ClickableLink
    Friend WithEvents AutomaticMp3ConversionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DownloadManagerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DownloadManagerLabel As System.Windows.Forms.Label
    Friend WithEvents NeverAskDownloadLocationCheckBox As System.Windows.Forms.CheckBox
End Class
