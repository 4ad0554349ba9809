' Fetches the dilandau results page for the accent-stripped query and reads its embedded
' JavaScript playlist. The playlist is split at each closing brace into per-track fragments, and
' each fragment's file, artist and title values become a UrlSource added to the results.
Imports System.Security.Cryptography
Imports System.Text


<Engine("DilanDau.com-7", "DilanDau.com", False)>
Public Class DilanDauSearch
    Inherits SearchProvider

    Protected Overrides Sub Search()
        Dim u As String = "http://en.dilandau.eu/download_music/" & Uri.EscapeDataString(Me.QueryNoAccents) & "-1.html"
        Dim s As String = Http.GetString(u, False, Nothing)
        Dim pls As String = HtmlSlicer.GetBetween(s, "var playlist = [", "</script>", False)
        For Each tracks In pls.Split("}"c)
            ' Fragments under five characters are skipped before any field is sliced.
            If tracks.Length < 5 Then Continue For
            Dim absuri As String = HtmlSlicer.GetBetween(tracks, "file : """, """", False)

            ' The marker "ist : " matches the tail of a key such as artist.
            Dim author As String = HtmlSlicer.GetBetween(tracks, "ist : """, """", False)
            Dim title As String = HtmlSlicer.GetBetween(tracks, "title : """, """", False)


            Dim m As New UrlSource(absuri)
            m.Artist = author
            m.Title = title
            Add(m, False)
        Next

    End Sub


End Class
