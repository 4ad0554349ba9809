Public Class GroovesharkSearchTrack
	Inherits UrlSource
	
	Friend __AccurateResult As SearchArtist.SearchArtistResult
	
	Public Overrides ReadOnly Property SupportsDownload() As Boolean
		Get
			Return False
		End Get
	End Property
	
	Public Sub New(ByVal _Result As SearchArtist.SearchArtistResult)
		MyBase.New(StreamingProxy.BuildProxyUrl(String.Format("{0} - {1}", _Result.ArtistName, _Result.SongName), "?type=grooveshark&songId=" + _Result.SongID.ToString + "&artistId=" + _Result.ArtistID.ToString + "&" + TinySongSearch._client.Ex_SerializeParameters()))
		
		Me.__AccurateResult = _Result
		Me.Album = Me.__AccurateResult.AlbumName
		Me.Artist = Me.__AccurateResult.ArtistName
		Me.Song = Me.__AccurateResult.SongName
		
		Me.Host = "tinysong.com"
		Me.Duration = New TimeSpan(0, 0, Me.__AccurateResult.EstimateDuration)
	End Sub
End Class
