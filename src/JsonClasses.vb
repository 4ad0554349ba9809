''' <summary>
''' Field-only classes that mirror the JSON of a remote API: request headers, a country record,
''' fault and header blocks, and one nested group per API method. Each group pairs a params class, a
''' request class deriving from GroovesharkRequestBuilder(Of params, response) that supplies the
''' method name and sometimes overrides AllowedMobile or GetClientFix, and a response class
''' implementing IJsonResponse with fault, header and result. Song lists from every method share
''' SearchArtist.SearchArtistResult, and several result setters copy Name and SongName into each
''' other. The payload's title therefore ends up in both fields, whichever one the server filled.
''' </summary>
Public Class GroovesharkHeader
    Public uuid As String
    Public clientRevision As String
    Public client As String
    Public privacy As Integer
    Public token As String
    Public country As GroovesharkCountry
    Sub New(myUuid As String, mySession As String, myClient As String, myClientRevision As String, myToken As String, myCountry As GroovesharkCountry)

        token = myToken
        ' Privacy is not a constructor argument, so each new header starts with 0.
        privacy = 0
        uuid = myUuid
        clientRevision = myClientRevision
        ' The session field is declared after the constructor, but member order has no effect on
        ' this assignment.
        session = mySession
        client = myClient
        country = myCountry
    End Sub
    Public session As String
End Class

''' <summary>
''' Same fields as GroovesharkHeader minus session and token, so an instance of this class
''' serializes without either key.
''' </summary>
Public Class SessionGroovesharkHeader
    Public uuid As String
    Public clientRevision As String
    Public client As String
    Public privacy As Integer
    Public country As GroovesharkCountry
    Sub New(myUuid As String, myClient As String, myClientRevision As String, myCountry As GroovesharkCountry)
        uuid = myUuid
        clientRevision = myClientRevision
        client = myClient
        privacy = 0
        country = myCountry
    End Sub
End Class

Public Class GroovesharkCountry
    Public CountryCode1 As Long
    Public CountryCode2 As Long
    Public CountryCode3 As Long
    Public CountryCode4 As Long
    Public CountryId As Long
    Public DmaCode As Long
    Public IpRestriction As Long
    Sub New()

    End Sub
    ''' <summary>
    ''' Arguments come in the same order Ex_Serialize writes them, which lets Ex_Deserialize pass
    ''' the split parts straight through; DmaCode is not among them and stays 0.
    ''' </summary>
    Sub New(myCC3 As Long, myCC2 As Long, myID As Long, myCC1 As Long, myCC4 As Long, myIPR As Long)
        CountryCode3 = myCC3
        CountryCode2 = myCC2
        CountryId = myID
        CountryCode1 = myCC1
        CountryCode4 = myCC4
        IpRestriction = myIPR
    End Sub

    ''' <summary>
    ''' Needs at least six dash-separated numeric parts: fewer throws IndexOutOfRangeException and a
    ''' non-numeric part makes CLng throw InvalidCastException. For "1-2-3-4-5-6" the result has
    ''' CountryCode3 = 1, CountryCode2 = 2, CountryId = 3, CountryCode1 = 4, CountryCode4 = 5,
    ''' IpRestriction = 6.
    ''' </summary>
    Public Shared Function Ex_Deserialize(country As String) As GroovesharkCountry
        Dim parts = country.Split("-"c)
        Return New GroovesharkCountry(CLng(parts(0)), CLng(parts(1)), CLng(parts(2)), CLng(parts(3)), CLng(parts(4)), CLng(parts(5)))
    End Function

    Public Function Ex_Serialize() As String
        ' Writes six values joined by "-", so Ex_Deserialize of this string rebuilds the same six
        ' fields; DmaCode is not written.
        Return String.Join("-", New String() {CStr(CountryCode3), CStr(CountryCode2), CStr(CountryId), CStr(CountryCode1), CStr(CountryCode4), CStr(IpRestriction)})
    End Function
End Class

Public Class JsonResponseFault

    Public code As Integer

    Public message As String

End Class

Public Class JsonResponseHeader

    Public alerts As List(Of JsonResponseHeaderAlert)

    Public session As String

End Class

Public Class JsonResponseHeaderAlert

    Public AlertID As String
    Public Target As String
    Public Text As String
    Public TSExpires As String
    Public Type As String

End Class

Public Class PopularSongs


    Public Class popularGetSongsResultsParams
    End Class

    Public Class popularGetSongsResultsRequest
        Inherits GroovesharkRequestBuilder(Of popularGetSongsResultsParams, popularGetSongsResultsResponse)
        ''' <summary>
        ''' Overrides the base builder's AllowedMobile to return True; request classes without this
        ''' override keep the base class's answer.
        ''' </summary>
        Public Overrides Function AllowedMobile() As Boolean
            Return True
        End Function
        Protected Overrides Function GetMethodName() As String
            Return "popularGetSongs"
        End Function
    End Class

    Public Class popularGetSongsResultsResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault

        Public Property header As JsonResponseHeader Implements IJsonResponse.header

        Public Property result As MyResult
            Get
                Return Me._result
            End Get
            Set(value As MyResult)
                ' Runs whenever result is assigned, including during deserialization, and needs a
                ' non-null value whose Songs list is non-null, or the loop throws
                ' NullReferenceException.
                Me._result = value

                For Each i In Me._result.Songs
                    ' Copies Name into SongName so that code reading either field sees the title;
                    ' the search responses copy in the opposite direction.
                    i.SongName = i.Name
                Next

            End Set
        End Property
        Private _result As MyResult
    End Class

    Public Class MyResult
        Public Songs As List(Of SearchArtist.SearchArtistResult)
    End Class

End Class

Public Class initiateSession

    Public Class initiateSessionParams
    End Class

    Public Class initiateSessionRequest
        Inherits GroovesharkRequestBuilder(Of initiateSessionParams, initiateSessionResponse)
        Public Overrides Function AllowedMobile() As Boolean
            Return True
        End Function
        Protected Overrides Function GetMethodName() As String
            Return "initiateSession"
        End Function

    End Class

    Public Class initiateSessionResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As String
    End Class

End Class

''' <summary>
''' Calls the same getResultsFromSearch method as SearchArtist but deserializes a deeper shape,
''' result.result.Songs, reusing SearchArtistResult for each song.
''' </summary>
Public Class SearchArtistFix

    Public Class getSearchArtistResultsParams
        ''' <summary>
        ''' Field initializers give each parameter a default, so a caller normally sets only query.
        ''' </summary>
        Public guts As String = "0"
        Public ppOverride As String = ""
        Public query As String
        Public type As String = "Songs"
    End Class

    Public Class getSearchArtistResultsRequest
        Inherits GroovesharkRequestBuilder(Of getSearchArtistResultsParams, getSearchArtistResultsResponse)
        Public Overrides Function AllowedMobile() As Boolean
            Return True
        End Function
        Protected Overrides Function GetMethodName() As String
            Return "getResultsFromSearch"
        End Function
    End Class

    Public Class getSearchArtistResultsResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As MyResult
            Get
                Return Me._result
            End Get
            Set(value As MyResult)
                ' The loop needs _result, its inner result and Songs all non-null; a missing level
                ' throws NullReferenceException.
                Me._result = value
                For Each i In Me._result.result.Songs
                    ' Fills Name from SongName, the reverse of the popular, playlist and library
                    ' setters.
                    i.Name = i.SongName
                Next
            End Set
        End Property
        Private _result As MyResult
    End Class

    Public Class MyResult
        Public result As MyResult2
    End Class

    Public Class MyResult2
        Public Songs As List(Of SearchArtist.SearchArtistResult)
    End Class

End Class

Public Class SearchArtist

    Public Class getSearchArtistResultsParams
        Public guts As String = "0"
        Public ppOverride As String = ""
        Public query As String
        Public type As String = "Songs"
    End Class

    Public Class getSearchArtistResultsRequest
        Inherits GroovesharkRequestBuilder(Of getSearchArtistResultsParams, getSearchArtistResultsResponse)
        Public Overrides Function AllowedMobile() As Boolean
            Return True
        End Function
        Protected Overrides Function GetMethodName() As String
            Return "getResultsFromSearch"
        End Function
    End Class

    Public Class getSearchArtistResultsResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As MyResult
            Get
                Return Me._result
            End Get
            Set(value As MyResult)
                Me._result = value
                ' Guards both levels, so a Nothing value or a payload without a result list is
                ' stored without error and the loop is skipped.
                If Me._result IsNot Nothing AndAlso Me._result.result IsNot Nothing Then
                    For Each i In Me._result.result
                        i.Name = i.SongName
                    Next
                End If

            End Set
        End Property
        Private _result As MyResult
    End Class

    Public Class MyResult
        ''' <summary>
        ''' Here the songs are a list directly under result, not under a Songs key as in
        ''' SearchArtistFix.
        ''' </summary>
        Public result As List(Of SearchArtistResult)
    End Class

    ''' <summary>
    ''' Shared row type for songs from search, popular, playlist and library calls; the setters
    ''' above keep Name and SongName equal after deserialization.
    ''' </summary>
    Public Class SearchArtistResult

        Public AlbumCliks As Integer
        Public AlbumID As Integer
        Public AlbumName As String
        Public AlbumVerified As Byte
        Public ArtistClicks As Integer
        Public ArtistID As Integer
        Public ArtistName As String
        Public ArtistPlays As Integer
        Public ArtistVerified As Byte
        Public AvgDuration As Integer
        Public AvgRating As String
        ''' <summary>
        ''' Starts at -1 and keeps it unless the payload sets BitRate, so -1 marks a value that
        ''' never arrived.
        ''' </summary>
        Public BitRate As Integer = -1
        Public CoverArtFileName As String
        Public DALName As String
        Public DANName As String
        Public DSName As String
        Public EstimateDuration As Integer
        Public Flags As String
        Public IsLowBitrateAvailable As Byte
        Public IsVerified As Byte
        Public Name As String
        Public Popularity As String
        Public QueryAlbumClicks As Integer
        Public QueryArtistClicks As Integer
        Public QuerySongClicks As Integer
        Public Rank As String
        Public Score As Double
        Public SongClicks As Integer
        Public SongID As Integer
        Public SongName As String
        Public SongPlays As Integer
        Public SongVerified As Byte
        Public SphinxWeight As Long
        ''' <summary>
        ''' Not filled by any setter in this document; it stays Nothing unless the payload or other
        ''' code sets it.
        ''' </summary>
        Public StreamKeyInfo As GetStreamKeyFromSongIDEx.GetStreamKeyFromSongIDExResult
        Public TrackNum As String
        Public TSAdded As String
        Public TSAddedInt As Long
        Public Year As String

    End Class

End Class

Public Class PlaylistGetSongs


    Public Class playlistGetSongsParams
        Public playlistID As Integer
    End Class

    ''' <summary>
    ''' Lacks an AllowedMobile override, unlike the popular and search requests, so the base class's
    ''' answer applies.
    ''' </summary>
    Public Class playlistGetSongsRequest
        Inherits GroovesharkRequestBuilder(Of playlistGetSongsParams, playlistGetSongsResponse)
        Protected Overrides Function GetMethodName() As String
            Return "playlistGetSongs"
        End Function

    End Class

    Public Class playlistGetSongsResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As MyResult
            Get
                Return Me._result
            End Get
            Set(value As MyResult)
                Me._result = value
                ' Same Name-to-SongName copy as PopularSongs, with the same need for a non-null
                ' Songs list.
                For Each i In Me._result.Songs
                    i.SongName = i.Name
                Next
            End Set
        End Property
        Private _result As MyResult

    End Class

    Public Class MyResult
        Public Songs As List(Of SearchArtist.SearchArtistResult)
    End Class

End Class

Public Class removeSongsFromQueue

    Public Class Params
        Public songQueueID As String
        ''' <summary>
        ''' Defaults to a one-element list holding 1, matching markSongQueueSongPlayed's default
        ''' songQueueSongID of 1.
        ''' </summary>
        Public songQueueSongIDs As New List(Of Integer)(New Integer() {1})
        Public userRemoved As Boolean = True
    End Class

    Public Class Request
        Inherits GroovesharkRequestBuilder(Of Params, Response)

        Protected Overrides Function GetMethodName() As String
            Return "removeSongsFromQueue"
        End Function

        ''' <summary>
        ''' Replaces the base builder's GrooveFix with GroovesharkClient.JSQueue; the two other
        ''' queue-related requests in this document do the same.
        ''' </summary>
        Protected Overrides Function GetClientFix() As GrooveFix
            Return GroovesharkClient.JSQueue
        End Function
    End Class

    Public Class Response
        Implements IJsonResponse
        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        ''' <summary>
        ''' Unlike the mark requests, whose result wraps a Boolean in MyResult, this method's result
        ''' is a bare Boolean.
        ''' </summary>
        Public Property result As Boolean
    End Class
End Class

Public Class markSongDownloadedEx

    Public Class markSongDownloadedExParams
        Public songID As Integer
        Public streamKey As String
        Public streamServerID As Integer
    End Class

    Public Class markSongDownloadedExRequest
        Inherits GroovesharkRequestBuilder(Of markSongDownloadedExParams, markSongDownloadedExResponse)

        Protected Overrides Function GetMethodName() As String
            Return "markSongDownloadedEx"
        End Function
        Protected Overrides Function GetClientFix() As GrooveFix
            Return GroovesharkClient.JSQueue
        End Function
    End Class

    Public Class markSongDownloadedExResponse
        Implements IJsonResponse
        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As MyResult
    End Class

    Public Class MyResult
        Public Result As Boolean
    End Class

End Class

Public Class markSongQueueSongPlayed


    Public Class Params
        Public songID As Integer
        Public songQueueID As String
        ''' <summary>
        ''' Defaults to 1, the same queue song ID removeSongsFromQueue lists by default.
        ''' </summary>
        Public songQueueSongID As Integer = 1
        Public streamKey As String
        Public streamServerID As Integer
    End Class

    Public Class Request
        Inherits GroovesharkRequestBuilder(Of Params, Response)

        Protected Overrides Function GetMethodName() As String
            Return "markSongQueueSongPlayed"
        End Function
        Protected Overrides Function GetClientFix() As GrooveFix
            Return GroovesharkClient.JSQueue
        End Function
    End Class

    Public Class Response
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault

        Public Property header As JsonResponseHeader Implements IJsonResponse.header

        Public Property result As MyResult
    End Class

    Public Class MyResult
        Public Result As Boolean
    End Class

End Class

Public Class UserGetPlaylists

    Public Class userGetPlaylistsParams
        Public userID As Integer
    End Class

    Public Class userGetPlaylistsRequest
        Inherits GroovesharkRequestBuilder(Of userGetPlaylistsParams, userGetPlaylistsResponse)
        Protected Overrides Function GetMethodName() As String
            Return "userGetPlaylists"
        End Function

    End Class

    Public Class userGetPlaylistsResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        ''' <summary>
        ''' No setter logic; the playlists arrive under result.Playlists, each with only about, name
        ''' and playlistID.
        ''' </summary>
        Public Property result As userGetPlaylistsResult

    End Class

    Public Class userGetPlaylistsResult
        Public Playlists As List(Of MyResult)
    End Class

    Public Class MyResult
        Public about As String
        Public name As String
        Public playlistID As Integer
    End Class

End Class

Public Class userGetSongsInLibrary

    Public Class userGetSongsInLibraryResultsParams
        ''' <summary>
        ''' Selects which page of the library to fetch; the response's hasMore flag travels with
        ''' each page.
        ''' </summary>
        Public page As Integer
        Public userID As String
    End Class

    Public Class userGetSongsInLibraryResultsRequest
        Inherits GroovesharkRequestBuilder(Of userGetSongsInLibraryResultsParams, userGetSongsInLibraryResultsResponse)
        Protected Overrides Function GetMethodName() As String
            Return "userGetSongsInLibrary"
        End Function
    End Class

    Public Class userGetSongsInLibraryResultsResponse
        Implements IJsonResponse

        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As MyResult
            Get
                Return Me._result
            End Get
            Set(value As MyResult)
                Me._result = value
                ' Requires Songs to be non-null, like the other Name-to-SongName setters.
                For Each i In Me._result.Songs
                    i.SongName = i.Name
                Next
            End Set
        End Property
        Private _result As MyResult
    End Class


    Public Class MyResult
        Public hasMore As Boolean
        Public Songs As List(Of SearchArtist.SearchArtistResult)
    End Class

End Class

Public Class LogoutUser

    Public Class logoutUserParams
    End Class

    Public Class logoutUserRequest
        Inherits GroovesharkRequestBuilder(Of logoutUserParams, logoutUserResponse)

        Protected Overrides Function GetMethodName() As String
            Return "logoutUser"
        End Function
    End Class

    Public Class logoutUserResponse
        Implements IJsonResponse
        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        ''' <summary>
        ''' result is a plain string, so the empty MyResult class below plays no part in
        ''' deserializing this response.
        ''' </summary>
        Public Property result As String
    End Class

    Public Class MyResult

    End Class

End Class
