Imports System.Net.Sockets

''' <summary>
''' One client of the streaming proxy: it is sent the cache's headers and then its bytes as they
''' arrive, until the download is complete and every byte is sent.
''' </summary>
Public Class ClientConnection
    Implements IDisposable

    Private ReadOnly _cache As StreamCache
    Private ReadOnly _client As TcpClient
    Private ReadOnly _changed As New Threading.AutoResetEvent(False)
    Public ReadOnly Stream As IO.Stream
    ''' <summary>True once the response headers are sent.</summary>
    Public HeadersSent As Boolean
    ''' <summary>How many of the cache's bytes the client was sent.</summary>
    Public BytesSent As Integer

    Public Sub New(cache As StreamCache, client As TcpClient)
        _cache = cache
        _client = client
        Stream = client.GetStream()
    End Sub

    ''' <summary>The cache has new bytes or headers: wakes the serving loop.</summary>
    Public Sub Invoke()
        _changed.Set()
    End Sub

    Public Sub ServeUntilComplete()
        Do Until _cache.ServeClient(Me)
            _changed.WaitOne()
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _client.Close()
        _cache.RemoveClient(Me)
    End Sub
End Class
