Imports System.Net

''' <summary>
''' The client identity a request is sent under: the client name and revision of its header.
''' </summary>
Public Class GrooveFix
    Public ReadOnly ClientName As String
    Public ReadOnly ClientRevision As String

    Public Sub New(clientName As String, clientRevision As String)
        Me.ClientName = clientName
        Me.ClientRevision = clientRevision
    End Sub
End Class

''' <summary>
''' A Grooveshark session: searches songs and opens their audio. The session is set up by the
''' first call; Ex_SerializeParameters carries it in the streaming proxy's URLs, so that the proxy
''' process can rebuild the client and open a song's stream in the same session.
''' </summary>
Public Class GroovesharkClient
    Private Shared ReadOnly HtmlShark As New GrooveFix("htmlshark", "20120312")
    Private Shared ReadOnly MobileShark As New GrooveFix("mobileshark", "20120112")
    Public Shared ReadOnly JSQueue As New GrooveFix("jsqueue", "20120312.08")

    Private ReadOnly _uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
    Private ReadOnly _mobile As Boolean
    Private ReadOnly _country As GroovesharkCountry
    Private ReadOnly _prefetch As Boolean
    Private _sessionId As String

    ''' <summary>
    ''' A mobile client sends the calls that allow it under the mobile identity and asks for mobile
    ''' streams. No country means the default one (every code 0); no session ID starts a new
    ''' session on the first call.
    ''' </summary>
    Public Sub New(mobile As Boolean, country As GroovesharkCountry, prefetch As Boolean, sessionId As String)
        _mobile = mobile
        _country = If(country, New GroovesharkCountry())
        _prefetch = prefetch
        _sessionId = sessionId
    End Sub

    ''' <summary>Rebuilds a client from the parameters Ex_SerializeParameters wrote.</summary>
    Public Sub New(parameters As Dictionary(Of String, String))
        Me.New(CBool(parameters("mobile")), GroovesharkCountry.Ex_Deserialize(parameters("country")), CBool(parameters("prefetch")), parameters("sessionId"))
    End Sub

    Public ReadOnly Property SessionID As String
        Get
            If _sessionId Is Nothing Then _sessionId = New initiateSession.initiateSessionRequest().Send(Me, New initiateSession.initiateSessionParams()).result
            Return _sessionId
        End Get
    End Property

    Friend Function GetClientFix(allowedMobile As Boolean) As GrooveFix
        Return If(_mobile AndAlso allowedMobile, MobileShark, HtmlShark)
    End Function

    ''' <summary>
    ''' The request header. The session-setup call sends the short one; any other call sets up the
    ''' session first.
    ''' </summary>
    Friend Function CreateHeader(fix As GrooveFix, method As String) As Object
        If method = "initiateSession" Then Return New SessionGroovesharkHeader(_uuid, fix.ClientName, fix.ClientRevision, _country)
        Return New GroovesharkHeader(myUuid:=_uuid, mySession:=SessionID, myClient:=fix.ClientName, myClientRevision:=fix.ClientRevision, myToken:=Nothing, myCountry:=_country)
    End Function

    Public Function SearchArtist(query As String) As SearchArtist.getSearchArtistResultsResponse
        Return New SearchArtist.getSearchArtistResultsRequest().Send(Me, New SearchArtist.getSearchArtistResultsParams With {.query = query})
    End Function

    ''' <summary>The query parameters that rebuild this client (see New(parameters)).</summary>
    Public Function Ex_SerializeParameters() As String
        Return "sessionId=" & Uri.EscapeDataString(SessionID) & "&country=" & _country.Ex_Serialize() & "&mobile=" & _mobile.ToString() & "&prefetch=" & _prefetch.ToString()
    End Function

    ''' <summary>
    ''' Gets the song's stream key, then opens its audio on the stream server. The stream key call
    ''' takes no artist, so artistId is not sent.
    ''' </summary>
    Public Function GetMusicStream(songId As Integer, artistId As Integer) As MusicStream
        Dim key = New GetStreamKeyFromSongIDEx.Request().Send(Me, New GetStreamKeyFromSongIDEx.Params With {.songID = songId, .country = _country, .mobile = _mobile, .prefetch = _prefetch}).result
        Dim req = Http.CreateRequest("http://" & key.ip & "/stream.php", False)
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Dim data = Text.Encoding.ASCII.GetBytes("streamKey=" & Uri.EscapeDataString(key.streamKey))
        Using requestStream = req.GetRequestStream()
            requestStream.Write(data, 0, data.Length)
        End Using
        Return New MusicStream With {.Response = CType(req.GetResponse(), HttpWebResponse)}
    End Function

    Public Class MusicStream
        Public Response As HttpWebResponse
    End Class
End Class
