''' <summary>The rules downloads and result lists rest on: an operation's outcome, the MP3 header, sorting.</summary>
Public Class OperationRulesTests
    <Fact>
    Public Sub OperationKeepsItsErrorAndTellsACancelApart()
        ' CStr(Nothing).Trim() throws a NullReferenceException inside the operation. The test
        ' expects Invoke to keep it as the operation's error rather than rethrow it, and an
        ' ordinary error must not count as failed.
        Dim failing As New FunctionOperation(Of String)(Function(o) CStr(Nothing).Trim())
        failing.Invoke()
        Assert.True(failing.HasError())
        Assert.IsType(Of NullReferenceException)(failing.GetError())
        Assert.False(failing.IsFailed())
        ' Cancelling and then throwing the cancellation error must be reported as failed with no
        ' error kept, so a cancel stays apart from a real error.
        Dim cancelled As New FunctionOperation(Of String)(Function(o)
                                                              o.Cancel()
                                                              Throw CancellationErrors.CanceledError
                                                          End Function)
        cancelled.Invoke()
        Assert.True(cancelled.IsFailed())
        Assert.False(cancelled.HasError())
        Dim done As New FunctionOperation(Of String)(Function(o) "url")
        done.Invoke()
        Assert.True(done.IsSucceeded())
        ' The result is read through IResultBox, the way a holder of only the box sees it.
        Assert.Equal("url", DirectCast(done, IResultBox(Of String)).GetResult())
    End Sub

    <Fact>
    Public Sub Mp3HeaderNeedsTwoFramesInARow()
        ' 128 kbps, 44.1 kHz, MPEG-1 Layer III frames are 417 bytes.
        Dim frames(16383) As Byte
        ' Each header sits exactly one 417-byte frame after the previous one, from offset 100 to
        ' 15,946. Every header but the last therefore has another exactly where the frame length
        ' predicts.
        For offset = 100 To 16000 Step 417
            frames(offset) = &HFF : frames(offset + 1) = &HFB : frames(offset + 2) = &H90 : frames(offset + 3) = &H0
        Next
        Dim info As New Mp3Info()
        ' A length of 1,600,000 bytes at 128 kbps gives 1,600,000 × 8 / 128,000 = 100 seconds, the
        ' duration asserted below.
        info.Parse(frames, 16384, 1600000)
        Assert.True(info.IsParsed)
        Assert.Equal(128, info.Bitrate)
        Assert.Equal(100, info.Duration, 1)
        Dim lone(16383) As Byte
        ' A single header with no second one 417 bytes later must be taken for noise, not a
        ' stream.
        lone(10) = &HFF : lone(11) = &HFB : lone(12) = &H90
        Dim noise As New Mp3Info()
        noise.Parse(lone, 16384, 1600000)
        Assert.False(noise.IsParsed)
    End Sub

    <Fact>
    Public Sub ColumnClickedAgainReversesTheOrder()
        Dim rows = {128, 320, 192}.Select(Function(kbps) New Windows.Forms.ListViewItem() With {.Tag = New UrlSource("http://media.example.net/" & kbps & ".mp3") With {.Bitrate = kbps}}).ToList()
        ' The default direction puts the highest bitrate first, and passing False reverses it.
        rows.Sort(AddressOf New ColumnSorter(ColumnSorter.SortColumn.Bitrate).Compare)
        Assert.Equal({320, 192, 128}, rows.Select(Function(r) DirectCast(r.Tag, UrlSource).Bitrate))
        rows.Sort(AddressOf New ColumnSorter(ColumnSorter.SortColumn.Bitrate, False).Compare)
        Assert.Equal({128, 192, 320}, rows.Select(Function(r) DirectCast(r.Tag, UrlSource).Bitrate))
    End Sub
End Class
