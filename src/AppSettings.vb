' Holds the application's stored preferences as public fields on a RegistrySettings subclass,
' loads them when constructed and switches the UI culture when a stored language differs from the
' current one. A ProtocolResponse can override a few fields, which are then saved. The
' semicolon-separated InstantFix list is split lazily into a cached array, which two lookups scan:
' one matches addresses and one matches whole entries. DownloadsFolder falls back to a folder
' under the user's Music directory, and EnsureDownloadsFolder creates it, retrying with that
' default when a custom folder cannot be created.
Imports System.IO

Public Class AppSettings
    Inherits RegistrySettings

    Public Sub New()
        MyBase.New("Garbefen", True, False)
        ' LoadSettings runs before the culture check so the check sees the stored Language rather
        ' than the Nothing field default; the culture changes only when a language is set and
        ' differs.
        Me.LoadSettings()
        If Language IsNot Nothing AndAlso StringResources.Culture <> Language Then
            My.Application.ChangeUICulture(Language)
        End If
    End Sub

#Region "Old settings"

    Public H_AlwaysUseWindowsMediaPlayer2 As Boolean = False

    Public H_DisabledEngines As Boolean = False

    Public UseHDYouTubeVideosWhenAvailable As Boolean = False

    Public AutoCloseDownloadWindow As Boolean = False

    Public AlwaysUseWindowsMediaPlayer As Boolean = False

    Public HelpImprove As Boolean = False

    Public PreferredQuality As Integer = 2

    Public MainForm_SearchByLyricsPanel_SplitterDistance As Integer = 150
    Public MainForm_Position As String = Nothing

    Public ShowSongStatsColors As Boolean = True
    Public ShowMusicVideoFromYoutubeTip As Boolean = True
    Public DefaultActionDownload As Boolean = False

    Public NeverAskDownloadLocation As Boolean = False

#End Region

    Public Language As String = Nothing
    Public FirstSearchAnimation As Boolean = True
    Public EnableLogFile As Boolean = True
    Public MinStatsSize As Integer = 16000
    Public NonLatinCharactersTipDispayCount As Integer = 0
    Public HelpImproveMessageDisplayed As Boolean = False
    Public BeeMp3LastSessionId As String
    Public SpellCheck As Boolean = True
    Public TwitterLink As String
    Public DonateLink As String
    Public BeeMp3MathCaptcha As Boolean = True
    Public UserKnowsHowToChangeDefaultFolder As Boolean = False
    Public AutomaticDownloadsFolder As String
    Public AutoCloseAutoDownload As Boolean = True
    Public HideBuyMusicMenu As Boolean = False
    Public SetProxyCredentials As Boolean = False
    Public AlwaysUseStreamingProxy As Boolean = False
    Public JumplistErrorDisplayCount As Integer = 0
    Public AutomaticMp3Conversion As Boolean = True
    Public IsStreamingProxyTested As Boolean = False

    ''' <summary>
    ''' Each key is applied only when present, so absent keys keep their current values; the result
    ''' is then persisted through Bootstrap.Settings rather than through Me.
    ''' </summary>
    Public Overloads Sub LoadSettings(Data As ProtocolResponse)
        If Data.HasKey("MinStatsSize") Then
            MinStatsSize = CType(Data.GetValue("MinStatsSize"), Integer)
        End If
        If Data.HasKey("InstantFix") Then
            InstantFix = Data.GetValue("InstantFix")
            ' Clearing the cached array makes InstantFixEnabledHosts re-split the new list on next
            ' use; any other code that replaces InstantFix must clear it the same way or the
            ' lookups keep using the old entries.
            _instantFix = Nothing
        End If
        If Data.HasKey("TwitterLink") Then
            TwitterLink = Data.GetValue("TwitterLink")
        End If
        If Data.HasKey("DonateLink") Then
            DonateLink = Data.GetValue("DonateLink")
        End If
        If Data.HasKey("BeeMp3MathCaptcha") Then
            BeeMp3MathCaptcha = CType(Data.GetValue("BeeMp3MathCaptcha"), Boolean)
        End If
        Bootstrap.Settings.SaveSettings(False)
    End Sub

    Public DownloadManager As String

    ''' <summary>
    ''' Cache of InstantFix split on ';', where Nothing means not yet split.
    ''' </summary>
    Private _instantFix As String()
    Public InstantFix As String = "4shared-2;4shared-3;4shared-4;4shared-5;4shared-6;4shared-7;4shared-9;4shared-10;Audiodump.com-1;Audiodump.com-2;Audiodump.com-3;DilanDau.com-2;DilanDau.com-3;DilanDau.com-4;GoEar.com;GoEar.com-2;GoEar.com-4;GoEar.com-5;Grooveshark.com-1;Grooveshark.com-2;Grooveshark.com-3;Grooveshark.com-4;Grooveshark.com-5;Iask.com;JustHearIt.com;Kohit.net;Mp3000;mp3000.net;Mp3Realm.org-2;Mpeg-Search.com-2;ProstoPleer.com-1;Skreemr.com-2;Skreemr.com-4;socbay.com:88;socbay.com;SocBay.com;SocBay-2;SocBay-3;SocBay-4;Tagoo.ru-1;Soso.com;Soso.com-2;Wrzuta.pl;Wrzuta.pl-2;Wrzuta.pl-3;YouTubeSearch-1;YouTubeSearch-2;ZhongSou.com;Full-Albums;Full-Albums-1;Full-Albums-2;Full-Albums-3;Full-Albums-4;Full-Albums-5;Full-Albums-6;YouTube-2;YouTube-3;YouTube-4;YouTube-5;Bing-1;Bing-2;203.0.113.61;dnsalias.com;no-ip.info;music.soso.com;qq.com;qzone.soso.com;paodo.com;soso.com;hotlinkfiles.com;musicpage-one.example;lifeinart.ru;geocities.com;520music.com;esnips.com;gerbil.com.br;musicpage-two.example;imusicz.net;itemvn.com;krmtv.com;merlin.pl;m0.li.ru;tuelf.com;liollo.com;selective-service.net;musicwebtown.com;rayfile.com;paodo.com;pmatunes.com;popvolution.com;szukammp3.pl;trama.com.br;musicpage-three.example;vkontakte.ru;zvukoff.ru;youtubetomp3.com"

    ''' <summary>
    ''' Splits once and reuses the array; for example "a;b;" gives three entries, the last one
    ''' empty, which MatchesInstantFix skips.
    ''' </summary>
    Private ReadOnly Property InstantFixEnabledHosts As String()
        Get
            If _instantFix Is Nothing Then
                _instantFix = InstantFix.Split(";"c)
            End If
            Return _instantFix
        End Get
    End Property

    ''' <summary>
    ''' Returns True at the first entry that SearchProvider.UriMatches accepts for the address; a
    ''' null or empty address, or no match at all, gives False.
    ''' </summary>
    Public Function MatchesInstantFix(Address As String) As Boolean
        If String.IsNullOrEmpty(Address) Then Return False
        For Each entry In InstantFixEnabledHosts
            If Not String.IsNullOrEmpty(entry) AndAlso SearchProvider.UriMatches(entry, Address) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Unlike MatchesInstantFix, needs an entry equal to the whole Engine string, so an entry "X-2"
    ''' does not match "X".
    ''' </summary>
    Public Function ContainsInstantFix(Engine As String) As Boolean
        For Each entry In InstantFixEnabledHosts
            If entry = Engine Then Return True
        Next
        Return False
    End Function

    Public Property DownloadsFolder As String
        Get
            ' Nothing selects the default, for example "C:\Users\x\Music\Garbefen". Assigning Nothing
            ' restores it.
            Return If(AutomaticDownloadsFolder, Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic), "Garbefen"))
        End Get
        Set(value As String)
            AutomaticDownloadsFolder = value
        End Set
    End Property

    ''' <summary>
    ''' When creating a custom folder throws an IOException, the custom choice is cleared and the
    ''' method recurses once with the default; the filter is false for the default, so a failure
    ''' there reaches the caller, and other exception types are never caught.
    ''' </summary>
    Public Sub EnsureDownloadsFolder()
        If Not Directory.Exists(DownloadsFolder) Then
            Try
                Directory.CreateDirectory(DownloadsFolder)
            Catch ex As IOException When AutomaticDownloadsFolder <> Nothing
                DownloadsFolder = Nothing
                EnsureDownloadsFolder()
            End Try
        End If
    End Sub


End Class
