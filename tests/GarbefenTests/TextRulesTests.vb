''' <summary>The rules the searches rest on: words, relevance, strict matching, blocked hosts, the service's replies.</summary>
Public Class TextRulesTests
    ''' <summary>
    ''' A provider is built for one engine, DilanDauSearch unless another is given, and one made-up
    ''' result is added to it. The result has the given name, duration in seconds and bitrate, so
    ''' scoring and strict filtering apply to it alone.
    ''' </summary>
    Private Shared Function Scored(name As String, query As String, Optional duration As Integer = 200, Optional bitrate As Integer = 128, Optional strict As Boolean = False, Optional engine As Type = Nothing) As SearchProvider
        StartProgram()
        Dim provider = SearchProvider.Create(If(engine, GetType(DilanDauSearch)), query, TextTokenizer.RemoveDiacritics(query), TextTokenizer.SplitWords(query), strict)
        provider.Add(New UrlSource("http://media.example.net/a.mp3") With {.Name = name, .Duration = TimeSpan.FromSeconds(duration), .Bitrate = bitrate}, True)
        Return provider
    End Function

    <Fact>
    Public Sub WordsFoldCaseAndAccents()
        ' Diacritics are removed first and the text is then split, so case is folded, é becomes e,
        ' and the hyphen and punctuation are dropped.
        Assert.Equal({"beyonce", "halo"}, TextTokenizer.SplitWords(TextTokenizer.RemoveDiacritics("Beyoncé - HALO!")))
    End Sub

    <Fact>
    Public Sub RelevancePenalisesMissingWordsRemixesAndShortOrPoorFiles()
        ' Each variant below changes one thing from this full match: a missing word, a remix tag,
        ' a short duration or a low bitrate.
        Dim full = Scored("Daft Punk - One More Time", "daft punk one more time").Results.Items.Single()
        Dim missing = Scored("Daft Punk - One Time", "daft punk one more time").Results.Items.Single()
        Dim remix = Scored("Daft Punk - One More Time (Remix)", "daft punk one more time").Results.Items.Single()
        Dim tooShort = Scored("Daft Punk - One More Time", "daft punk one more time", duration:=40).Results.Items.Single()
        Dim poor = Scored("Daft Punk - One More Time", "daft punk one more time", bitrate:=64).Results.Items.Single()
        Assert.True(full.MatchesAllQueryWords)
        Assert.False(missing.MatchesAllQueryWords)
        Assert.True(full.Relevance > missing.Relevance)
        Assert.True(full.Relevance > remix.Relevance)
        ' A 40-second file and a 64 kbps file each score 40 below the full match, to three decimal
        ' places.
        Assert.Equal(40, full.Relevance - tooShort.Relevance, 3)
        Assert.Equal(40, full.Relevance - poor.Relevance, 3)
    End Sub

    <Fact>
    Public Sub SosoResultWithoutDurationOrBitrateIsRankedByTheWordRules()
        ' A duration and bitrate of 0 leave the score to the word rules alone.
        Dim soso = Function(name As String) Scored(name, "radiohed creep", duration:=0, bitrate:=0, engine:=GetType(SosoSearch)).Results.Items.Single().Relevance
        ' A name spelled as the query is spelled scores 42 above one that differs from it.
        Assert.Equal(42, soso("Radiohed - Creep") - soso("Radiohead - Creep"), 3)
    End Sub

    <Fact>
    Public Sub StrictSearchKeepsOnlyResultsWithEveryWord()
        ' With strict set, a result stays only if its name holds every query word.
        Assert.Equal(1, Scored("Daft Punk - One More Time", "one more time", strict:=True).Results.Count)
        Assert.Equal(0, Scored("Daft Punk - Around the World", "one more time", strict:=True).Results.Count)
    End Sub

    <Fact>
    Public Sub InstantFixBlocksHostsAndEngines()
        StartProgram()
        ' Hosts match with or without scheme, port and path. A name that merely contains the
        ' blocked host inside another domain does not match.
        Assert.True(Bootstrap.Settings.MatchesInstantFix("www.wrzuta.pl"))
        Assert.True(Bootstrap.Settings.MatchesInstantFix("http://socbay.com:88/file.mp3"))
        Assert.False(Bootstrap.Settings.MatchesInstantFix("media.wrzuta.pl.other.net"))
        ' Engine names with a suffix such as "-1" are checked through ContainsInstantFix.
        Assert.True(Bootstrap.Settings.ContainsInstantFix("Tagoo.ru-1"))
        Assert.False(Bootstrap.Settings.ContainsInstantFix("BeeMp3-1"))
    End Sub

    <Fact>
    Public Sub ProtocolResponseReadsEntriesAndRejectsBadReplies()
        ' A reply is the protocol line, a line feed, then key=value entries split by null
        ' characters. In these bodies "|" stands for a null, so "||" ends the list.
        Dim reply = Function(body As String) System.Text.Encoding.ASCII.GetBytes("Dranotia Application Services Protocol;" & vbLf & body.Replace("|", vbNullChar))
        Dim response As New ProtocolResponse(reply("Successful=1|UpdateUrl=http://x/?a=b||"))
        Assert.Equal("http://x/?a=b", response("UpdateUrl"))
        Assert.False(response.HasKey("UpdateAvailable"))
        ' A reply with Successful=0 must throw, and so must one with another protocol header.
        Assert.Throws(Of Exception)(Function() New ProtocolResponse(reply("Successful=0||")))
        Assert.Throws(Of Exception)(Function() New ProtocolResponse(System.Text.Encoding.ASCII.GetBytes("Some other protocol;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;")))
    End Sub
End Class
