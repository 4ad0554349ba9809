Option Strict On
Option Explicit On

'''<summary>
'''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
Friend Class StringResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
    '''</summary>
    Friend Shared ReadOnly Property GetResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("dranotia.Garbefen.Strings", GetType(StringResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property Culture() As String
        Get
            Return GetResourceManager.GetString("_Culture", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AccessibleSearchBoxName() As String
        Get
            Return GetResourceManager.GetString("AccessibleSearchBoxName", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlbumArchivePassword() As String
        Get
            Return GetResourceManager.GetString("AlbumArchivePassword", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlbumArchivePasswordCopy() As String
        Get
            Return GetResourceManager.GetString("AlbumArchivePasswordCopy", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlbumDownloadPartLink() As String
        Get
            Return GetResourceManager.GetString("AlbumDownloadPartLink", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlbumsSearchError() As String
        Get
            Return GetResourceManager.GetString("AlbumsSearchError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AllErrors() As String
        Get
            Return GetResourceManager.GetString("AllErrors", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtistSearchBuffering() As String
        Get
            Return GetResourceManager.GetString("ArtistSearch_Buffering", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtistSearchConnecting() As String
        Get
            Return GetResourceManager.GetString("ArtistSearch_Connecting", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtistSearchNoOtherTracks() As String
        Get
            Return GetResourceManager.GetString("ArtistSearch_NoOtherTracks", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtistSearchPaused() As String
        Get
            Return GetResourceManager.GetString("ArtistSearch_Paused", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtistSearchSearchingMusic() As String
        Get
            Return GetResourceManager.GetString("ArtistSearch_SearchingMusic", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtistSearchSimilarArtists() As String
        Get
            Return GetResourceManager.GetString("ArtistSearch_SimilarArtists", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadClose() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_btnClose", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadDelete() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_btnDelete", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadRestore() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_btnRestore", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadDownloading() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_Downloading", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadFileNameDownloading() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_FileNameDownloading", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadNoRelevantResults() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_NoRelevantResults", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadNotAvailable() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_NotAvailable", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AutoDownloadSearchingMusic() As String
        Get
            Return GetResourceManager.GetString("AutoDownload_SearchingMusic", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ContextDownload() As String
        Get
            Return GetResourceManager.GetString("ContextDownload", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ContextPlay() As String
        Get
            Return GetResourceManager.GetString("ContextPlay", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property DownloadDownloadingFFmpeg() As String
        Get
            Return GetResourceManager.GetString("DownloadDownloadingFFmpeg", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property DownloadDownloadingFrom() As String
        Get
            Return GetResourceManager.GetString("DownloadDownloadingFrom", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property DownloadError() As String
        Get
            Return GetResourceManager.GetString("DownloadError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property DownloadExtractingAudio() As String
        Get
            Return GetResourceManager.GetString("DownloadExtractingAudio", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property DownloadFinished() As String
        Get
            Return GetResourceManager.GetString("DownloadFinished", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property DownloadManagerNone() As String
        Get
            Return GetResourceManager.GetString("DownloadManager_None", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FirstRunSearchBoxTooltip() As String
        Get
            Return GetResourceManager.GetString("FirstRunSearchBoxTooltip", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FullAlbumNoDownloadLinks() As String
        Get
            Return GetResourceManager.GetString("FullAlbumNoDownloadLinks", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetAlbumDataError() As String
        Get
            Return GetResourceManager.GetString("GetAlbumDataError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetSongFullUrlError() As String
        Get
            Return GetResourceManager.GetString("GetSongFullURLError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property HelpImproveDescription() As String
        Get
            Return GetResourceManager.GetString("HelpImproveDescription", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property HelpImproveQuestion() As String
        Get
            Return GetResourceManager.GetString("HelpImproveQuestion", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property JumpListAutomaticMode() As String
        Get
            Return GetResourceManager.GetString("JumpList_AutomaticMode", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property JumpListDownloadFromYoutube() As String
        Get
            Return GetResourceManager.GetString("JumpList_DownloadFromYoutube", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property JumpListRecent() As String
        Get
            Return GetResourceManager.GetString("JumpList_Recent", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property MathCaptcha() As String
        Get
            Return GetResourceManager.GetString("MathCaptcha", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property NonLatinCharactersWarning() As String
        Get
            Return GetResourceManager.GetString("NonLatinCharactersWarning", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property NoResults() As String
        Get
            Return GetResourceManager.GetString("NoResults", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PleaseWaitLabel() As String
        Get
            Return GetResourceManager.GetString("PleaseWaitLabel", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewError() As String
        Get
            Return GetResourceManager.GetString("PreviewError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewNotAvailable() As String
        Get
            Return GetResourceManager.GetString("PreviewNotAvailable", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewStatusBuffering() As String
        Get
            Return GetResourceManager.GetString("PreviewStatusBuffering", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewStatusLoading() As String
        Get
            Return GetResourceManager.GetString("PreviewStatusLoading", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewStatusPlaying() As String
        Get
            Return GetResourceManager.GetString("PreviewStatusPlaying", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewWmpLoadingError() As String
        Get
            Return GetResourceManager.GetString("PreviewWMPLoadingError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PreviewWmpOffline() As String
        Get
            Return GetResourceManager.GetString("PreviewWMPOffline", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property RetrievingFullUrl() As String
        Get
            Return GetResourceManager.GetString("RetrievingFullURL", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SaveAsAudio() As String
        Get
            Return GetResourceManager.GetString("SaveAsAudio", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SaveAsFlashVideo() As String
        Get
            Return GetResourceManager.GetString("SaveAsFlashVideo", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SaveAsMpeg() As String
        Get
            Return GetResourceManager.GetString("SaveAsMpeg", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SaveAsMpegHd() As String
        Get
            Return GetResourceManager.GetString("SaveAsMpegHD", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SaveFileOverwriteNotAvailable() As String
        Get
            Return GetResourceManager.GetString("SaveFile_OverwriteNotAvailable", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SaveFileOverwritePrompt() As String
        Get
            Return GetResourceManager.GetString("SaveFile_OverwritePrompt", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchAnotherVersion() As String
        Get
            Return GetResourceManager.GetString("SearchAnotherVersion", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchBoxDefaultText() As String
        Get
            Return GetResourceManager.GetString("SearchBox_DefaultText", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchByLyricsError() As String
        Get
            Return GetResourceManager.GetString("SearchByLyricsError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchByLyricsMinimumWords() As String
        Get
            Return GetResourceManager.GetString("SearchByLyricsMinimumWords", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchByLyricsNoResults() As String
        Get
            Return GetResourceManager.GetString("SearchByLyricsNoResults", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchDropdownAlbums() As String
        Get
            Return GetResourceManager.GetString("SearchDropdown_Albums", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchDropdownArtist() As String
        Get
            Return GetResourceManager.GetString("SearchDropdown_Artist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchDropdownAutomatic() As String
        Get
            Return GetResourceManager.GetString("SearchDropdown_Automatic", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SearchDropdownSingleTracks() As String
        Get
            Return GetResourceManager.GetString("SearchDropdown_SingleTracks", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SettingsBrowseDownloadFolderPrompt() As String
        Get
            Return GetResourceManager.GetString("Settings_BrowseDownloadFolderPrompt", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SettingsDisableUpdatesWarning() As String
        Get
            Return GetResourceManager.GetString("SettingsDisableUpdatesWarning", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SettingsEnableAtLeastOne() As String
        Get
            Return GetResourceManager.GetString("SettingsEnableAtLeastOne", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SpellCheckDidYouMean() As String
        Get
            Return GetResourceManager.GetString("SpellCheck_DidYouMean", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property StatusSearchSummary() As String
        Get
            Return GetResourceManager.GetString("StatusSearchSummary", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property StreamingProxyPortAlreadyUsed() As String
        Get
            Return GetResourceManager.GetString("StreamingProxy_PortAlreadyUsed", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SubmitTranslationRatingError() As String
        Get
            Return GetResourceManager.GetString("SubmitTranslationRatingError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SubmitTranslationRatingProgressTitle() As String
        Get
            Return GetResourceManager.GetString("SubmitTranslationRatingProgressTitle", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallDifficultUse() As String
        Get
            Return GetResourceManager.GetString("Uninstall_DifficultUse", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallLacksFeatures() As String
        Get
            Return GetResourceManager.GetString("Uninstall_LacksFeatures", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallNoNeed() As String
        Get
            Return GetResourceManager.GetString("Uninstall_NoNeed", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallReinstall() As String
        Get
            Return GetResourceManager.GetString("Uninstall_Reinstall", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallSlowDownloads() As String
        Get
            Return GetResourceManager.GetString("Uninstall_SlowDownloads", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallSlowStartup() As String
        Get
            Return GetResourceManager.GetString("Uninstall_SlowStartup", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallSongsNotFound() As String
        Get
            Return GetResourceManager.GetString("Uninstall_SongsNotFound", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallUnreliableDownloads() As String
        Get
            Return GetResourceManager.GetString("Uninstall_UnreliableDownloads", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UnsupportedSearchEngineCheckUpdate() As String
        Get
            Return GetResourceManager.GetString("UnsupportedSearchEngineCheckUpdate", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property YouTubeMusicTip() As String
        Get
            Return GetResourceManager.GetString("YouTubeMusicTip", resourceCulture)
        End Get
    End Property
End Class
