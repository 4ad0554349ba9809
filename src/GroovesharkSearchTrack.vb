''' <summary>
''' Turns a search result into a stream-only source. The constructor packs the song and artist IDs
''' and the client's serialized parameters into a proxy URL, copies the album, artist and song tags,
''' and reads the estimated duration as seconds.
''' </summary>
Public Class GroovesharkSearchTrack
	Inherits UrlSource
	
	Friend SongResult As SearchArtist.SearchArtistResult
	
	Public Overrides ReadOnly Property SupportsDownload() As Boolean
		Get
			Return False
		End Get
	End Property
	
	Public Sub New(ByVal result As SearchArtist.SearchArtistResult)
		MyBase.New(StreamingProxy.BuildProxyUrl(String.Format("{0} - {1}", result.ArtistName, result.SongName), "?type=grooveshark&songId=" + result.SongID.ToString + "&artistId=" + result.ArtistID.ToString + "&" + TinySongSearch._client.Ex_SerializeParameters()))
		
		Me.SongResult = result
		Me.Album = Me.SongResult.AlbumName
		Me.Artist = Me.SongResult.ArtistName
		Me.Song = Me.SongResult.SongName
		
		Me.Host = "tinysong.com"
		Me.Duration = New TimeSpan(0, 0, Me.SongResult.EstimateDuration)
	End Sub
End Class
