' Searches Grooveshark through one GroovesharkClient shared by all instances and created on first
' use. It adds a GroovesharkSearchTrack for each of at most the first 20 results of an artist
' search on the query.
Imports System.Security.Cryptography

<Engine("Grooveshark.com-8", "TinySong", False)>
Public Class TinySongSearch
    Inherits SearchProvider

    Friend Shared _client As dranotia.Garbefen.Engines.Grooveshark.GroovesharkClient

    Protected Overrides Sub Search()
        If _client Is Nothing Then
            _client = New dranotia.Garbefen.Engines.Grooveshark.GroovesharkClient(False, Nothing, False, Nothing)
        End If
        Dim j = _client.SearchArtist(Query)
        For Each t In j.result.result.Take(20)
            Dim track As New GroovesharkSearchTrack(t)
            Add(track, False)
        Next
    End Sub

End Class
