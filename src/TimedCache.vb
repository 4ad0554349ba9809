''' <summary>
''' Holds the result of a supplied function and recomputes it lazily: GetValue calls Refresh
''' whenever IsFresh finds the stored tick stamp missing, older than the cache window or ahead of
''' the current tick count, and Invalidate forces the next read to recompute by clearing the stamp.
''' </summary>
Public Class TimedCache(Of T)

    Private _value As T
    Private _lastCached As Integer
    Private _cacheMilliseconds As Integer
    Private _getData As Func(Of T)

    Public Sub New(func As Func(Of T), cacheMilliseconds As Integer)
        If func Is Nothing Then
            Throw New ArgumentNullException("func")
        End If
        _getData = func
        _cacheMilliseconds = cacheMilliseconds
    End Sub

    Public Sub Refresh()
        _value = _getData()
        ' Masking with Integer.MaxValue keeps the stamp non-negative, so the later subtraction
        ' cannot overflow; zero means "not cached", so a masked tick count of exactly 0 only
        ' causes one extra refresh.
        _lastCached = Environment.TickCount And Integer.MaxValue
    End Sub
    Private Function IsFresh() As Boolean
        If _lastCached = 0 Then
            Return False
        End If
        Dim ticks As Integer = Environment.TickCount And Integer.MaxValue
        ' A current count below the stamp means the masked counter wrapped, and the value is
        ' treated as stale.
        If ticks < _lastCached Then
            Return False
        End If
        Return (ticks - _lastCached) < _cacheMilliseconds
    End Function

    Public Function GetValue() As T
        If Not (IsFresh()) Then
            Refresh()
        End If
        Return _value
    End Function

    Public Sub Invalidate()
        _lastCached = 0
    End Sub

    Public Overrides Function ToString() As String
        Return GetValue().ToString()
    End Function
End Class
