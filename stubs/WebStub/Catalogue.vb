' Stand-in for the web sites and services the program contacts; not the real sites.
' The catalogue (catalogue.xml) every page is built from, with word matching and spelling suggestions.
Imports System.Globalization
Imports System.Text
Imports System.Xml.Linq

Public Class Song
    Public Id, Length, Bitrate, Fails As Integer
    Public Artist, Title, Album, Year As String
    Public Words As String()

    Public ReadOnly Property Name As String
        Get
            Return Artist & " - " & Title
        End Get
    End Property

    Public ReadOnly Property Slug As String
        Get
            Return Catalogue.Slug(Name)
        End Get
    End Property

    ''' <summary>Byte size of the MP3 the stand-in serves for this song.</summary>
    Public ReadOnly Property Size As Integer
        Get
            Return Media.Mp3Size(Me)
        End Get
    End Property
End Class

Public Class Mirror
    Public Id, Parts As Integer
    Public Name, Password As String
End Class

Public Class AlbumInfo
    Public Id As Integer
    Public Artist, Title, Year, Nfo As String
    Public Tracks As New List(Of String)
    Public Mirrors As New List(Of Mirror)
    Public Words As String()
End Class

Public Class ArtistInfo
    Public Name, Summary, Picture, Colour As String
    Public Similar As String()
    Public Words As String()
End Class

Public Module Catalogue
    Public Songs As New List(Of Song)
    Public Albums As New List(Of AlbumInfo)
    Public Artists As New List(Of ArtistInfo)
    Private vocabulary As New Dictionary(Of String, Integer)

    Public Sub Load(file As String)
        Dim x = XDocument.Load(file).Root
        For Each e In x.Elements("song")
            Dim s As New Song With {.Id = CInt(e.@id), .Artist = e.@artist, .Title = e.@title, .Album = e.@album,
                                    .Year = e.@year, .Length = CInt(e.@length), .Bitrate = CInt(e.@bitrate), .Fails = CInt(Val(e.@fails))}
            s.Words = Fold(s.Artist & " " & s.Title & " " & s.Album)
            Songs.Add(s)
        Next
        For Each e In x.Elements("album")
            Dim a As New AlbumInfo With {.Id = CInt(e.@id), .Artist = e.@artist, .Title = e.@title, .Year = e.@year,
                                         .Nfo = e.Element("nfo").Value.Trim()}
            a.Tracks.AddRange(e.Elements("track").Select(Function(t) t.Value))
            For Each m In e.Elements("mirror")
                a.Mirrors.Add(New Mirror With {.Id = a.Id * 10 + a.Mirrors.Count + 1, .Name = m.@name, .Parts = CInt(m.@parts), .Password = m.@password})
            Next
            a.Words = Fold(a.Artist & " " & a.Title)
            Albums.Add(a)
        Next
        For Each e In x.Elements("artist")
            Dim a As New ArtistInfo With {.Name = e.@name, .Picture = e.@picture, .Colour = e.@colour,
                                          .Summary = e.Element("summary").Value.Trim(), .Similar = e.@similar.Split(";"c)}
            a.Words = Fold(a.Name)
            Artists.Add(a)
        Next
        Dim texts = Songs.Select(Function(s) s.Artist & " " & s.Title & " " & s.Album).
            Concat(Albums.SelectMany(Function(a) a.Tracks.Concat({a.Artist, a.Title})))
        For Each w In texts.SelectMany(AddressOf Fold)
            vocabulary(w) = If(vocabulary.ContainsKey(w), vocabulary(w), 0) + 1
        Next
    End Sub

    ''' <summary>Words as the program's TextTokenizer makes them: accents removed (FormD), lower case, runs of letters/digits.</summary>
    Public Function Fold(text As String) As String()
        Dim sb As New StringBuilder()
        For Each c In If(text, "").Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then sb.Append(c)
        Next
        Dim words As New List(Of String), cur As New StringBuilder()
        For Each c In sb.ToString().ToLower()
            If Char.IsLetterOrDigit(c) Then cur.Append(c)
            If Not Char.IsLetterOrDigit(c) OrElse Char.GetUnicodeCategory(c) = UnicodeCategory.OtherLetter Then
                If cur.Length > 0 Then words.Add(cur.ToString()) : cur.Clear()
            End If
        Next
        If cur.Length > 0 Then words.Add(cur.ToString())
        Return words.ToArray()
    End Function

    ''' <summary>
    ''' Items whose words hold every query word, fewest extra words first; if there are none, the
    ''' items holding any query word, most matched words first.
    ''' </summary>
    Public Function Match(Of T)(query As String, items As IEnumerable(Of T), wordsOf As Func(Of T, String())) As List(Of T)
        Dim q = Fold(query).Distinct().ToArray()
        If q.Length = 0 Then Return New List(Of T)
        Dim scored = items.Select(Function(it, i) New With {.It = it, .I = i, .Hits = q.Count(Function(w) wordsOf(it).Contains(w)),
                                                            .Extra = wordsOf(it).Distinct().Count(Function(w) Not q.Contains(w))}).ToList()
        Dim all = scored.Where(Function(s) s.Hits = q.Length).OrderBy(Function(s) s.Extra).ThenBy(Function(s) s.I).Select(Function(s) s.It).ToList()
        If all.Count > 0 Then Return all
        Return scored.Where(Function(s) s.Hits > 0).OrderByDescending(Function(s) s.Hits).ThenBy(Function(s) s.I).Select(Function(s) s.It).ToList()
    End Function

    Public Function FindSongs(query As String) As List(Of Song)
        Return Match(query, Songs, Function(s) s.Words)
    End Function

    ''' <summary>How many distinct query words a song holds.</summary>
    Public Function Hits(query As String, s As Song) As Integer
        Return Fold(query).Distinct().Count(Function(w) s.Words.Contains(w))
    End Function

    Public Function SongById(id As Integer) As Song
        Return Songs.FirstOrDefault(Function(s) s.Id = id)
    End Function

    ''' <summary>
    ''' A corrected query: each query word missing from the catalogue vocabulary is replaced by the
    ''' nearest vocabulary word (edit distance, a swap of two letters counting as one edit, at most a
    ''' third of its length, at least 1).
    ''' Returns Nothing when nothing changes; Changed gets the corrected positions and Close is
    ''' True when every correction is one edit away.
    ''' </summary>
    Public Function Suggest(query As String, ByRef changed As List(Of Integer), ByRef close As Boolean) As String()
        Dim q = Fold(query)
        changed = New List(Of Integer) : close = True
        For i = 0 To q.Length - 1
            If vocabulary.ContainsKey(q(i)) OrElse q(i).Length < 3 Then Continue For
            Dim best As String = Nothing, bestD = Math.Max(1, q(i).Length \ 3) + 1
            For Each v In vocabulary.OrderByDescending(Function(p) p.Value).ThenBy(Function(p) p.Key)
                Dim d = Distance(q(i), v.Key)
                If d < bestD Then best = v.Key : bestD = d
            Next
            If best IsNot Nothing Then
                q(i) = best : changed.Add(i)
                If bestD > 1 Then close = False
            End If
        Next
        Return If(changed.Count = 0, Nothing, q)
    End Function

    Private Function Distance(a As String, b As String) As Integer
        Dim d(a.Length, b.Length) As Integer
        For i = 0 To a.Length : d(i, 0) = i : Next
        For j = 0 To b.Length : d(0, j) = j : Next
        For i = 1 To a.Length
            For j = 1 To b.Length
                d(i, j) = Math.Min(Math.Min(d(i - 1, j) + 1, d(i, j - 1) + 1), d(i - 1, j - 1) + If(a(i - 1) = b(j - 1), 0, 1))
                If i > 1 AndAlso j > 1 AndAlso a(i - 1) = b(j - 2) AndAlso a(i - 2) = b(j - 1) Then d(i, j) = Math.Min(d(i, j), d(i - 2, j - 2) + 1)
            Next
        Next
        Return d(a.Length, b.Length)
    End Function

    Public Function Slug(s As String) As String
        Return String.Join("-", Fold(s))
    End Function

    ''' <summary>Escapes only &amp; &lt; &gt; and the double quote, leaving accented letters as they are.</summary>
    Public Function Enc(s As String) As String
        Return If(s, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    Public Function MinSec(seconds As Integer) As String
        Return (seconds \ 60) & ":" & (seconds Mod 60).ToString("00")
    End Function

    Public Function MB(bytes As Integer, Optional unit As String = "MB") As String
        Return (bytes / 1048576.0).ToString("0.0", CultureInfo.InvariantCulture) & " " & unit
    End Function
End Module
