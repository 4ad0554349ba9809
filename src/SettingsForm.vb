' Loads the application's preferences into the dialog's controls when it opens, and writes them
' back to Bootstrap.Settings only when OK passes its checks, then persists them with SaveSettings.
' Several controls map by position. Language entries line up with LanguageCodes and
' TranslationAuthors, the quality and default-action indexes convert to stored values, and
' download manager index 0 means none. _PrevLanguageIndex records the language active at load
' time, which decides whether rating controls appear and whether OK restarts the application in a
' new language. The folder choice and the Downloads-tab flag write to Settings immediately rather
' than waiting for OK.
Partial Public Class SettingsForm
    ''' <summary>
    ''' Index into LanguageCodes of the culture active when the form loaded. It is compared with the
    ''' combo's selection both to gate the rating controls and to detect a language change on OK.
    ''' </summary>
    Private _PrevLanguageIndex As Integer = -1

    ''' <summary>
    ''' Each entry belongs to the language at the same index in LanguageCodes, so the two arrays
    ''' must stay aligned. Names within an entry are separated by "|", which becomes a line break in
    ''' the translators box, and any URL in an entry can be clicked to open it.
    ''' </summary>
    Private ReadOnly TranslationAuthors As String() = New String() {
                            "Marc Vidal|Jordi11", _
                            "Tomas Novak", _
                            "Henrik", _
                            "Nachtfalke|KaLo", _
                            "Sam Porter http://sam-porter.example/", _
                            "Lucia Ferrer|pablorx http://pablorx.example|Diego Navarro Ruiz http://social.example/dnr22|Mateo Gil http://social.example/Mateo.Gil", _
                            "Ane Etxeberria", _
                            "Claire Morel|Paul D.|Hugo Lefevre http://hugo-lefevre.example/", _
                            "xoanpr http://xoanpr.example", _
                            "NikosGr", _
                            "Budi Santoso http://social.example/profile?id=1001", _
                            "Sam Porter http://sam-porter.example/", _
                            "Janis B. http://microblog.example/JanisB", _
                            "Kovacs http://kovacs.example/", _
                            "Daan Visser|Sanne de Boer", _
                            "Lars Nilsen|Ola Berg", _
                            "Piotr Nowak http://piotr-nowak.example/", _
                            "Rafael Souza|Bruno Lima http://microblog.example/bruno_lima", _
                            "Tiago Costa http://social.example/profile?id=1002", _
                            "RomanUser http://romanuser.example/", _
                            "Ivanov77", _
                            "Erik Lund", _
                            "Mehmet Yilmaz http://mehmet-yilmaz.example/", _
                            "Georgi Petrov", _
                            "김민준 http://minjun.example/", _
                            "Dani5|Noa Levi http://microblog.example/noalevi", _
                            "Wei - skywei http://skywei.example/blog"}

    ''' <summary>
    ''' Order defines the positions in LanguagesComboBox. Each code also builds the "Rated-"
    ''' settings key and is the value stored in Settings.Language.
    ''' </summary>
    Public Shared ReadOnly LanguageCodes() As String = New String() {"ca", "cs", "da", "de", "en", "es", "eu", "fr", "gl", "el", "id", "it", "lv", "hu", "nl", "no", "pl", "pt-br", "pt-pt", "ro", "ru", "sv", "tr", "bg", "ko", "he", "zh-Hant"}

    Private Sub SettingsForm_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles Me.Load
        If Bootstrap.Settings.UseHDYouTubeVideosWhenAvailable Then
            HdRadioButton.Checked = True
        Else
            HqRadioButton.Checked = True
        End If

        If Bootstrap.Settings.AlwaysUseWindowsMediaPlayer = True Then
            Me.WindowsMediaPlayerRadioButton.Checked = True
        Else
            Me.DefaultMediaPlayerRadioButton.Checked = True
        End If

        ' PreferredQuality is stored 1-based and the combo is 0-based. A stored 3 selects index 2,
        ' and OK adds 1 back.
        Me.Mp3QualityComboBox.SelectedIndex = Bootstrap.Settings.PreferredQuality - 1
        Me.AutoCloseDownloadWindowCheckBox.Checked = Bootstrap.Settings.AutoCloseDownloadWindow
        Me.AutoCloseAutoDownloadCheckBox.Checked = Bootstrap.Settings.AutoCloseAutoDownload

        ' Unlike the other options, the automatic update check state comes from the update manager
        ' rather than from Settings.
        Me.SearchUpdatesCheckBox.Checked = Bootstrap.Context.UpdateManager.IsAutoCheckEnabled()

        Me.ShowColorsCheckBox.Checked = Bootstrap.Settings.ShowSongStatsColors
        Me.LogFileCheckBox.Checked = Bootstrap.Settings.EnableLogFile
        Me.HelpImproveCheckBox.Checked = Bootstrap.Settings.HelpImprove
        Me.SpellCheckCheckBox.Checked = Bootstrap.Settings.SpellCheck
        Me.AutomaticMp3ConversionCheckBox.Checked = Bootstrap.Settings.AutomaticMp3Conversion
        Me.NeverAskDownloadLocationCheckBox.Checked = Bootstrap.Settings.NeverAskDownloadLocation
        Me.AutoDownloadPathLabel.Text = Bootstrap.Settings.DownloadsFolder

        SearchEnginesListView.BeginUpdate()
        SearchEnginesListView.Clear()
        For Each engineType As Type In Bootstrap.EngineTypes
            ' Each engine type must carry an EngineAttribute, and the first one found is used. The
            ' attribute is kept in Tag so that OK can read its EngineId.
            Dim engine As EngineAttribute = CType(engineType.GetCustomAttributes(GetType(EngineAttribute), False)(0), EngineAttribute)
            Dim item As New ListViewItem(engine.DisplayName)
            item.Tag = engine
            item.Checked = Bootstrap.IsEngineEnabled(engine.EngineId)
            SearchEnginesListView.Items.Add(item)
        Next
        SearchEnginesListView.EndUpdate()

        ' Index 1 means download by default and any other index means not; OK compares the
        ' selection against 1 again.
        DefaultActionComboBox.SelectedIndex = If(Bootstrap.Settings.DefaultActionDownload, 1, 0)
        InstallFirefoxAddonLinkLabel.Visible = False


        ' Set language.
        _PrevLanguageIndex = Array.IndexOf(LanguageCodes, StringResources.Culture)
        LanguagesComboBox.Items.Clear()
        LanguagesComboBox.BeginUpdate()
        ' Each language is shown by its own native name, title-cased with that culture's TextInfo.
        For Each l As String In LanguageCodes
            Dim i As New Globalization.CultureInfo(l)
            LanguagesComboBox.Items.Add(i.TextInfo.ToTitleCase(i.NativeName))
        Next

        ' Selecting the index recorded above means that, until the user picks another entry, both
        ' SelectedIndexChanged and OK see no language change.
        LanguagesComboBox.SelectedIndex = _PrevLanguageIndex
        LanguagesComboBox.EndUpdate()


        ' Translation rating
        Me.LanguagesComboBox_SelectedIndexChanged(sender, e)

        HelpImproveDescriptionLabel.Text = StringResources.HelpImproveDescription
        ' Download Manager
        DownloadManagerComboBox.Items.Clear()
        DownloadManagerComboBox.Items.Add(StringResources.DownloadManagerNone)
        If Not String.IsNullOrEmpty(Bootstrap.Settings.DownloadManager) Then
            DownloadManagerComboBox.Items.Add(Bootstrap.Settings.DownloadManager)
        End If
        ' The list holds None plus the saved manager if there is one, so selecting the last item
        ' picks the saved manager, or None when nothing is saved. The full list is only built when
        ' the dropdown opens.
        DownloadManagerComboBox.SelectedIndex = DownloadManagerComboBox.Items.Count - 1
    End Sub

    Private Sub CancelDialogButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles CancelDialogButton.Click
        Me.Close()
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OkButton.Click
        ' Search engine settings
        Dim atLeastOneEnabled As Boolean = False
        For Each item As ListViewItem In SearchEnginesListView.Items
            If (item.Checked) Then
                atLeastOneEnabled = True
            End If
        Next

        ' With every engine unchecked, the dialog shows a message and stays open without saving
        ' anything.
        If (atLeastOneEnabled = False) Then
            MessageBox.Show(StringResources.SettingsEnableAtLeastOne, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        For Each item As ListViewItem In SearchEnginesListView.Items
            ' The setting is stored inverted, so an unchecked engine sets "Disable-" plus its id
            ' to True. These keys are already assigned before the update prompt below, which can
            ' still return early.
            Bootstrap.Settings("Disable-" & CType(item.Tag, EngineAttribute).EngineId) = Not item.Checked
        Next

        ' The prompt appears only when turning the check off. Choosing Cancel re-checks the box
        ' and returns before SaveSettings, leaving the dialog open.
        If (Bootstrap.Context.UpdateManager.IsAutoCheckEnabled() AndAlso SearchUpdatesCheckBox.Checked = False) Then
            If MessageBox.Show(StringResources.SettingsDisableUpdatesWarning, Bootstrap.Context.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.OK Then
                Me.SearchUpdatesCheckBox.Checked = True
                Return
            End If
        End If

        ' This must run before the stored value is overwritten below, because a stat is logged
        ' only when the player choice differs from the saved one.
        If (WindowsMediaPlayerRadioButton.Checked <> Bootstrap.Settings.AlwaysUseWindowsMediaPlayer) Then
            Bootstrap.LogStat("UseDefaultMediaPlayer2", New Object() {WindowsMediaPlayerRadioButton.Checked, ShellLauncher.GetMp3HandlerCommand()})
            Bootstrap.Settings.H_AlwaysUseWindowsMediaPlayer2 = True
        End If


        Bootstrap.Settings.AlwaysUseWindowsMediaPlayer = WindowsMediaPlayerRadioButton.Checked
        Bootstrap.Settings.AutoCloseDownloadWindow = AutoCloseDownloadWindowCheckBox.Checked
        Bootstrap.Settings.UseHDYouTubeVideosWhenAvailable = HdRadioButton.Checked
        Bootstrap.Settings.PreferredQuality = Mp3QualityComboBox.SelectedIndex + 1
        Bootstrap.Settings.ShowSongStatsColors = ShowColorsCheckBox.Checked
        Bootstrap.Settings.EnableLogFile = LogFileCheckBox.Checked
        Bootstrap.Settings.DefaultActionDownload = DefaultActionComboBox.SelectedIndex = 1

        Bootstrap.Context.UpdateManager.SetAutoCheckEnabled(SearchUpdatesCheckBox.Checked)
        Bootstrap.Settings.HelpImprove = HelpImproveCheckBox.Checked
        Bootstrap.Settings.SpellCheck = SpellCheckCheckBox.Checked
        Bootstrap.Settings.AutoCloseAutoDownload = AutoCloseAutoDownloadCheckBox.Checked
        Bootstrap.Settings.AutomaticMp3Conversion = AutomaticMp3ConversionCheckBox.Checked
        Bootstrap.Settings.NeverAskDownloadLocation = NeverAskDownloadLocationCheckBox.Checked

        ' Index 0 is the None entry, stored as Nothing; any other choice stores its displayed
        ' name.
        If DownloadManagerComboBox.SelectedIndex = 0 Then
            Bootstrap.Settings.DownloadManager = Nothing
        Else
            Bootstrap.Settings.DownloadManager = DownloadManagerComboBox.Text
        End If

        ' Failures while clearing the log are swallowed so the remaining steps still run. Stats
        ' are cleared only when the log and help-improve are both off.
        If Bootstrap.Settings.EnableLogFile = False Then
            Try
                Bootstrap.ClearLog()
            Catch ex As Exception
            End Try
            If Bootstrap.Settings.HelpImprove = False Then
                Bootstrap.ClearStats()
            End If
        End If

        ' Every setting except the language is persisted here, before a possible restart.
        Bootstrap.Settings.SaveSettings(True)

        ' Change if the current language is different than the one stored.
        If _PrevLanguageIndex <> LanguagesComboBox.SelectedIndex Then
            ' Save runs before Process.Start, after every other setting above, so the new instance
            ' starts in the new language with all of them. The main form closes once this dialog
            ' has returned (Mono ignores closing the owner of an open modal dialog).
            Bootstrap.Settings.Language = LanguageCodes(LanguagesComboBox.SelectedIndex)
            Bootstrap.Settings.SaveSettings(True)
            Process.Start(Application.ExecutablePath)

            My.Application.MainForm.BeginInvoke(New MethodInvoker(AddressOf My.Application.MainForm.Close))
        End If

        ' If the language changed, this dialog closes first and the queued Close of the main form
        ' runs afterwards.
        Me.Close()
    End Sub

    Private Sub EnableAllButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles EnableAllButton.Click
        For Each item As ListViewItem In SearchEnginesListView.Items
            item.Checked = True
        Next
    End Sub

    Private Sub DisableAllButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles DisableAllButton.Click
        For Each item As ListViewItem In SearchEnginesListView.Items
            item.Checked = False
        Next
    End Sub

    Private Sub TranslateLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles TranslateLinkLabel.LinkClicked, ImproveTranslationLinkLabel.LinkClicked
        ShellLauncher.OpenInBrowser("http://translate.example/?page=garbefen&action=translate")
    End Sub

    Private Sub LanguagesComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles _
                            LanguagesComboBox.SelectedIndexChanged

        ' Rating controls appear only while the selection is still the language active at load and
        ' that language has not been marked rated. AndAlso skips the settings lookup whenever
        ' another language is selected.
        Me.ShowRateControls = _PrevLanguageIndex = LanguagesComboBox.SelectedIndex AndAlso CInt(Bootstrap.Settings("Rated-" & LanguageCodes(LanguagesComboBox.SelectedIndex))) <> 1

        ' Inject authors
        Me.TranslatorsTextBox.Text = TranslationAuthors(LanguagesComboBox.SelectedIndex).Replace("|", vbCrLf)
    End Sub

    ''' <summary>
    ''' Shows or hides the rating combo and its label together.
    ''' </summary>
    Private WriteOnly Property ShowRateControls() As Boolean
        Set(ByVal value As Boolean)
            Me.RatingComboBox.Visible = value
            Me.RateLabel.Visible = value
        End Set
    End Property


    ''' <summary>
    ''' Submits the chosen rating through a progress dialog, and afterwards either marks the
    ''' language rated or lets the user retry.
    ''' </summary>
    Private Sub RatingComboBox_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As EventArgs) Handles RatingComboBox.SelectionChangeCommitted
        Dim RatingValue As Integer
        If RatingComboBox.SelectedIndex = -1 Then
            Return
        End If

        ' The combo is disabled while submitting so that a second rating cannot start, and it is
        ' re-enabled only on failure.
        RatingComboBox.Enabled = False
        RatingValue = RatingComboBox.SelectedIndex

        ' The lambda captures the 0-based selected index, and that index is the value sent as the
        ' rating.
        Dim operation As AsyncOperationBase = New AsyncOperationBase(Sub(w) Me.SendRating(w, RatingValue))

        ProgressDialog.ShowProgress(StringResources.SubmitTranslationRatingProgressTitle, operation, Me)

        ' The result is read as soon as ShowProgress returns, so the code relies on it returning
        ' only after the operation has finished.
        If operation.IsSucceeded() Then
            Me.ShowRateControls = False
            ' Storing 1 here makes later SelectedIndexChanged calls keep the controls hidden for
            ' this language. The selection equals the active language, because the controls are
            ' only shown in that case.
            Bootstrap.Settings("Rated-" & LanguageCodes(LanguagesComboBox.SelectedIndex)) = 1

            MessageBox.Show(Me, "Thank you for your feedback.", Bootstrap.Context.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            RatingComboBox.Enabled = True

            ' An error is reported only when the operation holds one; otherwise the combo is
            ' simply re-enabled.
            If operation.HasError() Then
                Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.SubmitTranslationRatingError, operation.GetError(), Me)
            End If
        End If
    End Sub

    Private Sub SendRating(ByVal w As AsyncOperationBase, ByVal RatingValue As Integer)
        Dim p As New Specialized.NameValueCollection()
        ' The rated language comes from StringResources.Culture, which matches the "Rated-" key
        ' written after success, since rating is only offered while the selection equals that
        ' culture.
        p.Add("RatedLanguage", StringResources.Culture)
        p.Add("Rating", RatingValue)

        Bootstrap.Context.SendEvent("TranslationRating", p)
    End Sub

    Private Sub TranslatorsTextBox_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles TranslatorsTextBox.LinkClicked
        ShellLauncher.OpenInBrowser(e.LinkText)
    End Sub

    Private Sub ChangeFolderButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ChangeFolderButton.Click
        ' The folder is ensured before its path seeds the dialog, and ensured again after a new
        ' path is assigned.
        Bootstrap.Settings.EnsureDownloadsFolder()

        Using browser As FolderBrowserDialog = New FolderBrowserDialog()
            browser.Description = StringResources.SettingsBrowseDownloadFolderPrompt
            browser.SelectedPath = Bootstrap.Settings.DownloadsFolder
            browser.ShowNewFolderButton = True

            If (browser.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                ' The new folder goes straight into Settings, so closing with Cancel does not undo
                ' it.
                Bootstrap.Settings.DownloadsFolder = browser.SelectedPath
                Bootstrap.Settings.EnsureDownloadsFolder()
            End If
        End Using

        ' The label is refreshed whether or not the folder dialog was accepted.
        Me.AutoDownloadPathLabel.Text = Bootstrap.Settings.DownloadsFolder
    End Sub

    Private Sub SettingsTabControl_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles SettingsTabControl.Selected
        If SettingsTabControl.SelectedTab Is Me.DownloadsTab Then
            ' Opening the Downloads tab once is enough to set this flag, even if the dialog is
            ' later cancelled.
            Bootstrap.Settings.UserKnowsHowToChangeDefaultFolder = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the installed download managers each time it opens, keeping the
    ''' previous choice selected by name when it still exists.
    ''' </summary>
    Private Sub DownloadManagerComboBox_DropDown(ByVal sender As System.Object, ByVal e As EventArgs) Handles DownloadManagerComboBox.DropDown
        Me.DownloadManagerComboBox.BeginUpdate()

        Dim currentSelection As String = DownloadManagerComboBox.Text

        DownloadManagerComboBox.Items.Clear()
        DownloadManagerComboBox.Items.Add(StringResources.DownloadManagerNone)
        ' None is selected first, so if the previous choice is no longer found, None remains
        ' selected.
        DownloadManagerComboBox.SelectedIndex = 0

        For Each dm As DownloadItem In DownloadItem.GetDownloadManagers()
            If (dm.Exists = False) Then
                ' Each returned DownloadItem is disposed after use, including ones skipped because
                ' they do not exist.
                dm.Dispose()
                Continue For
            End If

            Me.DownloadManagerComboBox.Items.Add(dm.Name)
            If (dm.Name = currentSelection) Then
                Me.DownloadManagerComboBox.SelectedIndex = Me.DownloadManagerComboBox.Items.Count - 1
            End If
            dm.Dispose()
        Next

        DownloadManagerComboBox.EndUpdate()
    End Sub
End Class
