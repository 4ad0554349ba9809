''' <summary>
''' Base class for one search hit shown in a list view: subclasses supply playback, preview, URL
''' resolution and their own columns, while this class scores the hit and renders the shared
''' columns. The owning provider is attached through SetSearchEngine and must be set before
''' ComputeRelevance, Reliability or PopulateListItem run, since each reads SearchEngine.
''' ComputeRelevance turns query-word overlap, result kind, duration, bitrate, speed and
''' per-provider offsets into a Relevance score starting from 100. PopulateListItem shows that score
''' through RelevanceText next to the speed, reliability and provider columns.
''' </summary>
Public MustInherit Class SearchResult
    ''' <summary>
    ''' Returns "label: value" plus CRLF, or an empty string when value is null or empty, so callers
    ''' can concatenate optional fields without leaving blank lines.
    ''' </summary>
    Public Shared Function FormatField(ByVal label As String, ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return String.Empty
        Return label + ": " + value + ChrW(13) + ChrW(10)
    End Function

    Public Shared Function FormatLine(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Return text + ChrW(13) + ChrW(10)
    End Function

    Private _name As String
    Private _searchEngine As SearchProvider
    Private _relevance As Double
    ''' <summary>
    ''' ComputeRelevance sets this to True when no query word is missing from the name.
    ''' PopulateListItem colours the row dark red when it is False and stats colours are on.
    ''' </summary>
    Public MatchesAllQueryWords As Boolean

    Public MustOverride ReadOnly Property CanPreview As Boolean
    Public MustOverride ReadOnly Property CanPlay As Boolean
    Public MustOverride ReadOnly Property CanCopyURL As Boolean

    Public MustOverride Sub Preview(ByVal owner As IWin32Window)
    Public MustOverride Sub Play(ByVal owner As IWin32Window)
    Public MustOverride Sub Enqueue(ByVal changes As ItemChanges)
    Public MustOverride Function ResolveUrl(ByVal owner As IWin32Window) As String
    Public MustOverride Function GetToolTip() As String

    Public MustOverride ReadOnly Property RawURL As String

    Protected MustOverride Sub ConfigureListItem(ByVal item As ListViewItem)

    Protected Sub New()
    End Sub

    Public Overridable Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public ReadOnly Property SearchEngine As SearchProvider
        Get
            Return _searchEngine
        End Get
    End Property

    ''' <summary>
    ''' Shared setter that writes the private provider field; nothing else in this class assigns it.
    ''' </summary>
    Public Shared Sub SetSearchEngine(ByVal result As SearchResult, ByVal engine As SearchProvider)
        result._searchEngine = engine
    End Sub

    Public Property Relevance As Double
        Get
            Return _relevance
        End Get
        Protected Set(ByVal value As Double)
            _relevance = value
        End Set
    End Property

    ''' <summary>
    ''' Relevance restarts at 100 on each call, so repeated calls don't accumulate. Word terms are
    ''' scaled by query length: with 4 query words, 1 missing and 2 extra name words, the score is
    ''' 100 - 80*1/4 - 4*2/4 = 78.
    ''' </summary>
    Public Sub ComputeRelevance(ByVal useReliability As Boolean)
        Dim extraWords As Integer
        Dim missingWords As Integer

        Relevance = 100
        Dim wordCount = SearchEngine.QueryWords.Length
        ' An empty query would divide by zero below; using 1 keeps the terms finite, and no words
        ' can be missing in that case.
        If wordCount = 0 Then wordCount = 1
        Dim nameWords = TextTokenizer.SplitWords(Name)
        missingWords = Enumerable.Count(_searchEngine.QueryWords, Function(word) Not nameWords.Contains(word))
        MatchesAllQueryWords = (missingWords = 0)
        Relevance -= 80 * missingWords / wordCount
        extraWords = Enumerable.Count(nameWords, Function(word) Not _searchEngine.QueryWords.Contains(word))
        Relevance -= 4 * extraWords / wordCount
        ' Previewable results take a flat 17-point cut before the keyword penalties.
        If TypeOf Me Is PreviewableResult Then
            ' The keyword checks are substring matches on the lower-cased name and they stack:
            ' "live remix" loses 7 + 15.
            Relevance -= 17
            Dim str = Name.ToLower()
            If (str.Contains("remix") Or str.Contains("rmx")) Then
                Relevance -= 15
            End If
            If (str.Contains("edit") Or str.Contains("version")) Then
                Relevance -= 6
            End If
            If (str.Contains("live")) Then
                Relevance -= 7
            End If
            If (str.Contains("cover")) Then
                Relevance -= 10
            End If
        End If
        ' source is Me, so source.Relevance and Relevance below change the same score.
        If TypeOf Me Is UrlSource Then
            Dim source = CType(Me, UrlSource)
            If source.IsRemixOrCover() Then Relevance -= 15
            ' A zero duration is treated as unknown and skips these penalties. Otherwise under 50
            ' s costs 40, 50 to 89 s costs 15, and over 10 minutes costs 15.
            If (Not source.Duration().Ticks = 0) Then
                If (source.Duration().TotalSeconds < 50) Then
                    source.Relevance -= 40
                Else
                    If (source.Duration().TotalSeconds < 90) Then
                        source.Relevance -= 15
                    Else
                        If (source.Duration().TotalMinutes > 10) Then source.Relevance -= 15
                    End If
                End If
            End If
            ' Reliability r adds (r - 40) / 60 * 20: 82% adds 14 and 40% adds nothing. A provider
            ' with no listed value (0) gets the full 20.
            If (useReliability) Then
                If (Reliability > 0) Then
                    Relevance += ((Reliability - 40) / 60) * 20
                Else
                    Relevance += (60 / 60) * 20
                End If
            End If
            ' Speed adds up to 5 points and is capped at 120 KB/s. 60 KB/s adds 2.5, which is also
            ' what a speed of 0 or less gets.
            If DownloadSpeed > 0 Then Relevance += Math.Min(1, DownloadSpeed / 120) * 5.0 Else Relevance += 60 / 120 * 5
            Dim bitrate As Integer = source.Bitrate()
            Dim num As Double
            If (bitrate = 0) Then
                ' Without a bitrate, Soso results estimate one from file size per second scaled by
                ' 96/128. A FileSize of 240000 over 120 s gives 1500, which adds (1500 - 128) /
                ' 256 * 1.1, about 5.9.
                If (TypeOf SearchEngine Is SosoSearch) AndAlso source.Duration().Ticks <> 0 Then
                    num = source.FileSize() / source.Duration().TotalSeconds / 128 * 96
                    Relevance += (num - 128) / 256 * 1.1
                Else
                    ' num starts at 0, so only DilanDau and GoEar get an adjustment here, equal to
                    ' twice their constant.
                    If (TypeOf SearchEngine Is DilanDauSearch) Then
                        num = -0.564694115
                    End If
                    If (TypeOf SearchEngine Is GoEarSearch) Then
                        num = -0.524565194
                    End If
                    If num <> 0 Then
                        source.Relevance += num * 2
                    End If
                End If
            Else
                ' Low known bitrates are penalised: below 94 costs 40, and 94 to 125 costs 20.
                If (bitrate < 94) Then
                    source.Relevance -= 40
                Else
                    If (bitrate < 126) Then
                        source.Relevance -= 20
                    End If
                End If
                If Not Bootstrap.Settings() Is Nothing Then
                    Dim preferredQuality = Bootstrap.Settings().PreferredQuality
                    ' Bitrates fall into classes: below 160, 160 to 239, and 240 up. The table
                    ' below gives a bonus for each class under each preference; for example, 192
                    ' with preference 3 is class 2 and adds 2. A preference outside 1 to 3 adds
                    ' nothing.
                    Dim qualityClass = If(bitrate < 160, 1, If(bitrate < 240, 2, 3))
                    Select Case preferredQuality
                        Case 1
                            If (qualityClass = 1) Then
                                source.Relevance += 2
                            End If
                            If (qualityClass = 2) Then
                                source.Relevance += 1
                            End If
                            If (qualityClass = 3) Then
                                source.Relevance += 0
                            End If
                        Case 2
                            If (qualityClass = 1) Then
                                source.Relevance += 1.5
                            End If
                            If (qualityClass = 2) Then
                                source.Relevance += 2
                            End If
                            If (qualityClass = 3) Then
                                source.Relevance += 1.5
                            End If
                        Case 3
                            If (qualityClass = 1) Then
                                source.Relevance += 1
                            End If
                            If (qualityClass = 2) Then
                                source.Relevance += 2
                            End If
                            If (qualityClass = 3) Then
                                source.Relevance += 2.5
                            End If
                    End Select
                End If
            End If
        End If
        ' These flat per-provider offsets apply to every result kind, after the URL-source
        ' adjustments.
        If (TypeOf SearchEngine Is BeeMp3Search) Then
            Relevance -= 10
        End If
        If (TypeOf SearchEngine Is FourSharedEngine) Then
            Relevance -= 17
        End If
        If (TypeOf SearchEngine Is TopinWebSearch) Then
            Relevance -= 20
        End If
        If (TypeOf SearchEngine Is ProstoPleerSearch) Then
            Relevance -= 5
        End If
        If (TypeOf SearchEngine Is SocBaySearch) Then
            Relevance -= 5
        End If
        If (TypeOf SearchEngine Is TinySongSearch) Then
            ' This line expects TinySong results to be GroovesharkSearchTrack instances. The score
            ' is divided by 1500 and offset by 10, so a score of 15000 nets zero.
            Dim score = DirectCast(Me, GroovesharkSearchTrack).SongResult.Score
            Relevance += score * 0.0006666666666666666 - 10
        End If
    End Sub

    ' in KB/s
    Public Overridable ReadOnly Property DownloadSpeed As Integer
        Get
            ' PopulateListItem shows 0 as a blank and -1 as "very slow". ComputeRelevance scores
            ' any value not above 0 as if it were 60 KB/s.
            Return 0
        End Get
    End Property

    ' in %
    Public ReadOnly Property Reliability As Integer
        Get
            ' Fixed percentage per provider type. Any other provider gets 0, which
            ' ComputeRelevance and PopulateListItem treat as unknown.
            Dim item = SearchEngine
            If (TypeOf item Is FourSharedEngine) Then
                Return 82
            End If
            If (TypeOf item Is TopinWebSearch) Then
                Return 67
            End If
            If (TypeOf item Is BeeMp3Search) Then
                Return 87
            End If
            If (TypeOf item Is DilanDauSearch) Then
                Return 90
            End If
            If (TypeOf item Is GoEarSearch) Then
                Return 84
            End If
            If (TypeOf item Is TinySongSearch) Then
                Return 91
            End If
            If (TypeOf item Is ProstoPleerSearch) Then
                Return 91
            End If
            If (TypeOf item Is SocBaySearch) Then
                Return 76
            End If
            If (TypeOf item Is SosoSearch) Then
                Return 90
            End If
            If (TypeOf item Is TagooSearch) Then
                Return 65
            End If
            If (TypeOf item Is WrzutaSearch) Then
                Return 76
            End If
            If (TypeOf item Is YouTubeSearch) Then
                Return 50
            End If
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property RelevanceText As String
        Get
            ' Scores above 110 read High and below 90 read Low; 90 and 110 themselves stay Medium.
            Dim str = "Medium"
            If (Relevance > 110) Then
                str = "High"
            End If
            If (Relevance < 90) Then
                str = "Low"
            End If
            Return str
        End Get
    End Property

    ''' <summary>
    ''' The subclass's own columns are filled first, then relevance label, speed, reliability and
    ''' provider name, in that order. Bootstrap.Settings() must return settings here, since it is
    ''' read without a null check.
    ''' </summary>
    Public Sub PopulateListItem(ByVal item As ListViewItem)
        item.UseItemStyleForSubItems = False
        item.ToolTipText = GetToolTip()
        item.Tag = Me
        If (Bootstrap.Settings().ShowSongStatsColors AndAlso Not MatchesAllQueryWords) Then item.ForeColor = Color.DarkRed
        ConfigureListItem(item)
        Dim speed As Integer
        Dim reliabilityPercent As Integer

        item.SubItems.Add(RelevanceText)
        speed = DownloadSpeed
        reliabilityPercent = Reliability
        Dim speedColor = SystemColors.ControlText
        Dim reliabilityColor = SystemColors.ControlText
        If (Bootstrap.Settings().ShowSongStatsColors) Then
            If speed = -1 Then
                speedColor = Color.Red
            End If
            If speed > 0 Then
                ' Faster downloads get a darker red, capped at 100 KB/s: 50 KB/s gives red 97, and
                ' 100 KB/s gives 2.
                speedColor = Color.FromArgb(CInt(192 - (Math.Min(speed, 100) * 1.9)), 0, 0)

            End If
            If reliabilityPercent > 0 Then
                ' Higher reliability gives a darker red: 82% gives 3.6 * (60 - 42), about 65. 40%
                ' or less gives 216, and 100% gives black.
                reliabilityColor = Color.FromArgb(CInt(3.6 * (60 - Math.Max(reliabilityPercent - 40, 0))), 0, 0)
            End If
        End If
        item.SubItems.Add(New ListViewItem.ListViewSubItem() With {.Text = If(speed = -1, "very slow", If(speed = 0, String.Empty, speed.ToString() + " KB/sec")), .ForeColor = speedColor})
        item.SubItems.Add(New ListViewItem.ListViewSubItem() With {.Text = If(reliabilityPercent = 0, String.Empty, reliabilityPercent.ToString() + "%"), .ForeColor = reliabilityColor})
        item.SubItems.Add(SearchEngine.DisplayName)
    End Sub

End Class
