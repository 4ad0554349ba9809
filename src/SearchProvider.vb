Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>Names a search engine: its id (as settings and statistics know it) and its display name.</summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class EngineAttribute
    Inherits Attribute

    ''' <summary>
    ''' Read back through InternalName and DisplayName below, which look the attribute up on the
    ''' engine's runtime type.
    ''' </summary>
    Public ReadOnly EngineId As String
    Public ReadOnly DisplayName As String
    Public ReadOnly IsExperimental As Boolean

    Public Sub New(engineId As String, displayName As String, isExperimental As Boolean)
        Me.EngineId = engineId
        Me.DisplayName = displayName
        Me.IsExperimental = isExperimental
    End Sub
End Class

''' <summary>The results one engine found.</summary>
Public Class LibraryCollection
    ''' <summary>
    ''' Items hands out this list itself, typed only as IEnumerable, so a caller sees later
    ''' additions; only code in this assembly can add, through Add.
    ''' </summary>
    Private ReadOnly _items As New List(Of SearchResult)

    Public ReadOnly Property Count As Integer
        Get
            Return _items.Count
        End Get
    End Property

    Public ReadOnly Property Items As IEnumerable(Of SearchResult)
        Get
            Return _items
        End Get
    End Property

    Friend Sub Add(result As SearchResult)
        _items.Add(result)
    End Sub
End Class

''' <summary>
''' One engine's search for a query. Search runs on the pool and hands each hit to Add, which
''' scores it and, in strict mode, keeps only hits that hold every query word.
''' </summary>
Public MustInherit Class SearchProvider
    Inherits AsyncOperationBase

    ''' <summary>
    ''' These four are filled only by Create after the instance is built, so an engine constructed
    ''' any other way has them Nothing or False.
    ''' </summary>
    Private _query As String
    Private _queryNoAccents As String
    Private _queryWords As String()
    Private _strict As Boolean
    Private ReadOnly _results As New LibraryCollection

    Protected Sub New()
        ' The delegate binds to the engine's override of Search, so the base operation runs the
        ' engine's own search when it does its work.
        DoWorkAction = AddressOf Search
    End Sub

    Protected MustOverride Sub Search()

    Public Shared Function Create(engineType As Type, query As String, normalizedQuery As String, words As String(), strict As Boolean) As SearchProvider
        ' engineType must be a concrete SearchProvider subclass with a public parameterless
        ' constructor, or CreateInstance or the DirectCast throws.
        Dim provider = DirectCast(Activator.CreateInstance(engineType), SearchProvider)
        provider._query = query
        provider._queryNoAccents = normalizedQuery
        provider._queryWords = words
        provider._strict = strict
        Return provider
    End Function

    Public ReadOnly Property Query As String
        Get
            Return _query
        End Get
    End Property

    Public ReadOnly Property QueryNoAccents As String
        Get
            Return _queryNoAccents
        End Get
    End Property

    Public ReadOnly Property QueryWords As String()
        Get
            Return _queryWords
        End Get
    End Property

    Private ReadOnly Property Engine As EngineAttribute
        Get
            ' Looked up again on every access; an engine class without the attribute gets Nothing
            ' here, and InternalName and DisplayName then throw.
            Return DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(EngineAttribute)), EngineAttribute)
        End Get
    End Property

    Public ReadOnly Property InternalName As String
        Get
            Return Engine.EngineId
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            Return Engine.DisplayName
        End Get
    End Property

    Public ReadOnly Property Results As LibraryCollection
        Get
            Return _results
        End Get
    End Property

    ''' <summary>
    ''' The engine is attached and relevance computed before the strict filter, so a hit that strict
    ''' mode drops is still tagged and scored but never stored.
    ''' </summary>
    Public Sub Add(result As SearchResult, useReliability As Boolean)
        SearchResult.SetSearchEngine(result, Me)
        result.ComputeRelevance(useReliability)
        If _strict AndAlso Not result.MatchesAllQueryWords Then Return
        _results.Add(result)
    End Sub

    ''' <summary>True when the address's host (with or without its port) is the pattern or lies under it.</summary>
    Public Shared Function UriMatches(pattern As String, address As String) As Boolean
        ' A string that is not an absolute URI is compared whole, as both authority and host.
        Dim authority = address.ToLowerInvariant()
        Dim host = authority
        Dim uri As Uri = Nothing
        If Uri.TryCreate(address, UriKind.Absolute, uri) Then
            authority = uri.Authority.ToLowerInvariant()
            host = uri.Host.ToLowerInvariant()
        End If
        pattern = pattern.ToLowerInvariant()
        For Each name In {authority, host}
            If name = pattern OrElse name.EndsWith("." & pattern) Then Return True
        Next
        Return False
    End Function

    Public Shared Function ExtractBetween(chunk As String, start As String, [end] As String, Optional optional_ As Boolean = False) As String
        Dim text = HtmlSlicer.GetBetween(chunk, start, [end], optional_)
        ' A missing piece stays Nothing; otherwise entities are decoded before trimming.
        Return If(text Is Nothing, Nothing, Http.GetStringWithoutEntites(text).Trim())
    End Function

    ''' <summary>Reads "h:mm:ss", "m:ss" or plain seconds; anything else is zero.</summary>
    Public Shared Function ExtractLength(chunk As String, start As String, [end] As String) As TimeSpan
        Dim text = HtmlSlicer.GetBetween(chunk, start, [end], True)
        If text Is Nothing Then Return TimeSpan.Zero
        Dim seconds = 0
        ' Each part shifts the total one unit left. "1:02:03" gives ((1)*60+2)*60+3 = 3723
        ' seconds. An empty part, as in "3:", fails TryParse and makes the whole length zero.
        For Each part In text.Trim().Split(":"c)
            Dim value As Integer
            If Not Integer.TryParse(part, value) Then Return TimeSpan.Zero
            seconds = seconds * 60 + value
        Next
        Return TimeSpan.FromSeconds(seconds)
    End Function

    ''' <summary>The first whole number, such as 128 in "128 Kbps"; zero when there is none.</summary>
    Public Shared Function ExtractBitrate(chunk As String, start As String, [end] As String) As Integer
        ' A missing piece becomes an empty string, which cannot match, so it yields zero.
        Dim match = Regex.Match(If(HtmlSlicer.GetBetween(chunk, start, [end], True), String.Empty), "\d+")
        Return If(match.Success, Integer.Parse(match.Value), 0)
    End Function

    ''' <summary>A size such as "3.4 MB", "850 KB" or plain bytes, in bytes; zero when unreadable.</summary>
    Public Shared Function ExtractFilesize(chunk As String, start As String, [end] As String, optional_ As Boolean) As Long
        Dim text = HtmlSlicer.GetBetween(chunk, start, [end], optional_)
        ' Commas become dots first, so "3,4 MB" reads as 3.4.
        Dim match = Regex.Match(If(text, String.Empty).Replace(",", "."), "([\d.]+)\s*([KMG]?)", RegexOptions.IgnoreCase)
        If Not match.Success Then Return 0
        Dim value As Double
        If Not Double.TryParse(match.Groups(1).Value, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Return 0
        ' The unit letter's place in " KMG" is the power of 1024, and ^ binds before *. "3.4 MB"
        ' gives 3.4 * 1024^2 = 3565158.4, rounded by CLng to 3565158. With no letter, the empty
        ' group is padded to a space, whose index 0 keeps plain bytes.
        Return CLng(value * 1024 ^ " KMG".IndexOf(match.Groups(2).Value.ToUpperInvariant().PadLeft(1)))
    End Function
End Class
