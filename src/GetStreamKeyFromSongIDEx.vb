''' <summary>
''' Request, response and result types for the getStreamKeyFromSongIDEx call: the key and the
''' stream server that serve one song's audio.
''' </summary>
Public Class GetStreamKeyFromSongIDEx

    Public Class Params
        Public songID As Integer
        Public country As GroovesharkCountry
        Public mobile As Boolean
        Public prefetch As Boolean
    End Class

    Public Class Request
        Inherits GroovesharkRequestBuilder(Of Params, Response)
        Public Overrides Function AllowedMobile() As Boolean
            Return True
        End Function
        Protected Overrides Function GetMethodName() As String
            Return "getStreamKeyFromSongIDEx"
        End Function
    End Class

    Public Class Response
        Implements IJsonResponse
        Public Property fault As JsonResponseFault Implements IJsonResponse.fault
        Public Property header As JsonResponseHeader Implements IJsonResponse.header
        Public Property result As GetStreamKeyFromSongIDExResult
    End Class

    Public Class GetStreamKeyFromSongIDExResult
        Public streamKey As String
        ''' <summary>The stream server's host, which serves stream.php.</summary>
        Public ip As String
        Public streamServerID As Integer
        ''' <summary>The song's length in microseconds.</summary>
        Public uSecs As Long
    End Class

End Class
